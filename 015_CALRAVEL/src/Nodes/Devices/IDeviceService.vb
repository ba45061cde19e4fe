' Declares the session service through which device windows read and change a device's log
' variables, variable properties and per-variable polling state. Each call names the device by
' Address and the variable by name. Only members marked OperationContract are exposed over the
' service. The Execute, mission and ClearMemory members return a TaskAsyncResult and are reachable
' only in process; IDeviceServiceCommand offers the command-number form. SessionMode.Required
' binds every call to one client session.
Imports System.ServiceModel
Imports ZabutLegacy.Calcara
Namespace Nodes.Devices
<ServiceContract(SessionMode:=SessionMode.Required)>
Public Interface IDeviceService
    ''' <summary>The device's model, and whether a network scan opened it with how many retries (used by the device windows).</summary>
    ReadOnly Property DeviceModel As String
    Property IsNetScan As Boolean
    Property NetScanRetry As Short
    <OperationContract()>
    Function GetLogVar(Address As String, Name As String) As Object
    <OperationContract()>
    Sub SetLogVar(Address As String, Name As String, Value As Object)

    <OperationContract()>
    Function GetVarProp(Address As String, VarName As String, PropName As String) As Object
    <OperationContract()>
    Sub SetVarProp(Address As String, VarName As String, PropName As String, Value As Object)

    ''' <summary>
    ''' These members lack OperationContract, so only in-process callers can start reads and writes
    ''' this way; each returns a TaskAsyncResult for the started task.
    ''' </summary>
    Function ExecuteVarRead(Address As String, VarName As String) As TaskAsyncResult
    Function ExecuteVarWrite(Address As String, VarName As String, Value As Object) As TaskAsyncResult

    Function StartMission(Address As String, args As Object) As TaskAsyncResult
    Function StopMission(Address As String) As TaskAsyncResult
    Function ReadMissionStatus(Address As String) As TaskAsyncResult

    ''' <summary>
    ''' Also local only, and like the mission calls it hands back a TaskAsyncResult rather than a
    ''' command number.
    ''' </summary>
    Function ClearMemory(Address As String) As TaskAsyncResult

    <OperationContract()>
    Function MissionInProgress(Address As String) As Boolean
    <OperationContract()>
    Function MissionToDownload(Address As String) As Boolean

    <OperationContract()>
    Function Var_GetValue(Address As String, VarName As String) As Object
    <OperationContract()>
    Function Var_GetValueTimeStamp(Address As String, VarName As String) As DateTime
    <OperationContract()>
    Function Var_GetValueIsValid(Address As String, VarName As String) As Boolean
    <OperationContract()>
    Function Var_GetPolledValueIsOld(Address As String, VarName As String) As Boolean
    <OperationContract()>
    Sub Var_SetPolledValueIsOld(Address As String, VarName As String, value As Boolean)
    <OperationContract()>
    Function Var_GetPolledValueAcquired(Address As String, VarName As String) As Boolean
    <OperationContract()>
    Function Var_GetReadRequested(Address As String, VarName As String) As Boolean
    <OperationContract()>
    Sub Var_SetReadRequested(Address As String, VarName As String, value As Boolean)
    <OperationContract()>
    Function Var_GetValueInfo(Address As String, VarName As String) As String
    ''' <summary>
    ''' Short matches the underlying type of VAR_MON, so a VAR_MON value converts to it directly and
    ''' back through Var_SetVarMon.
    ''' </summary>
    <OperationContract()>
    Function Var_GetVarMon(Address As String, VarName As String) As Short
    <OperationContract()>
    Sub Var_SetVarMon(Address As String, VarName As String, value As Short)
    <OperationContract()>
    Function Var_GetInterval(Address As String, VarName As String) As Double
    <OperationContract()>
    Sub Var_SetInterval(Address As String, VarName As String, value As Double)

End Interface
End Namespace
