Imports System.Data.Common
Imports System.Xml

#Region "Localization"

''' <summary>
''' Maps each component name to its section of translated entries. mSec is the section currently
''' used by CercaVoce.
''' </summary>
<Serializable> _
Public Class cLanguage
    Inherits Dictionary(Of String, cLangSection)
    Private mSec As cLangSection
    ReadOnly Property ExMessage() As String
        Get
            Return mExMessage
        End Get
    End Property
    Private mExMessage As String
    ReadOnly Property Culture() As String
        Get
            Return mCulture
        End Get
    End Property
    Private mCulture As String
    ReadOnly Property Name() As String
        Get
            Return mName
        End Get
    End Property
    Private mName As String
    Public Function ReadLangFromXml(ByVal NomeFile As String) As Boolean
        ' Legge in memoria la lingua da file Xml
        ReadLangFromXml = True
        Dim langDoc As XmlTextReader = Nothing
        Dim myRoot As XmlNode
        Dim xList As XmlNodeList
        Try
            langDoc = New XmlTextReader(NomeFile)
            ' Set to Nothing so the reader does not fetch external DTDs or entities referenced
            ' by the file.
            langDoc.XmlResolver = Nothing
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(langDoc)
            ' Item(0) is Nothing when the file has no language element. The resulting error is
            ' caught below, and the method returns False.
            myRoot = xmlDoc.GetElementsByTagName("language").Item(0)
            mName = myRoot.Attributes("name").Value
            mCulture = myRoot.Attributes("culture").Value
            xList = xmlDoc.GetElementsByTagName("Component")
            ' A questo punto qui ho tutti i componenti
            For Each xNode As XmlNode In xList
                Dim Section As New cLangSection
                ' Every child node of a Component must carry name and text attributes,
                ' otherwise the load fails.
                For Each xChild As XmlNode In xNode.ChildNodes()
                    Dim Entry As New cLangEntry
                    Entry.Nome = xChild.Attributes("name").Value
                    Entry.Valore = xChild.Attributes("text").Value
                    ' A repeated entry name within a component throws and ends the load.
                    ' Sections added before that point stay in the dictionary.
                    Section.Add(Entry.Nome, Entry)
                Next
                ' Component names must be unique in the file and not already present from an
                ' earlier call, since Add throws on a duplicate key.
                Add(xNode.Attributes("name").Value, Section)
            Next
        Catch ex As Exception
            ReadLangFromXml = False
            mExMessage = ex.Message
        Finally
            If langDoc IsNot Nothing Then langDoc.Close()
        End Try
    End Function

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The current section is searched first. "Generali" is searched only when no section is
    ''' set or the current one lacks the entry. Def is returned when neither has it, or on any
    ''' error.
    ''' </summary>
    Public Function CercaVoce(ByVal Voice As String, ByVal Def As String) As String
        Dim ControlloGenerali As Boolean = False
        CercaVoce = Def
        Try
            If mSec IsNot Nothing Then
                If mSec.ContainsKey(Voice) Then
                    CercaVoce = mSec(Voice).Valore
                Else
                    ControlloGenerali = True
                End If
            Else
                ControlloGenerali = True
            End If
            If ControlloGenerali AndAlso Me.ContainsKey("Generali") Then
                Dim Sect As cLangSection = CType(MyBase.Item("Generali"), cLangSection)
                If Sect.ContainsKey(Voice) Then
                    CercaVoce = Sect(Voice).Valore
                End If
            End If
        Catch ex As Exception
            ' Tanto pure così.....
            CercaVoce = Def
        End Try
    End Function
    ''' <summary>
    ''' An unknown name clears the current section, so later lookups use only "Generali".
    ''' </summary>
    Public Function SetSection(ByVal SecName As String) As Boolean
        If Me.ContainsKey(SecName) Then
            mSec = CType(MyBase.Item(SecName), cLangSection)
            Return True
        Else
            mSec = Nothing
            Return False
        End If
    End Function
    Public Function GetLanguageList(ByVal path As String) As Dictionary(Of String, String)
        Dim TmpColl As New Dictionary(Of String, String)
        Try
            ' Maps each language name to its file name. Any error, such as an unreadable file
            ' or two files with the same language name, ends the scan and returns the entries
            ' gathered so far.
            For Each myFile In My.Computer.FileSystem.GetFiles(path)
                Dim myFi As IO.FileInfo = My.Computer.FileSystem.GetFileInfo(myFile)
                ' ToLower makes the extension check case-insensitive, so ".XML" files are
                ' listed too.
                If myFi.Extension.ToLower = ".xml" Then
                    Dim langDoc As New XmlTextReader(myFile)
                    Dim xmlDoc As New XmlDocument()
                    Try
                        langDoc.XmlResolver = Nothing
                        xmlDoc.Load(langDoc)
                    Finally
                        langDoc.Close()
                    End Try
                    Dim myRoot As XmlNode
                    myRoot = xmlDoc.GetElementsByTagName("language").Item(0)
                    Dim tmpName As String
                    tmpName = myRoot.Attributes("name").Value
                    TmpColl.Add(tmpName, myFi.Name)
                End If
            Next
        Catch ex As Exception
        End Try
        Return TmpColl
    End Function
