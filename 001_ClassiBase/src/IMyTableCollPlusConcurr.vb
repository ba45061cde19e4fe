' Combines the concurrency-tracked collection with the load and save base. It adds a configurable
' select query, names for the delete, insert and update stored procedures, and per-item hooks for
' custom saving, group removal and reading output parameters from a command.
Imports System.Data.Common
Imports System.Threading.Tasks.Task

Public Interface IMyTableCollPlusConcurr(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable, T3 As {IMyCollObjDBChange(Of T2)}) : Inherits IMyTableCollConcurr(Of T1, T2, T3), IMyTableCollBase(Of T1, T2)

    Property SelectQuery As String
    Property DeleteSP As String
    Property InsertSP As String
    Property UpdateSP As String
    Sub RenameColumn(p1 As T1)
    ''' <summary>
    ''' This overload takes the connection and transaction ByRef, with flags that say whether to
    ''' open and close the connection, so the caller can supply and keep both.
    ''' </summary>
    Overloads Function SalvaDati(ByRef sqlCnn As DbConnection, ByRef sqlTran As DbTransaction, ApriCnn As Boolean, ChiudiCnn As Boolean) As Boolean
    Overloads Function SalvaDatiAsync(ApriCnn As Boolean, ChiudiCnn As Boolean) As Task(Of Boolean)

    Sub EliminaGruppi(p As T1, sqlTran As DbTransaction, cnn As DbConnection)

    Sub CustomSalvaDati(pDbChange As GlobalFunctions.DB_CHANGE, pCollObj As T1, sqlTran As DbTransaction, cnn As DbConnection)

    Sub CustomPopolaOutput(p As T1, comm As DbCommand)


    ''' <summary>
    ''' Shadows hides every base Inserisci overload, so callers using this interface type must pass
    ''' InsDBCh; the other mutators below take the same flag.
    ''' </summary>
    Shadows Function Inserisci(p1 As T1, ByVal InsDBCh As Boolean) As Integer
    Overloads Sub Remove(Key As T2, ByVal InsDBCh As Boolean)
    Overloads Sub Modifica(p1 As T1, ByVal InsDBCh As Boolean)

    Overloads Sub ModificaKey(p1 As T1, ByVal oldKey As T2, ByVal InsDBCh As Boolean)
    Overloads Sub Scambia(p1 As T1, ByVal p2 As T1, ByVal InsDBCh As Boolean)
    Overloads Sub Scala(p1 As T1, ByVal oldKey As T2, ByVal InsDBCh As Boolean)
End Interface
