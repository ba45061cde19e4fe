' Collects a person's name and a company name for the activation procedure, starting from the
' values passed to the constructor. The dialog's outcome goes back to the caller through
' DialogResult: OK once both fields are non-empty, Cancel from the cancel button, and Yes from the
' back button. Only Cancel triggers a Yes/No confirmation before the form closes. The constructor
' flag picks the forward button's caption, and UpdateLanguage swaps in translated texts and
' applies that caption again.
Imports ClassiBase

Public Class fDatiAzienda
    Implements ILanguage

    ''' <summary>
    ''' Nome and Azienda are assigned only on a successful forward click, and then hold the trimmed
    ''' text.
    ''' </summary>
    Public Nome As String
    Public Azienda As String
    ''' <summary>
    ''' This flag is kept so that UpdateLanguage can choose the forward caption again after mAttiva
    ''' and mAvanti have been translated.
    ''' </summary>
    Private mInternet As Boolean
    Private mNomeNullo As String = "Il campo Nome non può essere vuoto."
    Private mAziendaNulla As String = "Il campo Azienda non può essere vuoto."

    Private mMsgBoxCap As String = "Attenzione"
    Private mAbbandona As String = "Abbandonare la procedura di attivazione?"
    Private mAttiva As String = "Attiva"
    Private mAvanti As String = "Avanti"

    Private Sub bAvanti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAvanti.Click

        ' Text made only of spaces counts as empty. Nome is checked first, so when both fields are
        ' empty only the Nome message appears.
        If tbNome.Text.Trim = "" Then
            MsgBox(mNomeNullo, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, mMsgBoxCap)
            Exit Sub
        End If
        If tbAzienda.Text.Trim = "" Then
            MsgBox(mAziendaNulla, MsgBoxStyle.Information + MsgBoxStyle.OkOnly, mMsgBoxCap)
            Exit Sub
        End If
        Nome = tbNome.Text.Trim
        Azienda = tbAzienda.Text.Trim
        ' Because the result is OK, the closing handler skips the abandon prompt.
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()


    End Sub

    Private Sub bAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub fDatiAzienda_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a Cancel result asks for confirmation, and answering anything but Yes stops the
        ' close.
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            If MsgBox(mAbbandona, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text) <> MsgBoxResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub fDatiAzienda_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Sub New(ByVal mInt As Boolean, ByVal mNome As String, ByVal mAzienda As String)

        ' Chiamata richiesta da progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        If mInt = True Then bAvanti.Text = mAttiva Else bAvanti.Text = mAvanti
        ' The constructor uses the untranslated defaults here, since no language has been applied
        ' yet.
        mInternet = mInt
        tbNome.Text = mNome
        tbAzienda.Text = mAzienda

    End Sub

    Private Sub bIndietro_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bIndietro.Click
        ' Yes is used as the "back" result, distinct from OK and Cancel, and closes without
        ' asking.
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Public Sub UpdateLanguage(ByVal Lang As cLanguage) Implements ILanguage.UpdateLanguage
        ' Entries are read only when SetSection returns True, and each lookup receives the current
        ' text as its second argument.
        If Lang.SetSection("fDatiAzienda") Then
            Me.Text = Lang.CercaVoce("Title", Me.Text)
            Label1.Text = Lang.CercaVoce("label1", Label1.Text)
            Label2.Text = Lang.CercaVoce("label2", Label2.Text)
            Label3.Text = Lang.CercaVoce("label3", Label3.Text)
            mNomeNullo = Lang.CercaVoce("NomeNullo", mNomeNullo)
            mAziendaNulla = Lang.CercaVoce("AziendaNulla", mAziendaNulla)
            mAbbandona = Lang.CercaVoce("Abbandona", mAbbandona)
            mAttiva = Lang.CercaVoce("Attiva", mAttiva)
            mAvanti = Lang.CercaVoce("Avanti", mAvanti)
        End If

        ' The message box caption and the cancel and back buttons take their texts from the shared
        ' "Generali" section.
        If Lang.SetSection("Generali") Then
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
            bAnnulla.Text = Lang.CercaVoce("bAnnulla", bAnnulla.Text)
            bIndietro.Text = Lang.CercaVoce("bIndietro", bIndietro.Text)
        End If

        ' The caption has to be reapplied because the constructor set it from the strings as they
        ' were before translation.
        If mInternet = True Then bAvanti.Text = mAttiva Else bAvanti.Text = mAvanti

    End Sub

End Class
