' Declares the client callback for device commands. Each one-way operation reports that a command
' finished, giving its Command number, a success flag and error text. A matching event carries the
' same three values to local listeners. IsOneWay means the service sends the call without waiting
' for the client to handle it.
Imports System.ServiceModel

Namespace Nodes.Devices
Public Interface IDeviceCallBack

    Event EvExecuteVarWriteCompleted(Command As Long, Success As Boolean, Err As String)
    Event EvExecuteVarReadCompleted(Command As Long, Success As Boolean, Err As String)

    <OperationContract(IsOneWay:=True)>
    Sub ExecuteVarWriteCompleted(Command As Long, Success As Boolean, Err As String)

    <OperationContract(IsOneWay:=True)>
    Sub ExecuteVarReadCompleted(Command As Long, Success As Boolean, Err As String)

    Event EvStartMissionCompleted(Command As Long, Success As Boolean, Err As String)
    Event EvStopMissionCompleted(Command As Long, Success As Boolean, Err As String)
    Event EvReadMissionStatusCompleted(Command As Long, Success As Boolean, Err As String)

    <OperationContract(IsOneWay:=True)>
    Sub StartMissionCompleted(Command As Long, Success As Boolean, Err As String)

    <OperationContract(IsOneWay:=True)>
    Sub StopMissionCompleted(Command As Long, Success As Boolean, Err As String)

    <OperationContract(IsOneWay:=True)>
    Sub ReadMissionStatusCompleted(Command As Long, Success As Boolean, Err As String)

End Interface
End Namespace
