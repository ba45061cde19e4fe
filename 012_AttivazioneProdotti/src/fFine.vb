' Final screen of the activation, showing whether it succeeded. The constructor stores the outcome
' and shows the matching message. UpdateLanguage reads the "fFine" section entry by entry,
' replacing the title, button text and both messages. It then shows the message again for the
' stored outcome.
Imports ClassiBase

Public Class fFine
    Implements ILanguage


    ''' <summary>
    ''' The outcome is kept so that UpdateLanguage can pick the message again after translation.
    ''' </summary>
    Private Res As Boolean

    Sub New(ByVal result As Boolean)

        ' Chiamata richiesta da progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        If result = True Then lInfo.Text = mSuccesso Else lInfo.Text = mNonRiuscita
        Res = result
    End Sub

    Private Sub bFine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bFine.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Field initializers run before the constructor body, so New already sees these defaults.
    ''' </summary>
    Private mSuccesso As String = "Attivazione effettuata con successo"
    Private mNonRiuscita As String = "Attivazione non riuscita, contattare il servizio assistenza Ralravik."

    Public Sub UpdateLanguage(ByVal Lang As cLanguage) Implements ILanguage.UpdateLanguage
        ' Each section and key is checked before indexing, so anything missing keeps its current
        ' text.
        If Lang.ContainsKey("fFine") Then
            Dim LS As cLangSection = Lang("fFine")
            If LS.ContainsKey("bFine") Then
                bFine.Text = LS("bFine").Valore
            End If
            If LS.ContainsKey("Title") Then
                Me.Text = LS("Title").Valore
            End If
            If LS.ContainsKey("Successo") Then
                mSuccesso = LS("Successo").Valore
            End If
            If LS.ContainsKey("NonRiuscita") Then
                mNonRiuscita = LS("NonRiuscita").Valore
            End If
            If Res = True Then lInfo.Text = mSuccesso Else lInfo.Text = mNonRiuscita
        End If
    End Sub

End Class
