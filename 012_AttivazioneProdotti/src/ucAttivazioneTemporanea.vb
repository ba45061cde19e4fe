' Runs a 30-day trial countdown from InstallTime and warns as the end nears. Start computes the
' days left and arms a warning flag for each threshold (15, 5, 1) still ahead, then enables
' Timer1. Each tick rechecks, and when the days left fall to an armed threshold it disarms it and
' shows or updates the fAttivazioneTemporanea form. When the trial is over, or InstallTime lies in
' the future, the timer stops, any open form closes and Scaduto is raised. Closing that form with
' OK raises Attiva and, via Timer2, starts activation with SoftwareKey. InstallTime, and
' UpdateLanguage if texts should be localized, must be set before Start.
Imports ClassiBase

Public Class ucAttivazioneTemporanea
    Implements ILanguage

    Dim mLang As cLanguage
    Dim mInstallTime As DateTime

    Property InstallTime As DateTime
        Get
            Return mInstallTime
        End Get
        Set(ByVal value As DateTime)
            mInstallTime = value
        End Set
    End Property

    Dim mSoftwareKey As String
    Property SoftwareKey As String
        Get
            Return mSoftwareKey
        End Get
        Set(ByVal value As String)
            mSoftwareKey = value
        End Set
    End Property

    ''' <summary>
    ''' Only thresholds still ahead get armed: with 10 days left, 5 and 1 are armed but 15 is not,
    ''' so no 15-day warning ever appears.
    ''' </summary>
    Sub Start()
        Dim i As Integer
        Dim b = ControllaProva(mInstallTime, i)
        If b Then
            If i > 15 Then
                m15Exp = True
            End If
            If i > 5 Then
                m5Exp = True
            End If
            If i > 1 Then
                m1Exp = True
            End If
            Me.Timer1.Enabled = True
        Else
            Me.Timer1.Enabled = False
            RaiseEvent Scaduto()
        End If
    End Sub

    Sub MyStop()
        Me.Timer1.Enabled = False
    End Sub

    Dim m15Exp As Boolean = False
    Dim m5Exp As Boolean = False
    Dim m1Exp As Boolean = False

    ''' <summary>
    ''' If the days left drop from 20 to 3 between ticks, the 15 and 5 warnings fire in the same
    ''' tick; the second ApriMsg reuses the open form and only changes Days to 5.
    ''' </summary>
    Private Sub ControllaAttivazione()
        Dim i As Integer
        Dim b = ControllaProva(mInstallTime, i)

        If b Then
            If m15Exp Then
                If i <= 15 Then
                    m15Exp = False
                    ApriMsg(15)
                End If
            End If
            If m5Exp Then
                If i <= 5 Then
                    m5Exp = False
                    ApriMsg(5)
                End If

            End If
            If m1Exp Then
                If i <= 1 Then
                    m1Exp = False
                    ApriMsg(1)
                End If

            End If

        Else
            Me.Timer1.Enabled = False
            If Me.MyF IsNot Nothing Then
                Me.MyF.Close()
            End If
            RaiseEvent Scaduto()
        End If
    End Sub

    Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' On False, i is left unchanged. Example: installed 10.5 days ago gives 19.5 days remaining,
    ''' and .Days truncates it to i = 19.
    ''' </summary>
    Public Shared Function ControllaProva(ByVal iInstallTime As DateTime, ByRef i As Integer) As Boolean
        If iInstallTime > Now Then
            Return False
        End If
        If iInstallTime.AddDays(30) < Now Then
            Return False
        End If
        i = iInstallTime.AddDays(30).Subtract(Now).Days
        Return True
    End Function

    Public Event Scaduto()
    Public Event Attiva()

    WithEvents MyF As fAttivazioneTemporanea
    ''' <summary>
    ''' At most one warning form exists; a later call just updates its day count.
    ''' </summary>
    Private Sub ApriMsg(ByVal i As Integer)
        If MyF Is Nothing Then
            MyF = New fAttivazioneTemporanea
            MyF.Days = i
            If mLang IsNot Nothing Then
                MyF.UpdateLanguage(mLang)
            End If
            MyF.StartPosition = FormStartPosition.CenterScreen
            MyF.Show()
            MyF.Refresh()
        Else
            MyF.Days = i
            MyF.Refresh()
        End If
    End Sub

    Private Sub MyF_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyF.FormClosing
        Select Case MyF.DialogResult
            Case Windows.Forms.DialogResult.OK
                RaiseEvent Attiva()
                Me.Timer2.Enabled = True
            Case Else
        End Select
        ' Clearing MyF lets the next warning create a fresh form.
        MyF = Nothing
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ControllaAttivazione()
    End Sub

    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        ' Timer2 disables itself first, so each OK close starts activation once, after the
        ' FormClosing handler has returned.
        Me.Timer2.Enabled = False
        Dim a As New cAttivazione
        If mLang IsNot Nothing Then
            a.UpdateLanguage(mLang)
        End If
        a.SoftwareKey = mSoftwareKey
        a.AttivaProdotto(True, False, False)
    End Sub

    Public Sub UpdateLanguage(ByVal Lang As ClassiBase.cLanguage) Implements ILanguage.UpdateLanguage
        ' Only stored for the forms and cAttivazione created later.
        mLang = Lang
    End Sub
End Class
