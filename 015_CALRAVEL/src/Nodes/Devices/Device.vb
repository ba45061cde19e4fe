' Serves as the abstract base for one device node: a subclass supplies the variables, the
' protocol-specific reads and writes, and optionally a window, and this class adds the shared
' bookkeeping around them. Setup runs through InitBase, which creates an empty variable
' collection, lets the subclass fill it in CreateVars, registers every variable with the owning
' node and that node's parent, and only then wires the VarChanged and NetRequest delegates.
' Variable changes come back through the VarChanged delegate into VarChanged_proc, which
' recomputes the monitor flag, calls the subclass hook and notifies the parent's
' DeviceMonitorChanged delegate. One reader-writer lock guards the monitor and connected flags and
' the lazily created window and client listeners. Service-interface calls drop their Address
' argument and forward to the per-device overloads, and Dispose tears down the window, the
' subclass state and the listeners in that order.
Imports CALRAVEL.Vars
Imports CALRAVEL.Globals
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon

Namespace Nodes.Devices
''' <summary>
''' A subclass must implement the MustOverride members and its Init; the variable collection, both
''' delegates and the parent reference stay Nothing until InitBase has run.
''' </summary>
Public MustInherit Class Device
    Implements IDisposable
    Implements IDeviceService, IDeviceCallBack

    ''' <summary>
    ''' Set at the end of Dispose so that a second Dispose call does nothing.
    ''' </summary>
    Private _disposed As Boolean = False
    ''' <summary>
    ''' Set at the start of Dispose, before any teardown, so that variable-change callbacks arriving
    ''' during teardown return at once instead of touching collections that are being cleared.
    ''' </summary>
    Private _disposeRequested As Boolean = False

    ''' <summary>
    ''' Both delegates are assigned at the end of InitBase and exposed through the Friend properties
    ''' below, so variables and drivers can call back into this device.
    ''' </summary>
    Private _d_NetRequest As Drivers.d_NetRequest
    Private _d_VarChanged As Vars.d_VarChanged

    Protected _parent As Devices
    Private _address As String 'Macro Address
    Private _name As String
    Private _monitor As Boolean
    Private _connected As Boolean

    Protected _vars As Vars.Vars
    Protected _clientListeners As KeyedList(Of String, DeviceClientListener)

    ''' <summary>
    ''' Declared WithEvents so that assigning a window attaches the Disposed handler further down,
    ''' which clears this reference.
    ''' </summary>
    Private WithEvents _fWindow As iDeviceWindow
    ''' <summary>
    ''' Guards _monitor, _connected, _fWindow and _clientListeners. With the default no-recursion
    ''' policy, a thread that holds the write lock cannot also take the read lock, so callbacks are
    ''' made only after the lock is released.
    ''' </summary>
    Private _oLock As New Threading.ReaderWriterLockSlim

    ''' <summary>
    ''' Target of the VarChanged delegate. For a monitor change it sets _monitor to True if the
    ''' changed variable is monitored, otherwise it scans every variable and stops at the first
    ''' monitored one; if none is monitored the device monitor flag becomes False. An interval
    ''' change does nothing here.
    ''' </summary>
    Private Sub VarChanged_proc(ByVal var As Vars.Var, ByVal reason As VAR_CHANGED_REASON)
        If _disposeRequested Then Exit Sub
        _oLock.EnterWriteLock()
        Try
            Select Case reason
                Case VAR_CHANGED_REASON.VC_MONITOR
                    Dim vm As Boolean = False
                    If var.VarMon Then
                        vm = True
                    Else
                        For Each v As Var In _vars
                            If v.VarMon Then
                                vm = True
                                Exit For
                            End If
                        Next
                    End If
                    _monitor = vm
                Case VAR_CHANGED_REASON.VC_INTERVAL
                    'su alcune apparecchiature (office/room) la variazione di intervallo determina la variazione dei tempi e dei trend 
                    'per cui è dovuta nuova allocazione, o annullamento se polling fermo
            End Select
        Finally
            _oLock.ExitWriteLock()
        End Try

        ' Both calls run after the write lock is released, so the subclass hook and the parent
        ' handler can read Monitor or Connected on this thread without a lock-recursion exception.
        VarIsChanged(var, reason)
        _parent.DeviceMonitorChanged.Invoke(Me)
    End Sub

    Friend ReadOnly Property VarChanged As Vars.d_VarChanged
        Get
            Return _d_VarChanged
        End Get
    End Property

    Friend ReadOnly Property d_NetRequest As Drivers.d_NetRequest
        Get
            Return _d_NetRequest
        End Get
    End Property


    ''' <summary>
    ''' Compares dot-separated numeric versions part by part and returns True when FV1 is greater
    ''' than or equal to FV2. Example: "2.1" against "2.0.5" matches on 2, then 1 &gt; 0 gives True.
    ''' When FV2 runs out of parts first ("1.2.3" against "1.2") the result is True. When FV1 runs
    ''' out first with equal parts ("1.2" against "1.2.3") the loop ends and the result is also
    ''' True.
    ''' </summary>
    Protected Overridable Function FirmwareVersionMajorEqualThen(ByVal FV1 As String, ByVal FV2 As String) As Boolean
        Dim ret As Boolean = False
        Try
            If FV1 = FV2 Then ret = True : Return ret
            Dim i As Integer
            Dim s1() As String = FV1.Split(".".ToCharArray)
            Dim s2() As String = FV2.Split(".".ToCharArray)
            For i = 0 To s1.Length - 1
                If s2.Length <i + 1 Then  'mettere <= allora ho solo major 
                    ret=  True
                    Return ret
                End If
                ' A part that CInt cannot convert throws, and the Catch leaves ret at its initial
                ' False.
                Dim iv1 As Integer = CInt(s1(i))
                Dim iv2 As Integer = CInt(s2(i))
                If iv1 > iv2 Then  ret= True : Return ret
                If iv1 < iv2 Then  ret= False : Return ret
            Next
            ret=True
        Catch ex As Exception
            'ret=False per intera funzione
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Called by VarChanged_proc after the monitor flag has been updated, for every change reason.
    ''' </summary>
    Protected MustOverride Sub VarIsChanged(ByVal var As Vars.Var, ByVal reason As VAR_CHANGED_REASON)
    ''' <summary>
    ''' Used by task scheduling to decide whether two read tasks can be merged, with the decision
    ''' left to each device type.
    ''' </summary>
    Protected Friend MustOverride Function ReadTasksAreLinked(ByVal task1 As Tasks.Task, task2 As Tasks.Task) As Boolean

    Protected MustOverride Sub NetRequest(args As TaskCommandEventArgs)
    Public MustOverride Function GetLogVar(Name As String) As Object
    Public MustOverride Sub SetLogVar(Name As String, Value As Object)
    Public MustOverride Function GetVarProp(VarName As String, ByVal PropName As String) As Object
    Public MustOverride Sub SetVarProp(VarName As String, ByVal PropName As String, ByVal Value As Object)
    Public MustOverride Function ExecuteVarRead(VarName As String) As TaskAsyncResult
    Public MustOverride Function ExecuteVarWrite(VarName As String, Value As Object) As TaskAsyncResult

    ''' <summary>
    ''' The mission members are optional. A device that does not override them returns Nothing, and
    ''' for the Boolean queries that Nothing converts to False.
    ''' </summary>
    Public Overridable Function StartMission(args As Object) As TaskAsyncResult
        Return Nothing
    End Function
    Public Overridable Function StopMission() As TaskAsyncResult
        Return Nothing
    End Function
    Public Overridable Function MissionInProgress() As Boolean
        Return Nothing
    End Function
    Public Overridable Function MissionToDownload() As Boolean
        Return Nothing
    End Function
    Public Overridable Function ReadMissionStatus() As TaskAsyncResult
        Return Nothing
    End Function
    Public Overridable Function ClearMemory() As TaskAsyncResult
        Return Nothing
    End Function

    Public MustOverride ReadOnly Property DeviceType() As DEVICE_TYPE

    Public MustOverride ReadOnly Property DeviceModel() As String Implements IDeviceService.DeviceModel

    Public MustOverride ReadOnly Property EnumDeviceModel As Short

    Public MustOverride ReadOnly Property DeviceOrigin() As String

    Public MustOverride Property Tracing() As Boolean

    ''' <summary>
    ''' Factory called by ClientListener the first time a given port key is seen; the result is
    ''' cached, so it runs at most once per key.
    ''' </summary>
    Protected MustOverride Function ClientListenerInstance(configPort As Drivers.NetConfigPort) As DeviceClientListener


    Protected MustOverride ReadOnly Property DeviceWindowInstance() As iDeviceWindow

    ''' <summary>
    ''' ReadVar and WriteVar are the per-variable entry points that drivers and tasks use; results
    ''' come back asynchronously through TaskAsyncResult.
    ''' </summary>
    Protected Friend MustOverride Function ReadVar(var As Var, args As ArrayList) As TaskAsyncResult

    Protected Friend MustOverride Function WriteVar(var As Var, args As ArrayList) As TaskAsyncResult

    ''' <summary>
    ''' Called from InitBase after _vars has been created and before the variables are registered
    ''' with the node, so everything added here is registered.
    ''' </summary>
    Protected MustOverride Sub CreateVars(TheVarAddress As VarAddress)

    Public MustOverride Sub Init(TheParent As Devices, TheVarAddress As VarAddress)

    Protected MustOverride Sub Terminate()