End Class
<Serializable()> _
Public Class cLangSection
    Inherits Dictionary(Of String, cLangEntry)
End Class
<Serializable()> _
Public Class cLangEntry
    Public Property Nome As String
    Public Property Valore As String
End Class

#End Region ' Localization

''' <summary>
''' Classe di base per le modifiche al database
''' </summary>
''' <typeparam name="T">Tipo chiave</typeparam>
<Serializable>
Public Class cGenDBChange(Of T As IComparable)
    Implements IMyCollObjDBChange(Of T)
    Public Property DBChange() As GlobalFunctions.DB_CHANGE Implements IMyCollObjDBChange(Of T).DBChange
    Public Property Key() As T Implements IMyCollObjDBChange(Of T).Key
End Class

<Serializable()>
Public Class cListaLabel
    Inherits cMyTableCollPlusConcurr(Of cCustomLabel, Integer, cGenDBChange(Of Integer))
    Implements IListaLabel

    Protected Overrides Sub CompilaParametriDelete(p As cCustomLabel, Comm As DbCommand)
        DbFactory.AddParameter(Comm, "@ID", SqlDbType.Int).Value = p.ID
    End Sub

    ''' <summary>
    ''' The same parameters serve InsertSP and UpdateSP: both hand back @Concurrency, and the update
    ''' also @RESULT.
    ''' </summary>
    Protected Overrides Sub CompilaParametri(p As cCustomLabel, Comm As DbCommand)
        DbFactory.AddParameter(Comm, "@ID", SqlDbType.Int).Value = p.ID
        DbFactory.AddParameter(Comm, "@Nome", SqlDbType.VarChar, 50).Value = p.Nome
        DbFactory.AddParameter(Comm, "@PrimoOperatore", SqlDbType.SmallInt).Value = CShort(p.PrimoOperatore)
        DbFactory.AddParameter(Comm, "@PrimoLimite", SqlDbType.Real).Value = p.PrimoLimite
        DbFactory.AddParameter(Comm, "@SecondoOperatore", SqlDbType.SmallInt).Value = CShort(p.SecondoOperatore)
        DbFactory.AddParameter(Comm, "@SecondoLimite", SqlDbType.Real).Value = p.SecondoLimite
        Dim conc As DbParameter = DbFactory.AddParameter(Comm, "@Concurrency", SqlDbType.DateTime)
        conc.Direction = ParameterDirection.InputOutput
        conc.Value = If(p.Concurrency = Date.MinValue, DBNull.Value, CObj(p.Concurrency))
        DbFactory.AddParameter(Comm, "@RESULT", SqlDbType.Int).Direction = ParameterDirection.Output
    End Sub

    Protected Overrides Sub RiempiCampi(p As cCustomLabel, myRow As DataRow)
        p.ID = CInt(myRow("ID"))
        p.Nome = myRow("Nome").ToString
        p.PrimoOperatore = CType(CInt(myRow("PrimoOperatore")), cCustomLabel.OPERATORE_LABEL)
        p.PrimoLimite = CSng(myRow("PrimoLimite"))
        p.SecondoOperatore = CType(CInt(myRow("SecondoOperatore")), cCustomLabel.OPERATORE_LABEL)
        p.SecondoLimite = CSng(myRow("SecondoLimite"))
        p.Concurrency = CDate(myRow("Concurrency"))
        ' A label read from the table is stored under its name.
        p.OLD_NomeLabel = p.Nome
    End Sub

    ''' <summary>
    ''' After a commit every label of the list is stored, under its current name.
    ''' </summary>
    Public Overrides Sub AfterCommit()
        For Each lab In mTipi.Values
            lab.OLD_NomeLabel = lab.Nome
        Next
    End Sub

    ''' <summary>
    ''' Labels are tried in key order and the first match wins. With no match, the number itself
    ''' is returned as text.
    ''' </summary>
    Public Function Etichetta(MyVal As Single) As String Implements IListaLabel.Etichetta
        Dim myKey As String

        myKey = MyVal.ToString
        For Each lab In mTipi.Values
            If lab.IsLabel(MyVal) Then
                Return lab.Nome
            End If
        Next
        Return myKey
    End Function

    Public Function Sovrappone(Etichetta As cCustomLabel, Key As Integer) As Boolean Implements IListaLabel.Sovrappone
        Sovrappone = False
        For Each lab In mTipi.Values
            ' The entry whose ID equals Key is skipped so a label being edited is not reported
            ' as overlapping itself.
            If Key <> lab.ID Then
                If lab.IsLabel(Etichetta) Then
                    Return True
                End If
            End If
        Next
    End Function
End Class

''' <summary>
''' Gestione di una colllection di oggetti appartenenti a un gruppo.
''' Questa è la implementazione base di IMyCollObjGroup ricomprendendo
''' sia l'implementazione base di IMyCollObj, che di IMyCollObjDBChange.
''' Non vi è alcuna sincronizzazione, nè è prevista la procedura Delete
''' </summary>
''' <typeparam name="T">Tipo chiave</typeparam>
<Serializable()>
Public MustInherit Class cMyCollObjGroup(Of T As IComparable)
    Implements IMyCollObjGroup(Of T)
    Protected mGruppi As New SortedList
    ' Appartiene
    ' Ritorna True se il Gruppo dell'oggetto è in iGruppi
    Public Overridable Function Appartiene(iGruppi As SortedList) As Boolean Implements IMyCollObjGroup(Of T).Appartiene
        ' Se il gruppo del filtro è 1, allora plausibile è solo 1
        Appartiene = True
        ' Group "1" on the object matches any filter. A filter holding only "1" rejects every
        ' other object. Group "2" on the object matches any remaining filter. Otherwise a "2"
        ' in the filter admits the object; failing that, at least one group key must be
        ' shared. Example: object {"3","5"} with filter {"4","5"} belongs, but with filter
        ' {"4"} it does not.
        If mGruppi.Contains("1") Then
            ' Ok, lascio come sta
        ElseIf iGruppi.Count = 1 And iGruppi.Contains("1") Then
            ' Solo uno, lo1 solo se io sono 1
            Appartiene = False
        ElseIf mGruppi.Contains("2") Then
            ' Va bene qualunque cosa, lascio come sta
        Else
            ' Io non sono 1 nè 2, ma è ammesso il 2. Allora, o il 2 è selezionabile....
            If iGruppi.Contains("2") Then
                Appartiene = True
            Else
                Appartiene = False
                ' ... oppure deve esserci una corrispondenza, almeno, sui due filtri
                For Each myKey As String In iGruppi.Keys
                    If mGruppi.Contains(myKey) Then
                        Appartiene = True
                        Exit For
                    End If
                Next
            End If
        End If
    End Function

    Public Overridable Property Gruppi As SortedList Implements IMyCollObj(Of T).Gruppi
        Get
            Gruppi = mGruppi
        End Get
        Set(value As SortedList)
            ' The list is stored by reference, so later changes made by the caller show up
            ' here.
            mGruppi = value
        End Set
    End Property

    Public MustOverride Function Clone() As Object Implements ICloneable.Clone

    Public MustOverride ReadOnly Property Key As T Implements IMyCollObj(Of T).Key

    ' CloneGruppi
    ' Ritorna la lista dei Gruppi in forma di nuova collection.
    ' Funzione utilizzata internamente per la clonazione
    Public Overridable Function CloneGruppi() As SortedList Implements IMyCollObj(Of T).CloneGruppi
        ' Returns a new list with the same entries, so adding or removing groups on the clone
        ' leaves this object's groups unchanged.
        Return New SortedList(mGruppi)
    End Function

