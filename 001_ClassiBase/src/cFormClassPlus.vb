''' <summary>
''' Generic controller that runs a DataGridView editor over a keyed collection T2 of T1 items,
''' loading and saving through the collection and editing through T3 dialog forms. Nuovo, Modifica,
''' Copia and Elimina work on a new or cloned item, write the result back into MyTableColl.Tipi
''' under its T4 key, then call RefreshGrid and set mMod. Salva and SalvaAsync persist through the
''' collection, turn pending changes into mModificato and raise DatiSalvati, and BaseFormClosing
''' uses these flags to ask about saving and applying. The Custom* methods, AddToGrid and
''' AddToGridFooter are overridable hooks for derived forms. Dgw and StatusLabel must be assigned
''' before the task methods run.
''' </summary>
Public Class cFormClassPlus(Of T1 As {New, IMyCollObj(Of T4)}, T2 As {New, IMyTableCollBase(Of T1, T4)}, T3 As {New, IMyDlgForm(Of T1)}, T4 As {IComparable})
    Implements ILanguage

#Region "Public Declarations"
    Public Delegate Sub DatiSalvatiEventHandler()
#End Region

#Region "Private Declarations"
    Dim ConnStr As String
    ''' <summary>
    ''' Set by every accepted edit, insert or delete and cleared by a successful save, so it marks
    ''' changes not yet written to the data source.
    ''' </summary>
    Protected mMod As Boolean = False
    ''' <summary>
    ''' Becomes True only when a save wrote pending changes (mMod was set), and nothing here resets
    ''' it; BaseFormClosing uses it to offer applying.
    ''' </summary>
    Protected mModificato As Boolean = False
    ''' <summary>
    ''' Set during closing when the user agrees to apply saved changes; callers read it through
    ''' Applica.
    ''' </summary>
    Protected mApplica As Boolean = False
    ''' <summary>
    ''' When False, BaseFormClosing skips every prompt and lets the form close.
    ''' </summary>
    Protected mExitSalva As Boolean = True
    Protected mDgw As DataGridView
    Dim mSL As ToolStripStatusLabel
    Protected MyTableColl As New T2
    ''' <summary>
    ''' Kept from UpdateLanguage so that dialogs opened later are translated with the same language.
    ''' </summary>
    Protected mLang As cLanguage
#End Region

#Region "Messagges"
    Protected mElSalva As String = "Elementi Salvati"
    Protected mMsgBoxCap As String = "Attenzione"
    Protected mMsgBoxTitle As String = "Messaggio"
    Protected mSalvare As String = "Salvare le modifiche prima di uscire?"
    Protected mSalvando As String = "Attendere il completamento del salvataggio"
    Protected mApplicare As String = "Applicare le modifiche?"
    Protected mIdPresente As String = "ID già presente nella configurazione"
    Protected mPronto As String = "Pronto"
    ''' <summary>
    ''' {0} is filled with the collection's ExMessage, after mReloadData has been appended to this
    ''' text.
    ''' </summary>
    Protected mErrConcurr As String = "Il record {0} è stato modificato da un altro utente."
    Protected mErrRowDel As String = "Il record {0} è stato eliminato da un altro utente."
    Protected mReloadData As String = "Ricaricare i dati?"
    Dim mErrCarica As String = "Errore nel caricamento. "
    Dim mErrSalva As String = "Errore nel salvataggio. "
    Dim mStringElimina As String = "Elimina i record selezionati?"
    Protected mExportEseguito As String = "Esportazione Eseguita"
    Protected mImportEseguito As String = "Importazione Eseguita"
    Protected mImport As String = "La configurazione corrente verrà sovrascritta. Continuare?"
#End Region

