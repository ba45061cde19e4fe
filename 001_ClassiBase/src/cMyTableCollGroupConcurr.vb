Imports System.Data.Common


<Serializable()>
Public MustInherit Class cMyTableCollGroupConcurr(Of T1 As {IMyCollObjGroupConcurr(Of T2), New}, T2 As IComparable, T3 As {IMyCollObjDBChange(Of T2), New})
    Inherits cMyTableCollPlusConcurr(Of T1, T2, T3)
    Implements IMyTableCollGroupConcurr(Of T1, T2, T3)

    Enum TIPO_PARAMETRO
        TP_INTEGER
        TP_STRING
    End Enum


    Protected mStoredProcedureGruppi As String = ""
    Protected mParametro As String = ""
    Protected mCampoGruppo As String = ""
    Protected mTipoParametro As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO

    Public Property CampoGruppo As String Implements IMyTableCollBaseGroup(Of T1, T2).CampoGruppo
        Get
            CampoGruppo = mCampoGruppo
        End Get
        Set(value As String)
            mCampoGruppo = value
        End Set
    End Property

    Public Property StoredProcedureGruppi As String Implements IMyTableCollBaseGroup(Of T1, T2).StoredProcedureGruppi
        Get
            StoredProcedureGruppi = mStoredProcedureGruppi
        End Get
        Set(value As String)
            mStoredProcedureGruppi = value
        End Set
    End Property

    Public Property Parametro As String Implements IMyTableCollBaseGroup(Of T1, T2).Parametro
        Get
            Parametro = mParametro
        End Get
        Set(value As String)
            mParametro = value
        End Set
    End Property

    Public Property TipoParametro As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO Implements IMyTableCollBaseGroup(Of T1, T2).TipoParametro
        Get
            TipoParametro = mTipoParametro
        End Get
        Set(value As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO)
            mTipoParametro = value
        End Set
    End Property

    ''' <summary>
    ''' Per ogni tipo definito imposta l'elenco di tutti i possibili gruppi
    ''' </summary>
    Protected Overrides Sub CaricaGruppi(ByVal cnn As DbConnection)
        Dim tipo As T1
        For Each tipo In mTipi.Values
            Dim ds As New DataSet
            DbFactory.GetDataAdapter(QueryGruppi(tipo), cnn).Fill(ds, "MyGruppi")
            ' Cleared first so that reloading replaces the type's groups rather than adding to
            ' them.
            tipo.Gruppi.Clear()
            For Each x As DataRow In ds.Tables("MyGruppi").Rows
                ' The group field is both the key as text and the value as Int16, so a value
                ' outside the Int16 range throws here.
                tipo.Gruppi.Add(x(Me.CampoGruppo).ToString, CType(x(mCampoGruppo), Int16))
            Next
            ' With no rows for a type, group "1" is added, so every type always ends up with
            ' at least one group.
            If tipo.Gruppi.Count = 0 Then
                tipo.Gruppi.Add("1", CShort(1))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Elimina tutti i gruppi associati all'oggetto p
    ''' </summary>
    ''' <param name="p">oggetto di tipo carico</param>
    ''' <param name="sqlTran">transazione in scrittura (lock su db)</param>
    ''' <param name="cnn">connessione al db (già aperta)</param>
    Protected Overrides Sub EliminaGruppi(ByVal p As T1, sqlTran As System.Data.Common.DbTransaction, ByVal cnn As DbConnection)
        Dim Comm As DbCommand = DbFactory.GetCommand(DeleteQueryGruppi(p), cnn)

        Comm.Transaction = sqlTran

        Comm.ExecuteNonQuery()
    End Sub
    ''' <summary>
    ''' Salva sul db tutti i gruppi associati all'oggetto p
    ''' </summary>
    Protected Overrides Sub SalvaGruppi(ByVal p As T1, sqlTran As System.Data.Common.DbTransaction, ByVal cnn As DbConnection)
        ' Existing links are deleted first, so the saved groups replace the old set. An empty
        ' Gruppi leaves the record with no group links.
        Dim Comm As DbCommand = DbFactory.GetCommand(DeleteQueryGruppi(p), cnn)

        ' The delete and the inserts share the caller's transaction, so a rollback restores
        ' the previous links.
        Comm.Transaction = sqlTran

        Comm.ExecuteNonQuery()

        For Each x As String In p.Gruppi.Keys
            ' A new command is built for each group because parameters are added to it on
            ' every pass.
            Comm = DbFactory.GetCommand(mStoredProcedureGruppi, cnn)
            Comm.Transaction = sqlTran
            Comm.CommandType = CommandType.StoredProcedure
            If mTipoParametro = IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO.TP_INTEGER Then
                DbFactory.AddParameter(Comm, mParametro, SqlDbType.SmallInt).Value = ValoreParametroInt(p)
            Else
                DbFactory.AddParameter(Comm, mParametro, SqlDbType.VarChar, 20).Value = ValoreParametroStr(p)
            End If
            ' Each key must parse as an integer that fits SmallInt, for example "3" gives 3;
            ' otherwise the conversion or the call fails.
            DbFactory.AddParameter(Comm, "@Gruppo", SqlDbType.SmallInt).Value = CType(x, Integer)
            Comm.ExecuteNonQuery()
        Next

    End Sub

    Protected Overrides Sub CompilaParametri(ByVal p As T1, ByVal Comm As DbCommand)
    End Sub

    Protected Overrides Sub RiempiCampi(ByVal p As T1, ByVal myRow As DataRow)

    End Sub

    ''' <summary>
    ''' The query that lists the object's groups, one row each, in column CampoGruppo.
    ''' </summary>
    Protected MustOverride Function QueryGruppi(p As T1) As String

    ''' <summary>
    ''' The query that deletes the object's group rows.
    ''' </summary>
    Protected MustOverride Function DeleteQueryGruppi(p As T1) As String

    ''' <summary>
    ''' The value of Parametro for the object, when TipoParametro is TP_INTEGER.
    ''' </summary>
    Protected MustOverride Function ValoreParametroInt(p As T1) As Integer

    ''' <summary>
    ''' The value of Parametro for the object, when TipoParametro is TP_STRING.
    ''' </summary>
    Protected MustOverride Function ValoreParametroStr(p As T1) As String
End Class
