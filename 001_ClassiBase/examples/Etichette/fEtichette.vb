Imports System.Data.Common

''' <summary>
''' Labels of a value kept in a PostgreSQL table: add, edit, delete, export and import them as CSV in
''' ucEtichette, save and load them again, and see a value shown as its label.
''' Argument: the connection string (default: the local role and database "etichette").
''' </summary>
Public Class fEtichette
    Inherits Form

    Private ReadOnly mLista As New cListaLabel
    Private ReadOnly mEtichette As New ucEtichette With {.Dock = DockStyle.Fill}
    Private ReadOnly mValore As New NumericUpDown With {.DecimalPlaces = 2, .Minimum = -100000, .Maximum = 100000, .Width = 100}
    Private ReadOnly mMostra As New Label With {.AutoSize = True}

    Public Shared Sub Main(args As String())
        GlobalFunctions._dbType = GlobalFunctions.DBType.DB_POSTGRE_SQL
        Dim cnn As String = If(args.Length > 0, args(0), "Host=127.0.0.1;Username=etichette;Password=etichette;Database=etichette")
        Application.Run(New fEtichette(cnn))
    End Sub

    Public Sub New(ConnectionString As String)
        Text = "Etichette"
        Width = 700 : Height = 450
        mLista.ConnectionString = ConnectionString
        mLista.SelectQuery = "SELECT * FROM etichette ORDER BY id"
        mLista.InsertSP = "etichette_insert"
        mLista.UpdateSP = "etichette_update"
        mLista.DeleteSP = "etichette_delete"
        mEtichette.ListaEtichette = mLista
        mEtichette.Decimali = 2

        Dim barra As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36}
        Dim bSalva As New Button With {.Text = "Salva"}
        Dim bCarica As New Button With {.Text = "Ricarica"}
        AddHandler bSalva.Click, Sub() Esito(mLista.SalvaDati(), "Salvate")
        AddHandler bCarica.Click, Sub() Carica()
        AddHandler mValore.ValueChanged, Sub() Mostra()
        barra.Controls.AddRange({bSalva, bCarica, New Label With {.Text = "Valore:", .AutoSize = True}, mValore, mMostra})
        Controls.Add(mEtichette)
        Controls.Add(barra)

        ' The table and its procedures, created when missing.
        Try
            Using c As DbConnection = DbFactory.GetConnection(ConnectionString)
                c.Open()
                DbFactory.GetCommand(IO.File.ReadAllText(IO.Path.Combine(Application.StartupPath, "etichette.sql")), c).ExecuteNonQuery()
            End Using
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Text)
        End Try
        Carica()
    End Sub

    Private Sub Carica()
        Esito(mLista.CaricaDati(), "Caricate")
    End Sub

    Private Sub Esito(ok As Boolean, fatto As String)
        Text = "Etichette - " & If(ok, fatto & ": " & mLista.Tipi.Count, "Errore: " & mLista.ExMessage)
        mEtichette.RefreshGrid()
        Mostra()
    End Sub

    Private Sub Mostra()
        mMostra.Text = "= " & mLista.Etichetta(CSng(mValore.Value))
    End Sub
End Class