#Region "Proprieta"
    Public Property MyTableCollection As T2
        Get
            Return MyTableColl
        End Get
        Set(value As T2)
            MyTableColl = value
        End Set
    End Property

    Public Property ConnectionString As String
        Get
            Return ConnStr
        End Get
        Set(value As String)
            ConnStr = value
            ' The collection gets the string before the hook runs; assigning MyTableCollection
            ' later replaces the collection without passing the string on, so set the collection
            ' first.
            MyTableColl.ConnectionString = ConnStr
            CustomConnectionString(ConnStr)
        End Set
    End Property

    Public Property Applica() As Boolean
        Get
            Return mApplica
        End Get
        Protected Set(ByVal value As Boolean)
            mApplica = value
        End Set
    End Property

    Public Property ExitSalva() As Boolean
        Get
            Return mExitSalva
        End Get
        Set(ByVal value As Boolean)
            mExitSalva = value
        End Set
    End Property

    Public ReadOnly Property Modificato() As Boolean
        Get
            Return mModificato
        End Get
    End Property

    Public Property ErrCarica As String
        Get
            Return mErrCarica
        End Get
        Set(value As String)
            mErrCarica = value
        End Set
    End Property

    Public Property ErrSalva As String
        Get
            Return mErrSalva
        End Get
        Set(value As String)
            mErrSalva = value
        End Set
    End Property

    Public Property StringElimina As String
        Get
            Return mStringElimina
        End Get
        Set(value As String)
            mStringElimina = value
        End Set
    End Property

    Public Property StatusLabel As ToolStripStatusLabel
        Get
            Return mSL
        End Get
        Set(value As ToolStripStatusLabel)
            mSL = value
        End Set
    End Property

    Public Property Dgw As DataGridView
        Get
            Return mDgw
        End Get
        Set(value As DataGridView)
            mDgw = value
        End Set
    End Property
#End Region

#Region "Eventi"
    Public Event DatiSalvati As DatiSalvatiEventHandler
