' Asks the user for an activation key and shows the activation password to pass on. The password
' must be at least 20 characters and is shown as four groups of five. The constructor picks the
' message from whether the last key was correct, and when it was not, it fills in that key again.
' The dialog ends with OK, leaving the trimmed key in MyActKey; with Yes to go back; or with
' Cancel, which must first be confirmed in FormClosing. UpdateLanguage rebuilds the message from
' the stored flag and password.
Imports ClassiBase

Public Class fInsChiaveAttivazione
    Implements ILanguage

    ''' <summary>
    ''' The caller reads this after the dialog returns OK.
    ''' </summary>
    Public MyActKey As String
    Dim res As Boolean

    Dim mActPass As String
    Dim mPassword As String = "La password di attivazione da comunicare all'operatore è: "
    Dim mChiaveNonCorr As String = "Chiave di attivazione non corretta! La password di attivazione da comunicare all'operatore è: "
    Dim mMsgBoxCap As String = "Attenzione"
    Dim mAbbandona As String = "Abbandonare la procedura di attivazione?"
    Dim mChiaveLen As String = "La lunghezza della chiave di attivazione è di 20 caratteri."

    Private Sub bAvanti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAvanti.Click
        Dim tmpStr As String

        tmpStr = tbKey1.Text.Trim

        ' The key is only trimmed here and its length is not checked.
        MyActKey = tmpStr
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub bAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAnnulla.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' The confirmation runs only when DialogResult is Cancel, which covers the Annulla button and
    ''' closing from the title bar. OK and Yes close without asking. Answering anything but Yes
    ''' keeps the dialog open.
    ''' </summary>
    Private Sub fInsChiaveAttivazione_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If DialogResult = Windows.Forms.DialogResult.Cancel Then
            If MsgBox(mAbbandona, MsgBoxStyle.YesNo + MsgBoxStyle.Question, Me.Text) <> MsgBoxResult.Yes Then e.Cancel = True
        End If
    End Sub

    Private Sub fInsChiaveAttivazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' iActPass needs at least 20 characters, because Substring throws otherwise. For example,
    ''' "ABCDEFGHIJKLMNOPQRST" is shown as "ABCDE FGHIJ KLMNO PQRST", and characters past 20 are not
    ''' shown.
    ''' </summary>
    Public Sub New(ByVal iActPass As String, ByVal iCorr As Boolean, ByVal iActKey As String)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().

        If iCorr = True Then
            lInfo.Text = mPassword & vbCrLf & iActPass.Substring(0, 5) & " " & iActPass.Substring(5, 5) & " " & iActPass.Substring(10, 5) & " " & iActPass.Substring(15, 5)
            tbKey1.Text = ""
        Else
            lInfo.Text = mChiaveNonCorr & vbCrLf & iActPass.Substring(0, 5) & " " & iActPass.Substring(5, 5) & " " & iActPass.Substring(10, 5) & " " & iActPass.Substring(15, 5)
            ' After a wrong key, the previous entry is put back so the user can correct it.
            tbKey1.Text = iActKey
        End If

        res = iCorr
        mActPass = iActPass
    End Sub

    Private Sub bIndietro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bIndietro.Click
        ' Yes lets the caller tell "back" apart from confirm (OK) and abandon (Cancel).
        DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Public Sub UpdateLanguage(Lang As cLanguage) Implements ILanguage.UpdateLanguage
        If Lang.SetSection("Generali") Then
            bAnnulla.Text = Lang.CercaVoce("bAnnulla", bAnnulla.Text)
            bIndietro.Text = Lang.CercaVoce("bIndietro", bIndietro.Text)
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
        End If
        ' This section is read as a dictionary, so any missing key leaves the current text
        ' unchanged.
        If Lang.ContainsKey("fInsChiaveAttivazione") Then
            With Lang("fInsChiaveAttivazione")
                If .ContainsKey("Title") Then Me.Text = .Item("Title").Valore
                If .ContainsKey("label1") Then Label1.Text = .Item("label1").Valore
                If .ContainsKey("bAvanti") Then bAvanti.Text = .Item("bAvanti").Valore

                If .ContainsKey("MsgBoxCap") Then mMsgBoxCap = .Item("MsgBoxCap").Valore
                If .ContainsKey("Abbandona") Then mAbbandona = .Item("Abbandona").Valore
                If .ContainsKey("ChiaveNonCorr") Then mChiaveNonCorr = .Item("ChiaveNonCorr").Valore
                If .ContainsKey("ChiaveLen") Then mChiaveLen = .Item("ChiaveLen").Valore
                If .ContainsKey("Password") Then mPassword = .Item("Password").Valore

                ' The message is rebuilt because the constructor used the default texts, which may
                ' have just been replaced.
                If res = True Then
                    lInfo.Text = mPassword & vbCrLf & mActPass.Substring(0, 5) & " " & mActPass.Substring(5, 5) & " " & mActPass.Substring(10, 5) & " " & mActPass.Substring(15, 5)
                Else
                    lInfo.Text = mChiaveNonCorr & vbCrLf & mActPass.Substring(0, 5) & " " & mActPass.Substring(5, 5) & " " & mActPass.Substring(10, 5) & " " & mActPass.Substring(15, 5)
                End If
            End With
        End If
    End Sub
End Class