#Region "iDeviceService"

    ''' <summary>
    ''' Every IDeviceService member in this region ignores Address, because the instance is already
    ''' the addressed device, and forwards to the overload without it.
    ''' </summary>
    Public Function ExecuteVarRead(Address As String, VarName As String) As TaskAsyncResult Implements IDeviceService.ExecuteVarRead
        Return ExecuteVarRead(VarName)
    End Function

    Public Function ExecuteVarWrite(Address As String, VarName As String, Value As Object) As TaskAsyncResult Implements IDeviceService.ExecuteVarWrite
        Return ExecuteVarWrite(VarName, Value)
    End Function

    Public Function StartMission(Address As String, args As Object) As TaskAsyncResult Implements IDeviceService.StartMission
        Return StartMission(args)
    End Function

    Public Function StopMission(Address As String) As TaskAsyncResult Implements IDeviceService.StopMission
        Return StopMission()
    End Function

    Public Function MissionInProgress(Address As String) As Boolean Implements IDeviceService.MissionInProgress
        Return MissionInProgress()
    End Function

    Public Function MissionToDownload(Address As String) As Boolean Implements IDeviceService.MissionToDownload
        Return MissionToDownload()
    End Function

    Public Function ReadMissionStatus(Address As String) As TaskAsyncResult Implements IDeviceService.ReadMissionStatus
        Return ReadMissionStatus()
    End Function

    Public Function ClearMemory(Address As String) As TaskAsyncResult Implements IDeviceService.ClearMemory
        Return ClearMemory()
    End Function

    Public Function GetLogVar(Address As String, Name As String) As Object Implements IDeviceService.GetLogVar
        Return GetLogVar(Name)
    End Function

    Public Function GetVarProp(Address As String, VarName As String, PropName As String) As Object Implements IDeviceService.GetVarProp
        Return GetVarProp(VarName, PropName)
    End Function

    Public Sub SetLogVar(Address As String, Name As String, Value As Object) Implements IDeviceService.SetLogVar
        SetLogVar(Name, Value)
    End Sub

    Public Sub SetVarProp(Address As String, VarName As String, PropName As String, Value As Object) Implements IDeviceService.SetVarProp
        SetVarProp(VarName, PropName, Value)
    End Sub
