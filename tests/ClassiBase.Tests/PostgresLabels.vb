Imports System.Data.Common
Imports System.Reflection
Imports OP = ClassiBase.cCustomLabel.OPERATORE_LABEL

''' <summary>
''' The local PostgreSQL (started by .ci/run) with a role "etichette" and a database "etichette_test" holding the
''' example's table and procedures, created here through psql as the postgres user.
''' </summary>
Public Class PostgresLabels
    ''' <summary>
    ''' Points at the role and database that the constructor creates, using the role's own password.
    ''' </summary>
    Public Const ConnStr As String = "Host=127.0.0.1;Port=5432;Username=etichette;Password=etichette;Database=etichette_test"

    ''' <summary>
    ''' Used as a collection fixture, so one instance serves all tests in the "Postgres" collection.
    ''' Both creation steps are guarded, so a run against an existing role and database does not
    ''' fail.
    ''' </summary>
    Public Sub New()
        Psql("DO $$ BEGIN IF NOT EXISTS (SELECT FROM pg_roles WHERE rolname = 'etichette') THEN CREATE ROLE etichette LOGIN PASSWORD 'etichette'; END IF; END $$")
        ' CREATE DATABASE cannot run inside a DO block, so existence is checked first. With -tA,
        ' psql prints just "1" when the row exists and nothing otherwise.
        If Psql("SELECT 1 FROM pg_database WHERE datname = 'etichette_test'").Trim() = "" Then Psql("CREATE DATABASE etichette_test OWNER etichette")
        ' Set before the schema runs, so the DbFactory calls work with the PostgreSQL type. The
        ' fixture leaves it set for the tests that follow.
        GlobalFunctions._dbType = GlobalFunctions.DBType.DB_POSTGRE_SQL
        Dim dir As String = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location)
        ' The schema file is found relative to the test assembly's folder, one directory up.
        Dim schema As String = Path.Combine(dir, "..", "001_ClassiBase", "examples", "Etichette", "etichette.sql")
        Esegui(IO.File.ReadAllText(schema))
    End Sub

    Private Shared Function Psql(sql As String) As String
        ' Runs psql as the postgres user through su. The -t flag prints rows only, -A drops
        ' alignment and -q silences notices, so the output is bare values.
        Dim psi As New ProcessStartInfo("su", "postgres -c ""psql -tAq""")
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        Using p As Process = Process.Start(psi)
            ' The ";" ends the statement, and closing the input lets psql exit after it.
            p.StandardInput.WriteLine(sql & ";")
            p.StandardInput.Close()
            ' The output is read to the end before waiting, so a full pipe cannot stall the
            ' process. The wait is capped at 30 seconds.
            Dim out As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit(30000)
            Return out
        End Using
    End Function

    ''' <summary>
    ''' Opens a new connection for each call and sends the whole text as one command, which is how
    ''' the schema file is run in one go.
    ''' </summary>
    Public Shared Sub Esegui(sql As String)
        Using cnn As DbConnection = DbFactory.GetConnection(ConnStr)
            cnn.Open()
            DbFactory.GetCommand(sql, cnn).ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Returns a list bound to the test database that has not been loaded yet. Rows are read
    ''' ordered by id, and changes are saved through the three stored procedures.
    ''' </summary>
    Public Shared Function NuovaLista() As cListaLabel
        Dim l As New cListaLabel
        l.ConnectionString = ConnStr
        l.SelectQuery = "SELECT * FROM etichette ORDER BY id"
        l.InsertSP = "etichette_insert"
        l.UpdateSP = "etichette_update"
        l.DeleteSP = "etichette_delete"
        Return l
    End Function
End Class

''' <summary>
''' Test classes in this collection share the one fixture and do not run in parallel with each
''' other.
''' </summary>
<CollectionDefinition("Postgres")>
Public Class PostgresCollection
    Implements ICollectionFixture(Of PostgresLabels)
End Class

