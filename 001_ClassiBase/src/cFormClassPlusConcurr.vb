''' <summary>
''' Variant of the grid editor for collections with concurrency support: it sends inserts, edits and
''' deletions through the collection's Inserisci, Modifica and Remove calls with a True argument
''' instead of writing into Tipi directly. Modifica keeps the base three-way key logic, but a clash
''' with an existing key goes to the overridable ModificaCollisione.
''' </summary>
Public Class cFormClassPlusConcurr(Of T1 As {New, IMyCollObjPlusConcurr(Of T4)}, T2 As {New, IMyTableCollPlusConcurr(Of T1, T4, cGenDBChange(Of T4))}, T3 As {New, IMyDlgForm(Of T1)}, T4 As {IComparable})
    Inherits cFormClassPlus(Of T1, T2, T3, T4)

    Protected Overrides Sub CustomNuovoOk(ByVal fNI As T3)
        Dim myCollObj As New T1
        myCollObj = fNI.CustomObj
        ' Matches the base version except for the collection call, so a duplicate key is still
        ' reported through the negative result.
        If MyTableColl.Inserisci(myCollObj, True) < 0 Then
            MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
        End If
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    Protected Overrides Sub CustomCopiaOk(ByVal fNI As T3)
        Dim myCollObj As New T1
        myCollObj = fNI.CustomObj
        If MyTableColl.Inserisci(myCollObj, True) < 0 Then
            MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
        End If
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    Protected Overrides Sub CustomEliminato(ByVal myObj As T1)
        ' Removal goes through the collection's own Remove rather than Tipi.Remove.
        MyTableColl.Remove(myObj.Key, True)
        RefreshGrid()
        StatusLabel.Text = mPronto
        mMod = True
    End Sub

    Public Overrides Sub Modifica(ByVal e As System.EventArgs)
        Dim myCollObj As T1
        Dim fNI As New T3

        If mDgw.SelectedRows.Count > 0 Then
            myCollObj = MyTableColl.Tipi.Item(IdRiga)
            If CustomModifica(myCollObj, fNI) Then
                fNI.CustomObj = myCollObj.Clone
                If mLang IsNot Nothing Then
                    fNI.UpdateLanguage(mLang)
                End If
                If fNI.MyShowDialog(False) = Windows.Forms.DialogResult.OK Then
                    If myCollObj.Key.CompareTo(fNI.CustomObj.Key) = 0 Then
                        'L' Id non è stato modificato
                        MyTableColl.Modifica(fNI.CustomObj.Clone, True)
                        RefreshGrid()
                        mMod = True
                    Else
                        If MyTableColl.Tipi.ContainsKey(fNI.CustomObj.Key) Then
                            'Il nuovo Id 
                            ModificaCollisione(myCollObj, fNI)
                        Else
                            'Il nuovo Id non è in collezione quindi posso procedere a modificare.
                            CustomHeaderIdCambiato(myCollObj)
                            ' A key change is carried out as a removal of the old key followed by
                            ' an insert of the clone, both through the collection.
                            MyTableColl.Remove(myCollObj.Key, True)
                            myCollObj = fNI.CustomObj.Clone
                            MyTableColl.Inserisci(myCollObj, True)
                            CustomFooterIdCambiato(myCollObj)
                            RefreshGrid()
                            mMod = True
                        End If
                    End If
                    StatusLabel.Text = mPronto
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' By default a key clash only shows mIdPresente; an override receives the stored object and
    ''' the dialog holding the edited clone, so it can resolve the clash another way.
    ''' </summary>
    Public Overridable Sub ModificaCollisione(MyCollObj As T1, fNI As T3)
        MsgBox(mIdPresente, MsgBoxStyle.Exclamation, mMsgBoxCap)
    End Sub
End Class
