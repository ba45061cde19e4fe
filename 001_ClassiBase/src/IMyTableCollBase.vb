' Extends the table collection with loading and saving, each in synchronous, reader-based or
' Task-based form and reporting success as a Boolean, with error details in ExMessage and MyEx.
' The group hooks take a DbConnection supplied by the caller, and SalvaGruppi also takes a
' DbTransaction, so that group work shares the caller's connection and transaction.
Imports System.Data.Common
Imports System.Threading.Tasks
Imports ClassiBase.GlobalFunctions
Public Interface IMyTableCollBase(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable) : Inherits IMyTableColl(Of T1, T2)
    ReadOnly Property ExMessage As String

    ReadOnly Property MyEx As Exception

    Function CaricaDati() As Boolean

    Function SalvaDati() As Boolean

    Function CaricaDatiReader() As Boolean

    Function CaricaDatiAsync() As Task(Of Boolean)

    Function SalvaDatiAsync() As Task(Of Boolean)
    'Funzioni da sovrascrivere per la lettura con DataReader
    Sub RiempiCampiReader(p As T1, ByVal myReader As IDataReader)

    Sub CaricaGruppi(cnn As DbConnection)

    Function CaricaGruppiAsync(cnn As DbConnection) As Task

    Sub SalvaGruppi(p As T1, sqlTran As DbTransaction, cnn As DbConnection)

End Interface