<Collection("Postgres")>
Public Class SalvaDatiTests

    ''' <summary>
    ''' xUnit builds the test class anew for each test, so the table is emptied before every test.
    ''' </summary>
    Public Sub New(db As PostgresLabels)
        PostgresLabels.Esegui("DELETE FROM etichette")
    End Sub

    ''' <summary>
    ''' Loads a fresh list from the database and fails with the list's error message if the load
    ''' fails.
    ''' </summary>
    Private Shared Function Caricata() As cListaLabel
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        Assert.True(l.CaricaDati(), l.ExMessage)
        Return l
    End Function

    <Fact>
    Public Sub Insert_Update_Delete_AreSavedAndReloaded()
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        ' Passing True queues each insert as a change for SalvaDati.
        l.Inserisci(EtichetteTests.Lab(1, "Basso", OP.OL_MINORE, 10), True)
        l.Inserisci(EtichetteTests.Lab(2, "Alto", OP.OL_MAGGIORE_UGUALE, 10), True)
        Assert.True(l.SalvaDati(), l.ExMessage)
        ' A successful save leaves no queued changes.
        Assert.Empty(l.DBChanges)

        Dim l2 As cListaLabel = Caricata()
        Assert.Equal({1, 2}, l2.Tipi.Keys.ToArray())
        Assert.Equal(OP.OL_MAGGIORE_UGUALE, l2.Tipi(2).PrimoOperatore)
        ' The edit goes through a clone passed to Modifica rather than changing the loaded label
        ' in place.
        Dim alto As cCustomLabel = l2.Tipi(2).Clone()
        alto.Nome = "Molto alto"
        l2.Modifica(alto, True)
        l2.Remove(1, True)
        Assert.True(l2.SalvaDati(), l2.ExMessage)

        Dim l3 As cListaLabel = Caricata()
        Assert.Equal({2}, l3.Tipi.Keys.ToArray())
        Assert.Equal("Molto alto", l3.Tipi(2).Nome)
        ' After the save, the clone's Concurrency must equal the value stored in the database.
        Assert.Equal(alto.Concurrency, l3.Tipi(2).Concurrency)
    End Sub

    <Fact>
    Public Sub Update_ChangedByAnother_Result2_RollsBack()
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        l.Inserisci(EtichetteTests.Lab(1, "Uno", OP.OL_UGUALE, 1), True)
        Assert.True(l.SalvaDati(), l.ExMessage)
        ' Two lists load the same row. List a saves first, so b's update meets a row that changed
        ' after b read it.
        Dim a As cListaLabel = Caricata(), b As cListaLabel = Caricata()
        Dim la As cCustomLabel = a.Tipi(1).Clone() : la.Nome = "A"
        a.Modifica(la, True)
        Assert.True(a.SalvaDati(), a.ExMessage)

        Dim lb As cCustomLabel = b.Tipi(1).Clone() : lb.Nome = "B"
        b.Modifica(lb, True)
        ' This insert is queued alongside the failing update to show that the whole save is
        ' undone.
        b.Inserisci(EtichetteTests.Lab(5, "Cinque", OP.OL_UGUALE, 5), True)
        Assert.False(b.SalvaDati())
        Assert.IsType(Of DBConcurrencyException)(b.MyEx)
        ' Both changes stay queued after the failed save, and the reload finds neither key 5 nor
        ' the name B.
        Assert.Equal(2, b.DBChanges.Count)
        Dim c As cListaLabel = Caricata()
        Assert.Equal({1}, c.Tipi.Keys.ToArray())
        Assert.Equal("A", c.Tipi(1).Nome)
    End Sub

    <Fact>
    Public Sub Update_DeletedByAnother_Result1()
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        l.Inserisci(EtichetteTests.Lab(1, "Uno", OP.OL_UGUALE, 1), True)
        Assert.True(l.SalvaDati(), l.ExMessage)
        Dim a As cListaLabel = Caricata(), b As cListaLabel = Caricata()
        ' Here a deletes the row, so b's update targets a row that no longer exists.
        a.Remove(1, True)
        Assert.True(a.SalvaDati(), a.ExMessage)

        Dim lb As cCustomLabel = b.Tipi(1).Clone() : lb.Nome = "B"
        b.Modifica(lb, True)
        Assert.False(b.SalvaDati())
        Assert.IsType(Of DeletedRowInaccessibleException)(b.MyEx)
    End Sub

    <Fact>
    Public Sub ModificaKey_OfQueuedInsert_SavedUnderNewKey()
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        l.Inserisci(EtichetteTests.Lab(1, "Uno", OP.OL_UGUALE, 1), True)
        Dim spostata As cCustomLabel = l.Tipi(1).Clone()
        spostata.ID = 5
        ' The queued insert is moved from key 1 to key 5 before any save, so only key 5 is stored.
        l.ModificaKey(spostata, 1, False)
        Assert.True(l.SalvaDati(), l.ExMessage)
        Assert.Equal({5}, Caricata().Tipi.Keys.ToArray())
    End Sub

    <Fact>
    Public Sub RenameColumn_AfterInsert_IsNotSentAsAnotherInsert()
        Dim l As cListaLabel = PostgresLabels.NuovaLista()
        l.Inserisci(EtichetteTests.Lab(1, "Uno", OP.OL_UGUALE, 1), True)
        ' After the rename, the label is still saved as a single row with key 1.
        l.RenameColumn(l.Tipi(1))
        Assert.True(l.SalvaDati(), l.ExMessage)
        Assert.Equal({1}, Caricata().Tipi.Keys.ToArray())
    End Sub
End Class
