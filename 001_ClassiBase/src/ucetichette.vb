''' <summary>
''' Keeps a collection of labels, each with an ID, a name and two operator/limit pairs, and edits it
''' through a grid with new, edit, delete, export and import buttons. The list in mListaEtichette
''' holds the data. The editing buttons act on that list and then rebuild the grid with RefreshGrid,
''' which reselects the label that was selected before. New and edit open fNuovaEtichetta on the
''' same list and the current Decimali. They check the result with the list's Sovrappone and key
''' lookups before writing it back with Inserisci, Modifica or Remove. Export and import move the
''' whole list through a semicolon-separated text file with a header row, and UpdateLanguage keeps
''' the chosen language so later dialogs use it too.
''' </summary>
Public Class ucEtichette
    Implements ILanguage

    Private mListaEtichette As IListaLabel
    Private mDecimali As Integer

    ''' <summary>
    ''' Setting the list does not redraw the grid; call RefreshGrid afterwards to show it.
    ''' </summary>
    Property ListaEtichette() As IListaLabel
        Get
            Return mListaEtichette
        End Get
        Set(ByVal value As IListaLabel)
            mListaEtichette = value
        End Set
    End Property

    ''' <summary>
    ''' Not used here except to pass on to fNuovaEtichetta in the new and edit dialogs.
    ''' </summary>
    Property Decimali As Integer
        Get
            Return mDecimali
        End Get
        Set(ByVal value As Integer)
            mDecimali = value
        End Set
    End Property

    Private mMsgBoxCap As String = "Attenzione"
    Private mMsgSovrappone As String = "L'etichetta modificata ha un intervallo che si sovrappone con altre."
    Private mMsgNomePresente As String = "Nome già presente."
    Private mMsgNewSovrappone As String = "La nuova etichetta ha un intervallo che si sovrappone con altre."
    Private mMsgIDPresente As String = "ID già presente nella configurazione."
    ''' <summary>
    ''' Stays Nothing until UpdateLanguage runs, and the dialogs are translated only when it is set.
    ''' </summary>
    Private mLang As cLanguage

    Public Sub New()
        ' Chiamata richiesta da Progettazione Windows Form.
        InitializeComponent()
        ' Aggiungi le eventuali istruzioni di inizializzazione dopo la chiamata InitializeComponent().
        mListaEtichette = New cListaLabel
    End Sub
    Public Sub RefreshGrid()
        Dim id As Integer = 0
        Dim posselezionata As Integer = -1
        Dim i As Integer = 0

        ' The selected ID must be read before the rows are cleared, because clearing drops the
        ' selection.
        id = IdRiga()
        dgwEtichette.Rows.Clear()

        For Each etichetta As cCustomLabel In mListaEtichette.Tipi.Values
            dgwEtichette.Rows.Add(etichetta.ID, etichetta.Nome, cCustomLabel.StringaOperatore(etichetta.PrimoOperatore), etichetta.PrimoLimite, _
                                  cCustomLabel.StringaOperatore(etichetta.SecondoOperatore), etichetta.SecondoLimite)
            ' i counts rows in the order of Tipi.Values, so it is the grid index of the row that
            ' was just added.
            If etichetta.ID = id Then
                posselezionata = i
            End If
            i += 1
        Next
        ' When no row matches, for example after the selected label was deleted, the grid keeps
        ' its default selection.
        If posselezionata > -1 Then
            dgwEtichette.ClearSelection()
            dgwEtichette.Rows(posselezionata).Selected = True
        End If
    End Sub
    ''' <summary>
    ''' Column 0 holds the label ID, as filled by RefreshGrid; the result is 0 when no row is
    ''' selected.
    ''' </summary>
    Public Function IdRiga() As Integer
        Dim id As Integer = 0

        If dgwEtichette.SelectedRows.Count > 0 Then
            id = dgwEtichette.SelectedRows(0).Cells(0).Value
        End If
        Return id
    End Function

    Private Sub bElimina_Click(sender As System.Object, e As System.EventArgs) Handles bElimina.Click
        Dim etichetta As New cCustomLabel

        If dgwEtichette.SelectedRows.Count > 0 Then
            ' The label is found by the ID shown in the grid; with nothing selected the grid is
            ' only redrawn.
            etichetta = mListaEtichette.Tipi(IdRiga).Clone()
            ' With True, Remove also drops the queued insert of a label not saved yet.
            mListaEtichette.Remove(etichetta.Key, True)
        End If
        RefreshGrid()
    End Sub


    Private Sub bModifica_Click(sender As System.Object, e As System.EventArgs) Handles bModifica.Click
        Dim etichetta As cCustomLabel
        Dim fNew As New fNuovaEtichetta

        If dgwEtichette.SelectedRows.Count > 0 Then
            etichetta = mListaEtichette.Tipi(IdRiga)
            If Not mLang Is Nothing Then fNew.UpdateLanguage(mLang)
            fNew.ListaEtichette = mListaEtichette
            ' The dialog works on a clone, so cancelling leaves the stored label unchanged.
            fNew.CustomLabel = etichetta.Clone()
            fNew.Decimali = mDecimali
            If fNew.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                ' This flag is passed on to Modifica or Remove, and it depends only on whether
                ' OLD_NomeLabel holds text.
                Dim esisteVecchio As Boolean = Not String.IsNullOrEmpty(etichetta.OLD_NomeLabel)
                If etichetta.Key = fNew.CustomLabel.Key Then
                    'ID immutato: stessa label
                    If mListaEtichette.Sovrappone(fNew.CustomLabel.Clone, etichetta.Key) Then
                        MsgBox(mMsgSovrappone, MsgBoxStyle.Exclamation, mMsgBoxCap)
                    Else
                        mListaEtichette.Tipi(IdRiga) = fNew.CustomLabel.Clone
                        mListaEtichette.Modifica(mListaEtichette.Tipi(IdRiga), esisteVecchio)
                    End If
                    RefreshGrid()
                    Exit Sub
                End If
                'ID cambiato: verifico che non sia già presente in nessuna label
                If mListaEtichette.Tipi.ContainsKey(fNew.CustomLabel.Key) Then
                    MsgBox(mMsgIDPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
                    Exit Sub
                End If
                If mListaEtichette.Sovrappone(fNew.CustomLabel.Clone, etichetta.Key) Then
                    MsgBox(mMsgSovrappone, MsgBoxStyle.Exclamation, mMsgBoxCap)
                    Exit Sub
                End If
                ' Replacing a label means removing the old key and inserting a copy under a fresh
                ' ID from NuovoID.
                mListaEtichette.Remove(etichetta.Key, esisteVecchio)
                etichetta = fNew.CustomLabel.Clone
                etichetta.ID = NuovoID()
                mListaEtichette.Inserisci(etichetta, True)
                RefreshGrid()
            End If
        End If
    End Sub

    Private Sub bNuovo_Click(sender As System.Object, e As System.EventArgs) Handles bNuovo.Click
        Dim etichetta As New cCustomLabel
        Dim fNew As New fNuovaEtichetta

        If Not mLang Is Nothing Then fNew.UpdateLanguage(mLang)
        fNew.Decimali = mDecimali
        fNew.ListaEtichette = mListaEtichette
        fNew.CustomLabel = etichetta
        If fNew.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            Dim newEtichetta As New cCustomLabel
            newEtichetta = fNew.CustomLabel
            ' A new label has no key yet, so 0 is passed as the key to skip.
            If mListaEtichette.Sovrappone(newEtichetta, 0) Then
                MsgBox(mMsgNewSovrappone, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Else
                ' The ID is assigned only after the overlap check passes; a negative result from
                ' Inserisci shows the ID message instead.
                newEtichetta.ID = NuovoID()
                If mListaEtichette.Inserisci(newEtichetta, True) < 0 Then
                    MsgBox(mMsgIDPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
                End If
            End If
            RefreshGrid()
        End If
    End Sub

    ''' <summary>
    ''' Returns one more than the highest ID: with IDs 3 and 7 it gives 8. With an empty list it
    ''' gives 1, and negative IDs never raise the start of 0.
    ''' </summary>
    Private Function NuovoID() As Integer
        Dim i As Integer = 0
        For Each Etichetta As cCustomLabel In mListaEtichette.Tipi.Values
            If Etichetta.ID > i Then
                i = Etichetta.ID
            End If
        Next
        i += 1
        Return i
    End Function

    Private Sub bEsporta_Click(sender As Object, e As System.EventArgs) Handles bEsporta.Click
        Try
            ' The whole text is built before the dialog opens, so cancelling just discards it.
            Dim csvStr As String = ""
            Dim delimiter As String = ";"

            csvStr &= "ID" & delimiter & "NOME" & delimiter & "OP.1" & delimiter & "VAL.1" & delimiter & "OP.2" & delimiter & "VAL.2" & vbCrLf
            For Each Etichetta As cCustomLabel In mListaEtichette.Tipi.Values
                ' Only the name is quoted, and only when it holds a semicolon or a quote, with
                ' inner quotes doubled: a"b;c is written as "a""b;c". The other fields are written
                ' as they are.
                csvStr &= Etichetta.ID & delimiter & If(Etichetta.Nome.Contains(delimiter) OrElse Etichetta.Nome.Contains(""""), _
                    """" & Etichetta.Nome.Replace("""", """""") & """", Etichetta.Nome) & delimiter & Etichetta.PrimoOperatoreStr & _
                    delimiter & Etichetta.PrimoLimiteStr & delimiter & Etichetta.SecondoOperatoreStr & _
                    delimiter & Etichetta.SecondoLimiteStr & vbCrLf
            Next
            If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If Not SaveFileDialog1.FileName = "" Then
                    ' Passing False overwrites an existing file instead of appending to it.
                    My.Computer.FileSystem.WriteAllText(SaveFileDialog1.FileName, csvStr, False)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "PRITAVIK")
        End Try
    End Sub
    Private Sub bImporta_Click(sender As Object, e As System.EventArgs) Handles bImporta.Click
        Dim newLista As cListaLabel
        Dim etichetta As cCustomLabel
        Dim csvFile As String
        Dim items As String()
        Dim delimiter As String

        Try
            newLista = New cListaLabel
            If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                If Not OpenFileDialog1.FileName = "" Then
                    csvFile = OpenFileDialog1.FileName
                    delimiter = ";"
                    ' TextFieldParser removes the quoting that bEsporta adds around names, so
                    ' exported files read back with the same names.
                    Using MyReader As New Microsoft.VisualBasic.FileIO.TextFieldParser(csvFile)
                        MyReader.SetDelimiters(delimiter)
                        While Not MyReader.EndOfData
                            items = MyReader.ReadFields()
                            ' Skips the header line that bEsporta writes, whose first field is ID.
                            If items(0) <> "ID" Then
                                etichetta = New cCustomLabel
                                ' A field that cannot be converted throws here, before any current
                                ' label has been removed, and the error is shown in the Catch
                                ' block.
                                etichetta.ID = CInt(items(0))
                                etichetta.Nome = items(1)
                                etichetta.PrimoOperatore = Str2Op(items(2))
                                etichetta.PrimoLimite = CSng(items(3))
                                etichetta.SecondoOperatore = Str2Op(items(4))
                                etichetta.SecondoLimite = CSng(items(5))
                                ' Labels are first collected in a separate list, so a failed read
                                ' leaves mListaEtichette untouched.
                                newLista.Inserisci(etichetta)
                            End If
                        End While
                        ' The current labels are removed, their deletes queued, only once the whole file has been read.
                        For Each oldKey As Integer In mListaEtichette.Tipi.Keys.ToList
                            mListaEtichette.Remove(oldKey, True)
                        Next
                        For Each label As cCustomLabel In newLista.Tipi.Values
                            mListaEtichette.Inserisci(label, True)
                        Next
                        RefreshGrid()
                    End Using
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "PRITAVIK")
        End Try
    End Sub
    ''' <summary>
    ''' Matches the text against StringaOperatore and returns its index as the enum value, so the
    ''' enum order must follow that array. Text that matches nothing gives OL_NO.
    ''' </summary>
    Private Function Str2Op(ByVal s As String) As cCustomLabel.OPERATORE_LABEL
        'non riesce a leggere direttamente l'enum quindi fa il lavoraccio a mano
        Dim i As Integer

        For i = 0 To cCustomLabel.StringaOperatore.Length - 1
            If s = cCustomLabel.StringaOperatore(i) Then
                Return CType(i, cCustomLabel.OPERATORE_LABEL)
            End If
        Next
        Return cCustomLabel.OPERATORE_LABEL.OL_NO
    End Function

    Public Sub UpdateLanguage(ByVal Lang As cLanguage) Implements ILanguage.UpdateLanguage
        mLang = Lang
        ' Each block runs only if its section is found, and each lookup gets the current text as
        ' its fallback.
        If Lang.SetSection("ucEtichette") Then
            gbEt.Text = Lang.CercaVoce("gbEtLabel", gbEt.Text)
            For c As Integer = 0 To 5
                ' Column headers are looked up as dgwEtCol1 to dgwEtCol6, one for each of the six
                ' grid columns.
                dgwEtichette.Columns(c).HeaderText = Lang.CercaVoce("dgwEtCol" & (c + 1), dgwEtichette.Columns(c).HeaderText)
            Next
            mMsgSovrappone = Lang.CercaVoce("MsgSovrappone", mMsgSovrappone)
            mMsgNomePresente = Lang.CercaVoce("MsgNomePresente", mMsgNomePresente)
            mMsgNewSovrappone = Lang.CercaVoce("MsgNewSovrappone", mMsgNewSovrappone)
            mMsgIDPresente = Lang.CercaVoce("MsgIDPresente", mMsgIDPresente)
        End If
        If Lang.SetSection("Generali") Then
            bNuovo.Text = Lang.CercaVoce("bNuovo", bNuovo.Text)
            bModifica.Text = Lang.CercaVoce("bModifica", bModifica.Text)
            bElimina.Text = Lang.CercaVoce("bElimina", bElimina.Text)
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
        End If
    End Sub
End Class