End Class

<Serializable()>
Public MustInherit Class cMyCollObjGroupConcurr(Of T As IComparable)
    Inherits cMyCollObjGroup(Of T)
    Implements IMyCollObjGroupConcurr(Of T)

    Protected mConcurrency As DateTime

    Protected Sub New()
        MyBase.New()
    End Sub

    Friend Property Concurrency As DateTime Implements IMyCollObjGroupConcurr(Of T).Concurrency
        Get
            Return mConcurrency
        End Get
        Set(value As DateTime)
            mConcurrency = value
        End Set
    End Property

End Class

<Serializable()>
Public Class cMyTableColl(Of T1 As IMyCollObj(Of T2), T2 As IComparable)
    Implements IMyTableColl(Of T1, T2)
    ' Tipi dati da ConnectionData
    Protected mConnStr As String
    Public Property ConnectionString As String Implements IMyTableColl(Of T1, T2).ConnectionString
        Get
            Return mConnStr
        End Get
        Set(value As String)
            mConnStr = value
        End Set
    End Property
    Protected mTipi As New SortedList(Of T2, T1)

    ' Inserisci
    ' Inserisce un nuovo oggetto e lo mette in coda per il salvataggio futuro
    Public Overridable Function Inserisci(ByVal p1 As T1) As Integer Implements IMyTableColl(Of T1, T2).Inserisci
        Inserisci = 0
        ' A duplicate key leaves the existing object in place and returns -1. A return of 0
        ' means the object was added.
        If mTipi.ContainsKey(p1.Key) Then
            Inserisci = -1
        Else
            mTipi.Add(p1.Key, p1)
        End If
    End Function


    ' Tipi
    ' SortedList contenente i tipi. È visibile in sola lettura
    Public ReadOnly Property Tipi As SortedList(Of T2, T1) Implements IMyTableColl(Of T1, T2).Tipi
        Get
            Return mTipi
        End Get
    End Property