#End Region
#Region "IDeviceCallBack"

    ''' <summary>
    ''' These callback members have empty bodies, and no code in this class raises the declared
    ''' events.
    ''' </summary>
    Public Event EvExecuteVarReadCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.EvExecuteVarReadCompleted

    Private Sub ExecuteVarReadCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.ExecuteVarReadCompleted

    End Sub

    Public Event EvExecuteVarWriteCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.EvExecuteVarWriteCompleted

    Private Sub ExecuteVarWriteCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.ExecuteVarWriteCompleted

    End Sub

    Private Event EvStartMissionompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.EvStartMissionCompleted

    Private Sub StartMissionCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.StartMissionCompleted

    End Sub

    Public Event EvStopMissionCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.EvStopMissionCompleted

    Private Sub StopMissionCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.StopMissionCompleted

    End Sub

    Public Event EvReadMissionStatusCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.EvReadMissionStatusCompleted

    Public Sub ReadMissionStatusCompleted(Command As Long, Success As Boolean, Err As String) Implements IDeviceCallBack.ReadMissionStatusCompleted

    End Sub


#End Region
    ''' <summary>
    ''' Each Var_ accessor ignores Address and looks the variable up by VarName through ItemFromID
    ''' on this device's collection.
    ''' </summary>
    Public Function Var_GetPolledValueAcquired(Address As String, VarName As String) As Boolean Implements IDeviceService.Var_GetPolledValueAcquired
        Return Vars.ItemFromID(VarName).PolledValueAcquired
    End Function

    Public Function Var_GetValue(Address As String, VarName As String) As Object Implements IDeviceService.Var_GetValue
        Dim v As Vars.Var = Vars.ItemFromID(VarName)
        ' When the variable's behaviour flags include the VVB_OBJECT bit, the value is returned as
        ' the bytes produced by BinSerializeEx rather than as the object itself, so object-valued
        ' variables reach the caller as a byte array.
        If (v.ValueBehaviour And VAR_VALUE_BEHAVIOUR.VVB_OBJECT) <> 0 Then Return BinSerializeEx.ObjectToBytes(v.Value) Else Return v.Value
    End Function

    Public Function Var_GetValueInfo(Address As String, VarName As String) As String Implements IDeviceService.Var_GetValueInfo
        Return Vars.ItemFromID(VarName).ValueInfo
    End Function

    Public Function Var_GetValueIsValid(Address As String, VarName As String) As Boolean Implements IDeviceService.Var_GetValueIsValid
        Return Vars.ItemFromID(VarName).ValueIsValid
    End Function

    Public Function Var_GetValueTimeStamp(Address As String, VarName As String) As Date Implements IDeviceService.Var_GetValueTimeStamp
        Return Vars.ItemFromID(VarName).ValueTimeStamp
    End Function

    Public Function Var_GetInterval(Address As String, VarName As String) As Double Implements IDeviceService.Var_GetInterval
        Return Vars.ItemFromID(VarName).Interval
    End Function

    Public Function Var_GetPolledValueIsOld(Address As String, VarName As String) As Boolean Implements IDeviceService.Var_GetPolledValueIsOld
        Return Vars.ItemFromID(VarName).PolledValueIsOld
    End Function

    Public Function Var_GetReadRequested(Address As String, VarName As String) As Boolean Implements IDeviceService.Var_GetReadRequested
        Return Vars.ItemFromID(VarName).ReadRequested
    End Function

    Public Function Var_GetVarMon(Address As String, VarName As String) As Short Implements IDeviceService.Var_GetVarMon
        Return Vars.ItemFromID(VarName).VarMon
    End Function

    Public Sub Var_SetInterval(Address As String, VarName As String, value As Double) Implements IDeviceService.Var_SetInterval
        Vars.ItemFromID(VarName).Interval = value
    End Sub

    Public Sub Var_SetPolledValueIsOld(Address As String, VarName As String, value As Boolean) Implements IDeviceService.Var_SetPolledValueIsOld
        Vars.ItemFromID(VarName).PolledValueIsOld = value
    End Sub

    Public Sub Var_SetReadRequested(Address As String, VarName As String, value As Boolean) Implements IDeviceService.Var_SetReadRequested
        Vars.ItemFromID(VarName).ReadRequested = value
    End Sub

    Public Sub Var_SetVarMon(Address As String, VarName As String, value As Short) Implements IDeviceService.Var_SetVarMon
        Vars.ItemFromID(VarName).VarMon = value
    End Sub

    ''' <summary>
    ''' Pushes an address into every variable but leaves this device's own _address unchanged. Any
    ''' exception stops the loop silently, so variables before the failing one keep the new address
    ''' and the rest keep the old one.
    ''' </summary>
    Public Sub SetDeviceAddress(ByVal da As String)
        Try
            For Each v As Var In _vars
                v.SetDeviceAddress(da)
            Next
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' The logging members only delegate to the matching GlobalFunctions routines, with the Async
    ''' forms awaiting them.
    ''' </summary>
    Public Sub LogWithSizeControl(ByVal fileName As String, ByVal text As String)
        GlobalFunctions.LogWithSizeControl(fileName, text)
    End Sub


    Public Async Function LogWithSizeControlAsync(ByVal fileName As String, ByVal text As String) As System.Threading.Tasks.Task

        Await GlobalFunctions.LogWithSizeControlAsync(fileName, text)

    End Function


    Public Sub LogWithSizeControlTimeCR(ByVal fileName As String, ByVal text As String)
        GlobalFunctions.LogWithSizeControlTimeCR(fileName, text)
    End Sub

    Public Async Function LogWithSizeControlTimeCRAsync(fileName As String, text As String) As System.Threading.Tasks.Task

        Await GlobalFunctions.LogWithSizeControlTimeCRAsync(fileName, text)

    End Function


    ''' <summary>
    ''' Stores the configuration in the DevConfig auto-property's backing field and reports success.
    ''' It does not set _DevConfigChanged; overrides may validate the configuration and return
    ''' False.
    ''' </summary>
    Public Overridable Function SetDeviceConfig(dc As DeviceConfig) As Boolean

        _DevConfig = dc
        Return True

    End Function

    ReadOnly Property Parent As Devices
        Get
            Return _parent
        End Get
    End Property

    ReadOnly Property Address As String
        Get
            Return _address
        End Get
    End Property

    Property Name As String
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Reads take the shared lock. A change to the setter locks every variable when monitoring is
    ''' switched off and unlocks them when it is switched on, then notifies the parent after the
    ''' write lock is released.
    ''' </summary>
    Property Monitor As Boolean
        Get
            _oLock.EnterReadLock()
            Try
                Return _monitor
            Finally
                _oLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As Boolean)
            If _monitor <> value Then
                Dim b As Boolean
                _oLock.EnterWriteLock()
                Try
                    b = Not value
                    For Each v As Var In Vars
                        v.Locked = b
                    Next
                    _monitor = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
                Parent.DeviceMonitorChanged.Invoke(Me)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Monitor, the parent's DeviceMonitorChanged delegate is invoked on every assignment,
    ''' even when the value did not change.
    ''' </summary>
    Property Connected As Boolean
        Get
            _oLock.EnterReadLock()
            Try
                Return _connected
            Finally
                _oLock.ExitReadLock()
            End Try
        End Get
        Set(ByVal value As Boolean)
            ' A change takes the lock and stores the flag; a change to True also marks every
            ' polled value as old.
            If _connected <> value Then
                _oLock.EnterWriteLock()
                Try
                    If value Then
                        For Each v As Var In Vars
                            v.PolledValueIsOld = True
                        Next
                    End If
                    _connected = value

                Finally
                    _oLock.ExitWriteLock()
                End Try
            End If
            Parent.DeviceMonitorChanged.Invoke(Me)
        End Set
    End Property

    ReadOnly Property Vars As Vars.Vars
        Get
            Return _vars
        End Get
    End Property


    ''' <summary>
    ''' Returns one cached listener per distinct configPort.ToString() key, creating the list on
    ''' first use and calling the subclass factory only when the lookup yields Nothing. Two ports
    ''' whose ToString text is the same share one listener.
    ''' </summary>
    Public Function ClientListener(ByVal configPort As Drivers.NetConfigPort) As DeviceClientListener
        _oLock.EnterReadLock()
        Try
            If _clientListeners Is Nothing Then _clientListeners = New KeyedList(Of String, DeviceClientListener)
            Dim i As String = configPort.ToString
            Dim ret As DeviceClientListener = _clientListeners.Item(i)
            If ret Is Nothing Then
                ret = ClientListenerInstance(configPort)
                _clientListeners.Add(i, ret)
            End If
            Return ret
        Finally
            _oLock.ExitReadLock()
        End Try
    End Function



    'proprieta' Device scaricate dal file appoggio da server
    Public Property IsNetScan As Boolean = False Implements IDeviceService.IsNetScan
    Public Property NetScanRetry As Short Implements IDeviceService.NetScanRetry
    Public Property Log As Boolean = False
    Public Property Authentication As AUTH_DEVICE = AUTH_DEVICE.AD_NO
    Public Property Username As String = ""
    Public Property Password As String = ""
    Public Property Certificate As String = ""
    Public Property DeleteDataAtStart As Boolean = False
    'proprieta' Device scaricate dal file appoggio da server\


    Public Property DevConfig As New DeviceConfig
    Protected _DevConfigChanged As Boolean = False

    ''' <summary>
    ''' A read-and-reset flag: the first read after a subclass sets _DevConfigChanged returns True
    ''' and clears it, so later reads return False until it is set again. Reading it therefore
    ''' consumes the notification.
    ''' </summary>
    Public ReadOnly Property DevConfigChanged() As Boolean
        Get
            If _DevConfigChanged = True Then
                _DevConfigChanged = False
                Return True
            End If
            Return False
        End Get
    End Property

    Protected _DevConfigNotApplied As Boolean = False
    ''' <summary>
    ''' Works the same way as DevConfigChanged, for _DevConfigNotApplied.
    ''' </summary>
    Public ReadOnly Property DevConfigNotApplied() As Boolean
        Get
            If _DevConfigNotApplied = True Then
                _DevConfigNotApplied = False
                Return True
            End If
            Return False
        End Get
    End Property

    '################################################
    ReadOnly Property DeviceWindow As iDeviceWindow
        Get
            _oLock.EnterReadLock()
            Try
                If _fWindow Is Nothing Then _fWindow = DeviceWindowInstance
                Return _fWindow
            Finally
                _oLock.ExitReadLock()
            End Try

        End Get
    End Property

    Private Sub _fWindow_Disposed() Handles _fWindow.Disposed
        _fWindow = Nothing
    End Sub

    ''' <summary>
    ''' Loads the assembly named iFileName from the directory part of GetAssemblyDirectory's value,
    ''' collects the types implementing iDeviceWindow, and instantiates the first one whose simple
    ''' Name matches iFormName exactly. Example: "X.dll" with "FormA" loads "&lt;dir&gt;\X.dll" and
    ''' creates FormA. The same "Window not found" exception is thrown when there are no candidates,
    ''' no name matches, or no instance is created.
    ''' </summary>
    Protected Function LoadWindow(iFileName As String, iFormName As String) As iDeviceWindow
        Dim t As Type = Nothing
        Dim f As String = IO.Path.GetDirectoryName(GetAssemblyDirectory) & "\" & iFileName
        Dim a As System.Reflection.Assembly = AssemblyEx.LoadAssembly(f)
        Dim l As List(Of Type) = AssemblyEx.FindObjectImplementingInterface(a, "iDeviceWindow")
        If l.Count < 1 Then Throw New Exception("Window not found")
        For Each item As Type In l
            If item.Name = iFormName Then t = item : Exit For
        Next
        If t Is Nothing Then Throw New Exception("Window not found")
        ' The True argument makes CreateInstance ignore case on the full name; with no constructor
        ' arguments, the window type needs a parameterless constructor.
        Dim w As iDeviceWindow = a.CreateInstance(t.FullName, True, Reflection.BindingFlags.Default, Nothing, Nothing, Nothing, Nothing)
        If w Is Nothing Then Throw New Exception("Window not found")
        Return w
    End Function

    ''' <summary>
    ''' The integer-ID overloads resolve the variable with ItemFromIDWithoutAddedVariables and
    ''' forward to the Var overloads below.
    ''' </summary>
    Protected Sub SetVarValueByNetRequestEx(ByVal varID As Integer, ByVal cex As CALRAVELException)
        SetVarValueByNetRequestEx(_vars.ItemFromIDWithoutAddedVariables(varID), cex)
    End Sub

    Protected Sub SetVarValueByNetRequestEx(ByVal varID As Integer, ByVal value As Object)
        SetVarValueByNetRequestEx(_vars.ItemFromIDWithoutAddedVariables(varID), value)
    End Sub

    Protected Sub SetVarValueByNetRequestExByForce(ByVal varID As Integer, ByVal value As Object)
        SetVarValueByNetRequestExByForce(_vars.ItemFromIDWithoutAddedVariables(varID), value)
    End Sub
    Protected Sub SetVarValueWithDelayByNetRequestEx(ByVal varID As Integer, ByVal value As Object, Secs As Integer, ResetInitTime As Boolean)
        SetVarValueWithDelayByNetRequestEx(_vars.ItemFromIDWithoutAddedVariables(varID), value, Secs, ResetInitTime)
    End Sub
    Protected Sub SetVarValueWithDelayByNetRequestEx(ByVal varID As Integer, ByVal value As Object, Secs As Integer)
        SetVarValueWithDelayByNetRequestEx(_vars.ItemFromIDWithoutAddedVariables(varID), value, Secs)
    End Sub

    ''' <summary>
    ''' The Var overloads hand the result to the variable through its internal iVarToDriver
    ''' interface; DirectCast throws InvalidCastException for a variable that does not implement it.
    ''' The CALRAVELException overload reports a failure instead of a value.
    ''' </summary>
    Protected Sub SetVarValueByNetRequestEx(ByVal var As Var, ByVal cex As CALRAVELException)
        DirectCast(var, Vars.Internal.iVarToDriver).SetVarValueEx(cex)
    End Sub

    Protected Sub SetVarValueByNetRequestEx(ByVal var As Var, ByVal value As Object)
        DirectCast(var, Vars.Internal.iVarToDriver).SetVarValueEx(value)
    End Sub

    ''' <summary>
    ''' The ByForce and WithDelay variants map to the matching SetVarValueEx methods. Secs is passed
    ''' through, and ResetInitTime is passed only by the four-argument form.
    ''' </summary>
    Protected Sub SetVarValueByNetRequestExByForce(ByVal var As Var, ByVal value As Object)
        DirectCast(var, Vars.Internal.iVarToDriver).SetVarValueExByForce(value)
    End Sub
    Protected Sub SetVarValueWithDelayByNetRequestEx(ByVal var As Var, ByVal value As Object, Secs As Integer)
        DirectCast(var, Vars.Internal.iVarToDriver).SetVarValueExWithDelay(value, Secs)
    End Sub
    Protected Sub SetVarValueWithDelayByNetRequestEx(ByVal var As Var, ByVal value As Object, Secs As Integer, ResetInitTime As Boolean)
        DirectCast(var, Vars.Internal.iVarToDriver).SetVarValueExWithDelay(value, Secs, ResetInitTime)
    End Sub



    ''' <summary>
    ''' Adds to tasks the single task that will read this variable. A grouped variable contributes
    ''' its group's anchor task, with the other members' tasks attached to it as linked clones.
    ''' </summary>
    Protected Friend Sub SetVarsMonSchedule(var As Vars.Var, tasks As List(Of Tasks.Task))
        'acquisizione, e storicizzazione che vengono messe qui perche fatte sullo stesso device come monitor
        'l'aggiornamento dei trend invece viene fatto da application  ma' per tutti i device e considerando letture singole
        'se le letture comuni tra due variabili sono nella differenza tra le loro scadenze le considero un gruppo
        If var.DevConfig.IsInGroup Then
            Dim vg As Vars.Group = var.DevConfig.IsInGroup
            Dim vp = vg.AnchorVar
            ' Starts at index 1, so the member at index 0 is never cloned. Each clone is
            ' retargeted to the anchor's device address before linking. Example: a group of three
            ' variables links two clones to the anchor task and adds one task to the list; a
            ' one-member group links nothing.
            For i As Integer = 1 To vg.Vars.Count - 1
                Dim v As Var = vg.Vars(i)
                Dim tg = v.DevTask.Clone
                tg.DeviceAddress = vp.DevTask.DeviceAddress
                vp.DevTask.LinkTask(tg, v)
            Next
            tasks.Add(vp.DevTask)
        Else
            tasks.Add(var.DevTask)
        End If
    End Sub


    Public Overridable Sub SetDeviceConnected(ByVal SerialNumber As String)
    End Sub
    Public Overridable Sub SetDeviceConnected(ByVal SerialNumber As String, ByVal DeviceAddress As String)
    End Sub


    ''' <summary>
    ''' With no Return statement the function yields the Boolean default, False, unless overridden.
    ''' </summary>
    Public Overridable Function GetDeviceConnected() As Boolean

    End Function


    ''' <summary>
    ''' Queues the task on the node that owns the parent Devices collection, at the given priority.
    ''' </summary>
    Protected Function TaskAdd(task As Tasks.Task, priority As TASK_PRIORITY) As TaskAsyncResult
        Return _parent.Parent.TaskAdd(task, priority)
    End Function

    ''' <summary>
    ''' Maps a raw reading from the range 0..MaxValue linearly onto LowScale..HighScale. Example:
    ''' Low 0, High 100, Max 4095, raw 2048 gives about 50.01. MaxValue 0 gives an infinite or NaN
    ''' Single rather than an exception.
    ''' </summary>
    Protected Function CalculateValueByScale(var As Var, value As Single, MaxValue As Single) As Single
        Return value * (var.GenericParameters.HighScale - var.GenericParameters.LowScale) / MaxValue + var.GenericParameters.LowScale
    End Function

    ''' <summary>
    ''' Inverse of CalculateValueByScale: 50.01 with the same scale maps back to about 2048. Equal
    ''' LowScale and HighScale divide by zero and give an infinite or NaN result.
    ''' </summary>
    Protected Function CalculateRawDataByScale(var As Var, value As Single, MaxValue As Single) As Single
        Return (value - var.GenericParameters.LowScale) * MaxValue / (var.GenericParameters.HighScale - var.GenericParameters.LowScale)
    End Function


    ''' <summary>
    ''' Same two conversions for a sub-variable, which reads its scale from GenericParams.
    ''' </summary>
    Protected Function CalculateValueByScale(var As Vars.SubVariable, value As Single, MaxValue As Single) As Single
        Return value * (var.GenericParams.HighScale - var.GenericParams.LowScale) / MaxValue + var.GenericParams.LowScale
    End Function

    Protected Function CalculateRawDataByScale(var As Vars.SubVariable, value As Single, MaxValue As Single) As Single
        Return (value - var.GenericParams.LowScale) * MaxValue / (var.GenericParams.HighScale - var.GenericParams.LowScale)
    End Function

    ''' <summary>
    ''' The order matters: _vars must exist before CreateVars fills it, and the variables are
    ''' registered with the node and the node's parent before the delegates are wired. Until this
    ''' method finishes, VarChanged and d_NetRequest return Nothing.
    ''' </summary>
    Protected Sub InitBase(TheParent As Devices, TheVarAddress As VarAddress)
        _parent = TheParent
        _address = TheVarAddress.DeviceAddress
        _vars = New Vars.Vars
        CreateVars(TheVarAddress)
        Dim n As Node = TheParent.Parent
        For Each var As Var In _vars
            n.Vars.Add(var)
            n.Parent.Vars.Add(var)
        Next
        n = Nothing
        _d_VarChanged = AddressOf VarChanged_proc
        _d_NetRequest = AddressOf NetRequest
    End Sub

    ''' <summary>
    ''' Standard dispose pattern. SuppressFinalize is called after Dispose(True), and any number of
    ''' later Dispose calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Teardown order is window, then the subclass's Terminate, then the listeners, then the
    ''' variables. Any exception in that block is swallowed, and _parent is still cleared
    ''' afterwards.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me._disposed Then
            If disposing Then

                _disposeRequested = True

                Try
                    If Not _fWindow Is Nothing Then _fWindow.Close()
                    Terminate()
                    If Not _clientListeners Is Nothing Then
                        ' Walks the listeners from the last index down, disposing and removing
                        ' each one, so removals never shift the indices that are still to be
                        ' visited.
                        For i As Integer = _clientListeners.Count - 1 To 0 Step -1
                            _clientListeners.Item(i).Value.Dispose()
                            _clientListeners.RemoveAt(i)
                        Next
                        _clientListeners = Nothing
                    End If
                    _vars = Nothing
                Catch ex As Exception
                End Try
                _parent = Nothing

            End If
        End If
        ' Also set when disposing is False, although nothing is released on that path.
        Me._disposed = True
    End Sub
End Class
End Namespace
