''' <summary>
''' Dialog that asks whether to activate by internet or by telephone and hands the choice back
''' through the public Modo field. The constructor preselects the radio button for the mode passed
''' in. Avanti records the checked option in Modo and closes with OK. Any close while DialogResult
''' is Cancel first asks for confirmation, and any answer other than Yes keeps the form open.
''' UpdateLanguage swaps in localized texts, leaving the current text wherever a key is missing.
''' </summary>
Public Class fSceltaAttivazione
    Implements ClassiBase.ILanguage

    Public Modo As MODO_ATT

    Private Sub bAnnulla_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAnnulla.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' DialogResult is set to OK before Close so that FormClosing skips the abandon prompt; Modo is
    ''' written only here, so a cancelled dialog leaves it at its default, MA_INTERNET.
    ''' </summary>
    Private Sub bAvanti_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bAvanti.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        If Me.rbInt.Checked Then
            Modo = MODO_ATT.MA_INTERNET
        Else
            Modo = MODO_ATT.MA_TELEFONO
        End If
        Me.Close()
    End Sub

    Public Enum MODO_ATT
        MA_INTERNET
        MA_TELEFONO
    End Enum

    ''' <summary>
    ''' iModo only picks the initial radio button and is not copied into Modo.
    ''' </summary>
    Public Sub New(ByVal iModo As MODO_ATT)

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        If iModo = MODO_ATT.MA_INTERNET Then
            Me.rbInt.Checked = True
        Else
            Me.rbTel.Checked = True
        End If

    End Sub

    ''' <summary>
    ''' Italian default for the abandon prompt, replaced by UpdateLanguage when the "Abbandona" key
    ''' exists.
    ''' </summary>
    Private mAbbandona As String = "Abbandonare la procedura di attivazione?"

    Private Sub fSceltaAttivazione_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then
            ' Setting e.Cancel keeps the form open, and DialogResult stays Cancel.
            If MsgBox(mAbbandona, MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text) <> MsgBoxResult.Yes Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub fSceltaAttivazione_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Sub UpdateLanguage(ByVal Lang As ClassiBase.cLanguage) Implements ClassiBase.ILanguage.UpdateLanguage
        ' Button captions come from the shared "Generali" section, with the current caption as
        ' fallback.
        If Lang.SetSection("Generali") Then
            Me.bAnnulla.Text = Lang.CercaVoce("bAnnulla", Me.bAnnulla.Text)
            Me.bAvanti.Text = Lang.CercaVoce("bAvanti", Me.bAvanti.Text)
        End If
        With Lang
            ' Form-specific texts live under a section named after the form; each key is optional.
            If .ContainsKey("fSceltaAttivazione") Then
                With .Item("fSceltaAttivazione")
                    If .ContainsKey("Title") Then
                        Me.Text = .Item("Title").Valore
                    End If
                    If .ContainsKey("label1") Then
                        Me.Label1.Text = .Item("label1").Valore
                    End If
                    If .ContainsKey("Abbandona") Then
                        Me.mAbbandona = .Item("Abbandona").Valore
                    End If
                    If .ContainsKey("rbInt") Then
                        Me.rbInt.Text = .Item("rbInt").Valore
                    End If
                    If .ContainsKey("rbTel") Then
                        Me.rbTel.Text = .Item("rbTel").Valore
                    End If
                End With

            End If
        End With
    End Sub

End Class
