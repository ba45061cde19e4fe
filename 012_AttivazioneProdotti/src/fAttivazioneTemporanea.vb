''' <summary>
''' Trial-licence notice dialog: setting Days rebuilds the label text from the stored message
''' pieces, and UpdateLanguage can swap those pieces for translated ones and rebuild the text for
''' the current day count. The caller reads DialogResult: OK means the user asked to change licence
''' and Cancel means continue. The two entry points can be called in either order, because each one
''' leaves the label text matching the current pieces and count.
''' </summary>
Public Class fAttivazioneTemporanea
    Implements ClassiBase.ILanguage

    Private mExpStr As String = "La licenza di prova scadrà fra "
    Private mGiorni As String = " giorni. "
    Private mGiorno As String = " giorno. "
    Private mOtt As String = "Per ottenere una licenza permanente premere 'Cambia Licenza'"
    Private mLicExp As String = "La licenza di prova è scaduta. "
    ''' <summary>
    ''' Day count shown by the label; -1 marks an expired licence, and any other value is printed as
    ''' a number of days remaining.
    ''' </summary>
    Private mDays As Int32

    Public Property Days As Int32
        Get
            Return mDays
        End Get
        Set(value As Int32)
            mDays = value
            ' Picks the message: -1 gives the expired text, 1 the singular day word (e.g. "… 1
            ' giorno. …"), and any other value, including 0 or other negatives, the plural form
            ' (e.g. 5 → "… 5 giorni. …").
            Select Case mDays
                Case -1
                    lInfo.Text = mLicExp & mOtt
                Case 1
                    lInfo.Text = mExpStr & mDays.ToString & mGiorno & mOtt
                Case Else
                    lInfo.Text = mExpStr & mDays.ToString & mGiorni & mOtt
            End Select
        End Set
    End Property

    Private Sub bAttiva_Click(sender As Object, e As EventArgs) Handles bAttiva.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bEsci_Click(sender As Object, e As EventArgs) Handles bEsci.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub UpdateLanguage(Lang As ClassiBase.cLanguage) Implements ClassiBase.ILanguage.UpdateLanguage
        If Lang.SetSection("Generali") Then
            bEsci.Text = Lang.CercaVoce("bContinua", bEsci.Text)
        End If
        ' Each CercaVoce call passes the current value as the fallback, so a missing key keeps the
        ' Italian default or the earlier translation.
        If Lang.SetSection("fAttivazioneTemporanea") Then
            Me.Text = Lang.CercaVoce("Title", Me.Text)
            bAttiva.Text = Lang.CercaVoce("CambiaLicenza", bAttiva.Text)
            mExpStr = Lang.CercaVoce("ExpStr", mExpStr)
            mLicExp = Lang.CercaVoce("LicExp", mLicExp)
            mGiorni = Lang.CercaVoce("Giorni", mGiorni)
            mGiorno = Lang.CercaVoce("Giorno", mGiorno)
            mOtt = Lang.CercaVoce("Ott", mOtt)
        End If
        ' Rebuilds the label with the new strings; if Days was never set, mDays is 0 and the
        ' plural form is shown until Days is assigned.
        Select Case mDays
            Case -1
                lInfo.Text = mLicExp & mOtt
            Case 1
                lInfo.Text = mExpStr & mDays.ToString & mGiorno & mOtt
            Case Else
                lInfo.Text = mExpStr & mDays.ToString & mGiorni & mOtt
        End Select
    End Sub
End Class