#End Region

    ''' <summary>
    ''' Effettua il salvataggio dei dati.
    ''' </summary>
    ''' <param name="e">Non utilizzato.</param>
    ''' <returns>True se il salvataggio ha successo</returns>
    ''' <remarks>In caso di errore di salvataggio chiede all'utente se ricaricare i dati.</remarks>
    Overridable Function Salva(ByVal e As EventArgs) As Boolean
        ' The argument is ignored and both overloads share one save path.
        Return Salva()
    End Function

    Overridable Function Salva() As Boolean
        ' SalvaDati reports failure through its return value and leaves the cause in MyEx and
        ' ExMessage, which the failure branch inspects.
        If MyTableColl.SalvaDati Then
            CustomElementiSalvati()
            ' StatusLabel must already be assigned, because this line runs after the data have
            ' been written.
            StatusLabel.Text = mElSalva
            ' DatiSalvati fires only if there were edits since the last save; a save with nothing
            ' pending still returns True but raises no event.
            If mMod Then
                mModificato = True
                RaiseEvent DatiSalvati()
            End If
            mMod = False
            Return True
        Else
            ' Concurrency and deleted-row errors offer a reload through CaricaDati, which replaces
            ' local edits with the stored data, while other errors are only reported; on every
            ' failure mMod stays set, so the closing prompt still appears.
            If TypeOf MyTableColl.MyEx Is DBConcurrencyException Then
                If MsgBox(String.Format(mErrConcurr & " " & mReloadData, MyTableColl.ExMessage), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, mMsgBoxCap) = MsgBoxResult.Yes Then
                    CaricaDati()
                End If
            ElseIf TypeOf MyTableColl.MyEx Is DeletedRowInaccessibleException Then
                If MsgBox(String.Format(mErrRowDel & " " & mReloadData, MyTableColl.ExMessage), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, mMsgBoxCap) = MsgBoxResult.Yes Then
                    CaricaDati()
                End If
            Else
                MsgBox(mErrSalva & " " & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            End If
            Return False
        End If
    End Function

    ''' <summary>
    ''' Carica i dati nel DataGridView
    ''' </summary>
    ''' <returns>True se il caricamento ha successo</returns>
    Overridable Function CaricaDati() As Boolean
        ' On success the grid is rebuilt from Tipi; on failure the grid keeps the rows it already
        ' showed.
        If MyTableColl.CaricaDati() Then
            RefreshGrid()
            Return True
        Else
            MsgBox(mErrCarica & " " & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Intended for the form's FormClosing handler, where setting e.Cancel keeps the form open.
    ''' </summary>
    Overridable Sub BaseFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)
        If mExitSalva Then
            ' Only SalvaAsync sets _saving, so closing is blocked while an asynchronous save is
            ' pending; the synchronous Salva does not set it.
            If _saving Then
                MsgBox(mSalvando, MsgBoxStyle.OkOnly, mMsgBoxTitle)
                e.Cancel = True
                Exit Sub
            Else
                If mMod Then
                    ' Yes saves and keeps the form open if that save fails, No closes and drops
                    ' the edits, and Cancel or closing the box keeps the form open.
                    Select Case MsgBox(mSalvare, MsgBoxStyle.Question + MsgBoxStyle.YesNoCancel, mMsgBoxTitle)
                        Case Is = MsgBoxResult.Yes
                            If Not Salva() Then
                                e.Cancel = True
                                Exit Sub
                            End If
                        Case Is = MsgBoxResult.No
                        Case Else
                            e.Cancel = True
                            Exit Sub
                    End Select
                End If
            End If
            ' Reached on every accepted path, so a save made just above, which sets mModificato,
            ' also leads to this question.
            If mModificato Then
                If MsgBox(mApplicare, MsgBoxStyle.Question + MsgBoxStyle.YesNo, mMsgBoxTitle) = MsgBoxResult.Yes Then
                    mApplica = True
                End If
            End If
        End If
    End Sub

#Region "Gestione Task"
    Overridable Sub Nuovo(ByVal e As System.EventArgs)
        ' CustomNuovo prepares the fresh T1 before the dialog receives it; the dialog opens with
        ' True as Copia does, while Modifica passes False.
        Dim myCollObj As New T1
        Dim fNI As New T3

        CustomNuovo(myCollObj, fNI)
        fNI.CustomObj = myCollObj

        If mLang IsNot Nothing Then
            fNI.UpdateLanguage(mLang)
        End If

        ' Only OK inserts; any other result discards the new object.
        If fNI.MyShowDialog(True) = Windows.Forms.DialogResult.OK Then
            CustomNuovoOk(fNI)
        End If
    End Sub

    Overridable Sub Modifica(ByVal e As System.EventArgs)
        Dim myCollObj As T1
        Dim fNI As New T3

        ' Nothing happens without a selected row, and only the first selected row is used.
        If mDgw.SelectedRows.Count > 0 Then
            ' IdRiga reads the key from the first cell of the selected row, so the grid must show
            ' the T4 key there.
            myCollObj = MyTableColl.Tipi.Item(IdRiga)
            If CustomModifica(myCollObj, fNI) Then
                ' The dialog edits a clone, so cancelling leaves the stored object untouched.
                fNI.CustomObj = myCollObj.Clone
                If mLang IsNot Nothing Then
                    fNI.UpdateLanguage(mLang)
                End If
                If fNI.MyShowDialog(False) = Windows.Forms.DialogResult.OK Then
                    ' Three outcomes: the same key replaces the entry in place; a new key already
                    ' used shows mIdPresente and changes nothing; a free new key removes the old
                    ' entry and inserts a clone under the new key, with the header and footer
                    ' hooks around it.
                    If myCollObj.Key.CompareTo(fNI.CustomObj.Key) = 0 Then
                        'L' Id non è stato modificato
                        MyTableColl.Tipi.Item(IdRiga) = fNI.CustomObj.Clone
                        RefreshGrid()
                        mMod = True
                    Else
                        If MyTableColl.Tipi.ContainsKey(fNI.CustomObj.Key) Then
                            'Il nuovo Id 
                            MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
                        Else
                            'Il nuovo Id non è in collezione quindi posso procedere a modificare.
                            CustomHeaderIdCambiato(myCollObj)
                            ' Removal comes before Inserisci so the dictionary never holds both
                            ' keys; the header hook sees the old object and the footer hook sees
                            ' the new clone.
                            MyTableColl.Tipi.Remove(myCollObj.Key)
                            myCollObj = fNI.CustomObj.Clone
                            MyTableColl.Inserisci(myCollObj)
                            CustomFooterIdCambiato(myCollObj)
                            RefreshGrid()
                            mMod = True
                        End If
                    End If
                    ' Runs for every OK result, including the case where the new key was rejected.
                    StatusLabel.Text = mPronto
                End If
            End If
        End If
    End Sub

    Overridable Sub Copia(ByVal e As System.EventArgs)
        Dim myCollObj As New T1
        Dim fNI As New T3
        If mDgw.SelectedRows.Count > 0 Then
            ' The stored object is cloned for the dialog, so CustomCopiaOk inserts the copy as a
            ' new item and the original stays as it is.
            myCollObj = MyTableColl.Tipi.Item(IdRiga)
            CustomCopia(myCollObj, fNI)
            fNI.CustomObj = myCollObj.Clone
            If mLang IsNot Nothing Then
                fNI.UpdateLanguage(mLang)
            End If
            If fNI.MyShowDialog(True) = Windows.Forms.DialogResult.OK Then
                CustomCopiaOk(fNI)
            End If
        End If
    End Sub

    Overridable Sub Elimina(ByVal e As System.EventArgs)
        If mDgw.SelectedRows.Count > 0 Then
            Dim mCO As T1
            mCO = MyTableColl.Tipi.Item(IdRiga)
            ' CustomElimina can veto before the user is asked; CustomFooterEliminato runs before
            ' CustomEliminato removes the item, so the item is still in Tipi at that point.
            If CustomElimina(mCO) Then
                If MsgBox(mStringElimina, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, mMsgBoxTitle) = MsgBoxResult.Yes Then
                    CustomFooterEliminato(mCO)
                    CustomEliminato(mCO)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the grid from Tipi and keeps the selection: it reads the selected key first, clears
    ''' the rows, then asks AddToGrid whether each object added a row. A positive result means a row
    ''' was added, 0 means the row matches the old key, and a negative result means no row; i counts
    ''' only added rows, so skipped objects do not shift the index.
    ''' </summary>
    Protected Overridable Sub RefreshGrid()
        Dim i As Integer = 1
        Dim timbIdSel As T4
        Dim idRGSel As Integer = -1

        If mDgw IsNot Nothing Then
            timbIdSel = IdRiga()
            mDgw.Rows.Clear()
            For Each oggi As T1 In MyTableColl.Tipi.Values
                Dim ris As Integer = AddToGrid(oggi, timbIdSel)
                AddToGridFooter(oggi, ris)
                ' Example: results 1, 0, 1 move i to 2, then set idRGSel to 1 and i to 3, then i
                ' to 4, so row 1 is selected again and scrolled into view.
                If ris = 0 Then
                    idRGSel = i - 1
                    i = i + 1
                ElseIf ris > 0 Then
                    i = i + 1
                End If
            Next
            If idRGSel >= 0 Then
                If mDgw.Rows.Count > 0 AndAlso mDgw.Rows.Count >= idRGSel Then
                    mDgw.Rows(idRGSel).Selected = True
                End If
                ' Row 0 is selected, but no scroll position is set for it.
                If idRGSel > 0 Then
                    If mDgw.Rows.Count > 0 AndAlso mDgw.Rows.Count >= idRGSel Then
                        mDgw.FirstDisplayedScrollingRowIndex = idRGSel
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the default of T4 (Nothing for reference keys) when no row is selected; the value in
    ''' the first cell must convert to T4.
    ''' </summary>
    Protected Overridable Function IdRiga() As T4
        Dim id As T4
        If mDgw.SelectedRows.Count > 0 Then
            id = CType(mDgw.SelectedRows(0).Cells(0).Value, T4)
        End If
        Return id
    End Function

    Protected Overridable Sub CustomNuovoOk(ByVal fNI As T3)
        Dim myCollObj As New T1
        myCollObj = fNI.CustomObj
        ' Inserisci signals a duplicate key with a negative result, and the user then sees
        ' mIdPresente.
        If MyTableColl.Inserisci(myCollObj) < 0 Then
            MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
        End If
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    Protected Overridable Sub CustomCopiaOk(ByVal fNI As T3)
        Dim myCollObj As New T1
        myCollObj = fNI.CustomObj
        If MyTableColl.Inserisci(myCollObj) < 0 Then
            MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
        End If
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    Protected Overridable Sub CustomEliminato(ByVal myObj As T1)
        ' Removes the item by its key, then rebuilds the grid without that row.
        MyTableColl.Tipi.Remove(myObj.Key)
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    ''' <summary>
    ''' Should add one row for myObj and return 0 if its key equals str (the key selected before the
    ''' refresh), a positive value for any other added row, or a negative value if no row was added;
    ''' RefreshGrid relies on this to select the row again.
    ''' </summary>
    Protected Overridable Function AddToGrid(ByVal myObj As T1, ByVal str As T4) As Integer

    End Function

    Protected Overridable Sub CustomElementiSalvati()

    End Sub

    Protected Overridable Sub CustomNuovo(ByVal MyCollObj As T1, ByVal fNI As T3)

    End Sub

    ''' <summary>
    ''' Returning False cancels Modifica before the dialog opens.
    ''' </summary>
    Protected Overridable Function CustomModifica(ByVal MyCollObj As T1, ByVal fNI As T3) As Boolean
        Return True
    End Function

    Protected Overridable Sub CustomCopia(ByVal MyCollObj As T1, ByVal fNI As T3)

    End Sub

    Protected Overridable Sub CustomHeaderIdCambiato(ByVal MyCollObj As T1)

    End Sub

    Protected Overridable Sub CustomFooterIdCambiato(ByVal MyCollObj As T1)

    End Sub

    Protected Overridable Sub CustomFooterEliminato(ByVal MyCollObj As T1)

    End Sub

    ''' <summary>
    ''' Returning False cancels Elimina before the confirmation prompt.
    ''' </summary>
    Protected Overridable Function CustomElimina(ByVal MyCollObj As T1) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Called after the collection has received the new string.
    ''' </summary>
    Protected Overridable Sub CustomConnectionString(ByVal iStr As String)

    End Sub

    ''' <summary>
    ''' Gets AddToGrid's result for the same object, so it can finish the row just added or react to
    ''' a skipped one.
    ''' </summary>
    Protected Overridable Sub AddToGridFooter(ByVal myObj As T1, ByVal result As Integer)

    End Sub
#End Region

#Region "ILanguage"
    ''' <summary>
    ''' Each CercaVoce lookup passes the current text as its fallback, so missing entries keep the
    ''' built-in Italian strings; texts come from the cFormClassPlus section and from Generali.
    ''' mErrCarica, mErrSalva and mStringElimina are not read here and change only through their
    ''' properties.
    ''' </summary>
    Overridable Sub UpdateLanguage(Lang As cLanguage) Implements ILanguage.UpdateLanguage
        mLang = Lang
        If Lang.SetSection("cFormClassPlus") Then
            mElSalva = Lang.CercaVoce("ElSalva", mElSalva)
            mSalvare = Lang.CercaVoce("Salvare", mSalvare)
            mApplicare = Lang.CercaVoce("Applicare", mApplicare)
            mIdPresente = Lang.CercaVoce("IdPresente", mIdPresente)
            mExportEseguito = Lang.CercaVoce("ExportEseguito", mExportEseguito)
            mImportEseguito = Lang.CercaVoce("ImportEseguito", mImportEseguito)
            mImport = Lang.CercaVoce("Import", mImport)
        End If
        If Lang.SetSection("Generali") Then
            mMsgBoxCap = Lang.CercaVoce("MsgBoxCap", mMsgBoxCap)
            mMsgBoxTitle = Lang.CercaVoce("MsgBoxTitle", mMsgBoxTitle)
            mPronto = Lang.CercaVoce("Pronto", mPronto)
            mErrConcurr = Lang.CercaVoce("ErrConcurr", mErrConcurr)
            mErrRowDel = Lang.CercaVoce("ErrRowDel", mErrRowDel)
            mReloadData = Lang.CercaVoce("ReloadData", mReloadData)
        End If
    End Sub
#End Region

#Region "Gestione Task"
    Public Overridable Async Function SalvaAsync(ByVal e As System.EventArgs) As Task(Of Boolean)
        Return Await SalvaAsync()
    End Function

    Private _saving As Boolean = False
    ''' <summary>
    ''' Follows the same steps as Salva but awaits SalvaDatiAsync and keeps _saving True for the
    ''' whole await, so BaseFormClosing refuses to close; every branch resets it before returning.
    ''' </summary>
    Public Overridable Async Function SalvaAsync() As Task(Of Boolean)
        _saving = True
        If Await MyTableColl.SalvaDatiAsync Then
            CustomElementiSalvati()
            StatusLabel.Text = mElSalva
            If mMod Then
                mModificato = True
                RaiseEvent DatiSalvati()
            End If
            mMod = False
            _saving = False
            Return True
        Else
            ' The reload offered in these branches uses the synchronous CaricaDati.
            If TypeOf MyTableColl.MyEx Is DBConcurrencyException Then
                If MsgBox(String.Format(mErrConcurr & " " & mReloadData, MyTableColl.ExMessage), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, mMsgBoxCap) = MsgBoxResult.Yes Then
                    CaricaDati()
                End If
                _saving = False
            ElseIf TypeOf MyTableColl.MyEx Is DeletedRowInaccessibleException Then
                If MsgBox(String.Format(mErrRowDel & " " & mReloadData, MyTableColl.ExMessage), MsgBoxStyle.Exclamation Or MsgBoxStyle.YesNo, mMsgBoxCap) = MsgBoxResult.Yes Then
                    CaricaDati()
                End If
                _saving = False
            Else
                MsgBox(mErrSalva & " " & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
                _saving = False
            End If
            Return False
        End If
    End Function

    Overridable Async Function CaricaDatiAsync() As Task(Of Boolean)
        If Await MyTableColl.CaricaDatiAsync() Then
            RefreshGrid()
            Return True
        Else
            MsgBox(mErrCarica & " " & MyTableColl.ExMessage, MsgBoxStyle.Exclamation, mMsgBoxCap)
            Return False
        End If
    End Function
#End Region
End Class
