' Shows a dialog with the product's activation state. When the product is active it shows the
' licence holder, the company and the licence. Otherwise it shows only an activation prompt. The
' constructor fills the labels and keeps the active flag and licence in fields, so UpdateLanguage,
' called after it, can rebuild the same texts in another language. Both buttons close the form,
' and the caller reads DialogResult to tell "activate/change" (OK) from "continue" (Cancel).
Imports ClassiBase

Public Class fInfoAttivazione
    Implements ILanguage

    ''' <summary>
    ''' Keeps the constructor's active flag, so UpdateLanguage picks the same texts the constructor
    ''' chose.
    ''' </summary>
    Dim res As Boolean
    ''' <summary>
    ''' These defaults are what the constructor shows, and UpdateLanguage may replace them later.
    ''' </summary>
    Dim mStrLicenza As String = "Questo prodotto è concesso in licenza a:"
    Dim mNonAttivo As String = "Il prodotto non è ancora attivato. Per attivarlo premere 'Attiva'"
    Dim mStrLic As String = "Licenza: "
    Dim mLicenza As String

    Private Sub bAttiva_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAttiva.Click
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub bEsci_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bEsci.Click
        DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Public Sub New(ByVal mActive As Boolean, ByVal mNome As String, ByVal mAzienda As String, ByVal iLicenza As String)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        mLicenza = iLicenza

        If mActive = True Then
            lInfo.Text = mStrLicenza

            bAttiva.Text = "Cambia Licenza"
            lNome.Visible = True
            ' An empty name shows "Trial" instead of a blank label.
            If mNome = "" Then
                lNome.Text = "Trial"
            Else
                lNome.Text = mNome
            End If
            lAzienda.Visible = True
            If mAzienda = "" Then
                lAzienda.Text = "Trial"
            Else
                lAzienda.Text = mAzienda
            End If
            lLicenza.Visible = True
            ' For example, iLicenza "X" gives "Licenza: X" with the default prefix.
            lLicenza.Text = mStrLic & mLicenza
        Else
            lInfo.Text = mNonAttivo
            lNome.Visible = False
            lAzienda.Visible = False
            lLicenza.Visible = False
            bAttiva.Text = "Attiva"
        End If

        res = mActive
    End Sub

    Public Sub UpdateLanguage(Lang As cLanguage) Implements ILanguage.UpdateLanguage
        If Lang.SetSection("Generali") Then
            bEsci.Text = Lang.CercaVoce("bContinua", bEsci.Text)
            ' Only the inactive state takes its button text from the shared section; the active
            ' text comes from this form's own section below.
            If res = False Then bAttiva.Text = Lang.CercaVoce("bAttiva", bAttiva.Text)
        End If
        If Lang.SetSection("fInfoAttivazione") Then
            Me.Text = Lang.CercaVoce("Title", Me.Text)

            mStrLicenza = Lang.CercaVoce("Licenza", mStrLicenza)
            mNonAttivo = Lang.CercaVoce("NonAttivo", mNonAttivo)
            mStrLic = Lang.CercaVoce("Licenza2", mStrLic)

            If res = True Then bAttiva.Text = Lang.CercaVoce("CambiaLicenza", bAttiva.Text)

            If res = True Then
                lInfo.Text = mStrLicenza
            Else
                lInfo.Text = mNonAttivo
            End If
            ' This is rebuilt even when lLicenza is hidden, so it stays correct in either state.
            lLicenza.Text = mStrLic & mLicenza
        End If
    End Sub
End Class