End Class

<Serializable()>
Public Class cMyTableCollConcurr(Of T1 As IMyCollObj(Of T2), T2 As IComparable, T3 As IMyCollObjDBChange(Of T2))
    Inherits cMyTableColl(Of T1, T2)
    Implements IMyTableCollConcurr(Of T1, T2, T3)

    ''' <summary>
    ''' Pending changes and deleted objects are queued, so they come out in the order they were
    ''' added.
    ''' </summary>
    Protected Friend mDBChanges As New Queue(Of T3)
    Protected Friend mDeletedObjects As New Queue(Of T1)

    Public ReadOnly Property DBChanges As Queue(Of T3) Implements IMyTableCollConcurr(Of T1, T2, T3).DBChanges
        Get
            Return mDBChanges
        End Get
    End Property

    Public ReadOnly Property DeletedObjects As Queue(Of T1) Implements IMyTableCollConcurr(Of T1, T2, T3).DeletedObjects
        Get
            Return mDeletedObjects
        End Get
    End Property
End Class

' cMyTableCollGroup
' Classe da cui ereditano gli oggetti Massive.
' Si assume che ogni tabella abbia un campo
' chiamato @Gruppo, che rappresenta il gruppo
' al quale appartiene l'oggetto.
<Serializable()>
Public MustInherit Class cMyTableCollGroup(Of T1 As {IMyCollObjGroup(Of T2), New}, T2 As IComparable)
    Inherits cMyTableCollPlus(Of T1, T2)
    Implements IMyTableCollGroup(Of T1, T2)


    Public Enum TIPO_PARAMETRO
        TP_INTEGER
        TP_STRING
    End Enum

    Protected mStoredProcedureGruppi As String = ""
    Protected mParametro As String = ""
    Protected mCampoGruppo As String = ""
    Protected mTipoParametro As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO

    Public Property CampoGruppo As String Implements IMyTableCollGroup(Of T1, T2).CampoGruppo
        Get
            Return mCampoGruppo
        End Get
        Set(value As String)
            mCampoGruppo = value
        End Set
    End Property

    ' La stored procedure che dovrebbe ritornare la lista dei gruppi
    ' che sono validi per l'oggetto
    Public Property StoredProcedureGruppi As String Implements IMyTableCollGroup(Of T1, T2).StoredProcedureGruppi
        Get
            Return mStoredProcedureGruppi
        End Get
        Set(value As String)
            mStoredProcedureGruppi = value
        End Set
    End Property

    ' La variabile da passare alla stored procedure
    Public Property Parametro As String Implements IMyTableCollGroup(Of T1, T2).Parametro
        Get
            Return mParametro
        End Get
        Set(value As String)
            mParametro = value
        End Set
    End Property

    ' Il tipo di parametro da passare se è una Integer o una String
    Public Property TipoParametro As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO Implements IMyTableCollGroup(Of T1, T2).TipoParametro
        Get
            Return mTipoParametro
        End Get
        Set(value As IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO)
            mTipoParametro = value
        End Set
    End Property

    Protected Overrides Sub CaricaGruppi(cnn As DbConnection)
        ' Carica i gruppi dal database
        ' Carica i GRUPPI degli oggetti
        For Each myP As T1 In mTipi.Values
            ' Svuoto e ricarico l'elenco dei gruppi per ogni record

            ' Creo un insieme di dati
            Dim Ds1 As New DataSet
            ' Riempio il dataset
            DbFactory.GetDataAdapter(QueryGruppi(myP), cnn).Fill(Ds1, "MyGruppi")
            ' The list is cleared before reading so groups from an earlier load do not pile
            ' up.
            myP.Gruppi.Clear()
            For Each MyRow As DataRow In Ds1.Tables("MyGruppi").Rows
                ' The group field serves both as the string key and, converted to Int16, as
                ' the value. A repeated group row throws because SortedList rejects duplicate
                ' keys. A value outside the Int16 range fails the conversion. A record with no
                ' rows ends up in group "1".
                myP.Gruppi.Add(MyRow(CampoGruppo).ToString, CType(MyRow(mCampoGruppo), Int16))
            Next
            ' Se il record non appartiene ad alcun gruppo, lo metto nel gruppo 1
            If myP.Gruppi.Count = 0 Then myP.Gruppi.Add("1", 1)
        Next

    End Sub

    Protected Overrides Sub SalvaGruppi(p As T1, sqlTran As DbTransaction, cnn As DbConnection)
        ' Provvedo a salvare i gruppi
        Dim Comm As DbCommand = DbFactory.GetCommand(DeleteQueryGruppi(p), cnn)
        Comm.Transaction = sqlTran
        Comm.ExecuteNonQuery()
        For Each key As String In p.Gruppi.Keys
            ' Each group gets a fresh command because each call carries its own parameters.
            Comm = DbFactory.GetCommand(mStoredProcedureGruppi, cnn)
            Comm.Transaction = sqlTran
            Comm.CommandType = CommandType.StoredProcedure
            ' Any value other than TP_INTEGER sends the parameter as a VarChar of length 20.
            If mTipoParametro = IMyTableCollBaseGroup(Of T1, T2).TIPO_PARAMETRO.TP_INTEGER Then
                DbFactory.AddParameter(Comm, mParametro, SqlDbType.SmallInt).Value = ValoreParametroInt(p)
            Else
                DbFactory.AddParameter(Comm, mParametro, SqlDbType.VarChar, 20).Value = ValoreParametroStr(p)
            End If
            ' Each key must be an integer string. A non-numeric key throws here and aborts the
            ' remaining inserts. The value is sent as SmallInt.
            DbFactory.AddParameter(Comm, "@Gruppo", SqlDbType.SmallInt).Value = CType(key, Integer)
            Comm.ExecuteNonQuery()
        Next

    End Sub

    Protected Overrides Sub CompilaParametri(ByVal p As T1, ByVal Comm As DbCommand)
        ' Consente di compilare parametri tipo "@NomeCameriere" che vengono inseriti
        ' in bel modo per ogni riga salvata.
        ' Non inerente alla struttura base.

    End Sub

    Protected Overrides Sub RiempiCampi(ByVal p As T1, ByVal myRow As DataRow)
        ' Consente di riempire campi tipo "Nome" 
        ' Non inerente alla struttura base.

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
