' Extends IDeviceService with web commands. Reads and writes return a Long command ID, which
' ControlWebVarCommand later takes to fetch that command's WebTaskResult.
Imports System.ServiceModel

Namespace Nodes.Devices
<ServiceContract(SessionMode:=SessionMode.Required)>
Public Interface IWebDeviceService
    Inherits IDeviceService

    <OperationContract()>
    Function ExecuteWebVarReadCommand(Address As String, VarName As String) As Long

    <OperationContract()>
    Function ExecuteWebVarWriteCommand(Address As String, VarName As String, Value As Object) As Long

    <OperationContract()>
    Function ControlWebVarCommand(CommandID As Long) As WebTaskResult

End Interface
End Namespace
