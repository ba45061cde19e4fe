''' <summary>
''' Dialog for creating or editing a custom label made of a name and a numeric interval with one or
''' two bounds. Before showing it, the caller sets CustomLabel (an ID of 0 means a new label) and
''' ListaEtichette. Load copies the label into the controls. OK runs ValidaCampi, which writes the
''' edited values back into that same object and closes the dialog with OK only when every check
''' passes. UpdateLanguage swaps captions and messages; the window title is picked in Load, so
''' UpdateLanguage should run before the form loads.
''' </summary>
Public Class fNuovaEtichetta
    Implements ILanguage

    Private mCustomLabel As New cCustomLabel
    Private mListaEtichette As IListaLabel
    ''' <summary>
    ''' Copied from the label's ID in Load and passed to Sovrappone together with the label during
    ''' the overlap check.
    ''' </summary>
    Private mID As Integer = 0
    Private mNewLabel As String = "Nuova Etichetta"
    Private mModLabel As String = "Modifica Etichetta"
    Private mNullName As String = "Il nome non può essere nullo"
    Private mDueVincoli As String = "Specificare entrambi i vincoli"
    Private mVincoloMaggiore As String = "Il valore del primo vincolo deve essere minore del valore del secondo"
    Private mSovrappone As String = "L'etichetta è definita in un intervallo che si sovrappone con altri"
    Private mMsgBoxCap As String = "Etichette"
    Private mMsgNomePresente As String = "Nome già presente."

    Public Sub New()

        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        mListaEtichette = New cListaLabel

    End Sub

    Public Property CustomLabel() As cCustomLabel
        Get
            Return mCustomLabel
        End Get
        Set(ByVal value As cCustomLabel)
            mCustomLabel = value
        End Set
    End Property

    Public Property ListaEtichette() As IListaLabel
        Get
            Return mListaEtichette
        End Get
        Set(ByVal value As IListaLabel)
            mListaEtichette = value
        End Set
    End Property

    ''' <summary>
    ''' Applies the same number of decimal places to both bound boxes.
    ''' </summary>
    Public WriteOnly Property Decimali() As Integer
        Set(ByVal Dec As Integer)
            nudVal1.DecimalPlaces = Dec
            nudVal2.DecimalPlaces = Dec
        End Set
    End Property

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If ValidaCampi() Then
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Function ValidaCampi() As Boolean
        Dim ret As Boolean = True
        Dim lc As cCustomLabel

        ' Uniqueness is checked only for a new label or a renamed one, so an edited label never
        ' clashes with its own unchanged name. The check runs before the empty-name test.
        If (mCustomLabel.ID = 0 OrElse tbNome.Text.Trim <> mCustomLabel.Nome) Then
            For Each lc In mListaEtichette.Tipi.Values
                If lc.Nome = tbNome.Text.Trim Then
                    MsgBox(mMsgNomePresente, MsgBoxStyle.Information, mMsgBoxCap)
                    Return False
                End If
            Next
        End If
        If tbNome.Text.Trim = "" Then
            MsgBox(mNullName, MsgBoxStyle.Information, mMsgBoxCap)
            ret = False
        Else
            ' Operators ">" and ">=" (index 1 or 2) open a range, so they need a closing bound.
            ' Index 0, "=", leaves cbOp2 at "No" through cbOp1_SelectedIndexChanged.
            If (cbOp1.SelectedIndex > 0 And cbOp2.SelectedIndex = 0) Then
                MsgBox(mDueVincoli, MsgBoxStyle.Information, mMsgBoxCap)
                ret = False
            ElseIf cbOp1.SelectedIndex > 0 And cbOp2.SelectedIndex > 0 AndAlso nudVal1.Value >= nudVal2.Value Then
                MsgBox(mVincoloMaggiore, MsgBoxStyle.Information, mMsgBoxCap)
                ret = False
            Else
                ' The label object is updated before the overlap test. If that test then fails,
                ' the object already holds the edited values while the dialog stays open.
                mCustomLabel.Nome = tbNome.Text.Trim
                mCustomLabel.PrimoLimite = CSng(nudVal1.Value)
                mCustomLabel.SecondoLimite = CSng(nudVal2.Value)
                ' Combo indexes map to stored operator values: cbOp1 0, 1, 2 become 1, 2, 3, and
                ' cbOp2 1, 2 become 4, 5. For example, "<=" at index 2 is stored as 5. Load
                ' reverses the mapping with -1 and -3.
                mCustomLabel.PrimoOperatore = cbOp1.SelectedIndex + 1
                If cbOp2.SelectedIndex = 0 Then
                    mCustomLabel.SecondoOperatore = cCustomLabel.OPERATORE_LABEL.OL_NO
                Else
                    mCustomLabel.SecondoOperatore = cbOp2.SelectedIndex + 3
                End If
                If mListaEtichette.Sovrappone(mCustomLabel, mID) Then
                    MsgBox(mSovrappone, MsgBoxStyle.Information, mMsgBoxCap)
                    ret = False
                End If
            End If
        End If
        Return ret
    End Function

    Private Sub fNuovaEtichetta_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The combos are refilled on every load so that the index mapping used by ValidaCampi
        ' always matches these positions.
        cbOp1.Items.Clear()
        cbOp1.Items.Add("=")
        cbOp1.Items.Add(">")
        cbOp1.Items.Add(">=")
        cbOp2.Items.Clear()
        cbOp2.Items.Add("No")
        cbOp2.Items.Add("<")
        cbOp2.Items.Add("<=")
        ' ID 0 marks a new label, which starts with an empty name, "=", no second bound and zero
        ' values.
        If mCustomLabel.ID = 0 Then
            mID = 0
            tbNome.Text = ""
            cbOp1.SelectedIndex = 0
            cbOp2.SelectedIndex = 0
            nudVal1.Value = 0
            nudVal2.Value = 0
            Me.Text = mNewLabel
        Else
            mID = mCustomLabel.ID
            tbNome.Text = mCustomLabel.Nome
            ' cbOp1 is set before cbOp2 because its change handler resets cbOp2 to 0. Setting them
            ' in the reverse order would lose the stored second operator.
            cbOp1.SelectedIndex = mCustomLabel.PrimoOperatore - 1
            If mCustomLabel.SecondoOperatore = cCustomLabel.OPERATORE_LABEL.OL_NO Then
                cbOp2.SelectedIndex = 0
            Else
                cbOp2.SelectedIndex = mCustomLabel.SecondoOperatore - 3
            End If
            ' NumericUpDown throws if a stored limit lies outside the box's Minimum and Maximum.
            nudVal1.Value = CDec(mCustomLabel.PrimoLimite)
            nudVal2.Value = CDec(mCustomLabel.SecondoLimite)
            Me.Text = mModLabel
        End If
        tbNome.Focus()
    End Sub

    Private Sub cbOp1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbOp1.SelectedIndexChanged
        ' With "=" only the first value counts, so the second operator is forced to "No" and
        ' locked.
        If cbOp1.SelectedIndex = 0 Then
            cbOp2.SelectedIndex = 0
            cbOp2.Enabled = False
        Else
            cbOp2.Enabled = True
        End If
    End Sub

    Public Sub UpdateLanguage(Lang As cLanguage) Implements ILanguage.UpdateLanguage
        ' Every lookup passes the current text as its fallback. The duplicate-name message comes
        ' from the "ucEtichette" section and the caption from "Generali".
        If Lang.SetSection("fNuovaEtichetta") Then
            Label1.Text = Lang.CercaVoce("label1", Label1.Text)
            Label2.Text = Lang.CercaVoce("label2", Label2.Text)
            Label3.Text = Lang.CercaVoce("label3", Label3.Text)
            mNewLabel = Lang.CercaVoce("NuovaEt", mNewLabel)
            mModLabel = Lang.CercaVoce("ModEt", mModLabel)
            mNullName = Lang.CercaVoce("NomeNullo", mNullName)
            mDueVincoli = Lang.CercaVoce("DueVincoli", mDueVincoli)
            mVincoloMaggiore = Lang.CercaVoce("VincoloMaggiore", mVincoloMaggiore)
            mSovrappone = Lang.CercaVoce("Sovrappone", mSovrappone)
        End If
        If Lang.SetSection("ucEtichette") Then
            mMsgNomePresente = Lang.CercaVoce("MsgNomePresente", mMsgNomePresente)
        End If
        If Lang.SetSection("Generali") Then
            Cancel_Button.Text = Lang.CercaVoce("bCancel", Cancel_Button.Text)
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
        End If
    End Sub
End Class
