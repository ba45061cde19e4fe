''' <summary>
''' Serial-key entry dialog, opened with a pre-filled key, that returns its outcome through
''' DialogResult. A non-blank key gives OK and is left trimmed in SK, Indietro gives Yes, and
''' Annulla gives Cancel. Cancel asks for confirmation in FormClosing before the form may close.
''' UpdateLanguage replaces captions and messages with translated ones, keeping the defaults for any
''' missing entry.
''' </summary>
Public Class fSerialKey
    Implements ClassiBase.ILanguage

    ''' <summary>
    ''' Filled only when Avanti accepts a key; otherwise it keeps whatever value it had before.
    ''' </summary>
    Public SK As String
    Private mInserisci As String = "Inserire la Serial Key"
    Private mMsgBoxCap As String = "Attenzione"
    Private mAbbandona As String = "Abbandonare la procedura di attivazione?"

    Private Sub bAnnulla_Click(sender As Object, e As EventArgs) Handles bAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub bAvanti_Click(sender As Object, e As EventArgs) Handles bAvanti.Click
        ' Whitespace-only input counts as empty, so the dialog stays open and only shows a hint.
        If tbSK.Text.Trim = "" Then
            MsgBox(mInserisci, MsgBoxStyle.Information, mMsgBoxCap)
        Else
            Me.DialogResult = Windows.Forms.DialogResult.OK
            SK = tbSK.Text.Trim
            Me.Close()
        End If
    End Sub

    Private Sub fSerialKey_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only the Cancel result asks for confirmation; any answer other than Yes sets e.Cancel,
        ' which keeps the dialog open.
        If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            If Not MsgBox(mAbbandona, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, Me.Text) = MsgBoxResult.Yes Then
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

    Private Sub fSerialKey_Load(sender As Object, e As EventArgs) Handles Me.Load

    End Sub

    Public Sub New(ByVal iSK As String)
        ' Chiamata richiesta da Progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        tbSK.Text = iSK

        ' Stretches the picture box to the full client width once, after the designer layout has
        ' been built.
        PictureBox1.Width = Me.ClientSize.Width
    End Sub

    Private Sub bIndietro_Click(sender As Object, e As EventArgs) Handles bIndietro.Click
        ' Yes is used as a "go back" result, so the caller can tell it apart from OK and Cancel.
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Public Sub UpdateLanguage(Lang As ClassiBase.cLanguage) Implements ClassiBase.ILanguage.UpdateLanguage
        If Lang.SetSection("Generali") Then
            bAnnulla.Text = Lang.CercaVoce("bAnnulla", bAnnulla.Text)
            bAvanti.Text = Lang.CercaVoce("bAvanti", bAvanti.Text)
            bIndietro.Text = Lang.CercaVoce("bIndietro", bIndietro.Text)
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
        End If
        ' This section is read straight from the dictionary, and each entry is applied only if its
        ' key is present.
        If Lang.ContainsKey("fSerialKey") Then
            With Lang.Item("fSerialKey")
                If .ContainsKey("Title") Then
                    Me.Text = .Item("Title").Valore
                End If
                If .ContainsKey("label1") Then
                    Label1.Text = .Item("label1").Valore
                End If
                If .ContainsKey("Abbandona") Then
                    mAbbandona = .Item("Abbandona").Valore
                End If
                If .ContainsKey("Inserisci") Then
                    mInserisci = .Item("Inserisci").Valore
                End If
            End With
        End If
    End Sub
End Class
