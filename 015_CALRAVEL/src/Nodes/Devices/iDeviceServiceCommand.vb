' Declares the duplex command service. Each operation starts a device read, write or mission
' action and returns a Long command number at once. The result arrives later through the matching
' IDeviceCallBack completion, which carries that same number.
Imports System.ServiceModel

Namespace Nodes.Devices
<ServiceContract(CallbackContract:=GetType(IDeviceCallBack), SessionMode:=SessionMode.Required)>
Public Interface IDeviceServiceCommand

    <OperationContract>
    Function ExecuteVarReadCommand(Address As String, VarName As String) As Long

    <OperationContract()>
    Function ExecuteVarWriteCommand(Address As String, VarName As String, Value As Object) As Long

    <OperationContract>
    Function StartMissionCommand(Address As String, args As Object) As Long

    <OperationContract>
    Function StopMissionCommand(Address As String) As Long

    <OperationContract>
    Function ReadMissionStatusCommand(Address As String) As Long

End Interface
End Namespace
