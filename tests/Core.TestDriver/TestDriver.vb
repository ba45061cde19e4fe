' Test driver: a node whose "wire" is a register map held by the driver.
' A read copies the register into the var, a write stores the var's value in the register,
' and a device whose address starts with "DL" queues a datalogger block on each read.
Public Class TestNode
    Inherits Node
    Public Overrides Property Tracing As Boolean
    Protected Overrides ReadOnly Property FriendlyName As String
        Get
            Return "TEST"
        End Get
    End Property
    ''' <summary>
    ''' A simulator is created only when the net config asks for simulation.
    ''' </summary>
    Public Overrides Sub Init(TheParent As Nodes, ByRef TheNetConfig As NetConfig)
        InitBase(TheParent, TheNetConfig, New TestDriver, New TestDevices, If(TheNetConfig.Simulating, New TestSimulator, Nothing))
    End Sub
    Protected Overrides Sub NodeOnline(online As Boolean)
    End Sub
    Protected Overrides Sub Terminate()
    End Sub
    ''' <summary>
    ''' Only commands that did not succeed go to error processing.
    ''' </summary>
    Protected Overrides Sub TaskExecuted(te As Tasks.TaskExecution)
        If Not te.Task.Command.Success Then ProcessTaskError(te)
    End Sub
    ''' <summary>One poll read for each monitored var that has none pending.</summary>
    Protected Overrides Sub PollDevices()
        For Each d As Device In Devices
            For Each v As Var In d.Vars
                ' ReadRequested keeps a var from getting a second poll while one is still pending.
                ' Vars with VM_NONE are never polled.
                If v.VarMon <> VAR_MON.VM_NONE AndAlso Not v.ReadRequested Then
                    ' The last argument marks the command as a poll.
                    TaskAdd(New TestTask(New TestCommand(TASK_ACTION.TA_POLL_VAR, Driver, d, v, Nothing, True)), TASK_PRIORITY.NORMAL)
                End If
            Next
        Next
    End Sub
End Class

Public Class TestSimulator
    Inherits Simulate.Simulator
    Public Overrides Sub Init(TheParent As Node)
        InitBase(TheParent)
    End Sub
    Protected Overrides Sub Terminate()
    End Sub
End Class

''' <summary>
''' Registers and LinkUp are shared by every node in the process. A register key joins the device
''' address and var ID with "/", so var VALUE of device DL1 is "DL1/VALUE".
''' </summary>
Public Class TestDriver
    Inherits Driver
    ''' <summary>The registers of every device on the wire, by "device/var".</summary>
    Public Shared ReadOnly Registers As New Concurrent.ConcurrentDictionary(Of String, Object)
    ''' <summary>While False, Connect fails as a missing link would.</summary>
    Public Shared LinkUp As Boolean = True

    ''' <summary>
    ''' Returns the shared flag, so clearing LinkUp makes connecting fail for every node.
    ''' </summary>
    Public Overrides Function Connect() As Boolean
        Return LinkUp
    End Function
    Public Overrides Sub Disconnect()
    End Sub
    Public Overrides Sub Init(TheParent As Node, TheNetConfig As NetConfig)
        InitBase(TheParent, TheNetConfig)
    End Sub
    Protected Overrides Sub Terminate()
    End Sub
    Protected Overrides Sub NetRequest(args As TaskCommandEventArgs)
        Dim cmd = CType(args.Command, TestCommand)
        Dim key = cmd.Var.Address.DeviceAddress & "/" & cmd.Var.Address.ID
        Dim itd = CType(cmd.Var, Internal.iVarToDriver)
        ' With the link down, every request fails with a driver timeout before any register is
        ' read or written.
        If Not LinkUp Then Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_DRIVER_TIMEOUT)
        If cmd.Action = TASK_ACTION.TA_SET_VAR Then
            ' A write stores its first argument and then carries on like a read, so the var takes
            ' the value just written and returns it.
            Registers(key) = cmd.Args(0)
        End If
        Dim value As Object = Nothing
        ' A var with no register fails with ERR_UNSUPPORTED_VAR, naming the key.
        If Not Registers.TryGetValue(key, value) Then Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_UNSUPPORTED_VAR, key)
        itd.SetVarValueEx(value)
        cmd.RtnArgs.Add(value)
        ' For DL devices, each read or write also queues a datalogger block holding one entry of
        ' the value, stamped with the current time.
        If cmd.Var.Address.DeviceAddress.StartsWith("DL") Then
            Dim block As New StruttureDati.Datalogger.DLBlock(Date.Now, 1)
            block.Enqueue(New StruttureDati.Datalogger.DLEntry(Date.Now, value))
            itd.EnqueueDataLoggerBlock(block)
        End If
    End Sub
End Class

Public Class TestDevices
    Inherits Devices
    Public Overrides Function Add(ByRef TheVarAddress As VarAddress) As Device
        ' A second var address for the same device returns the device already created instead of a
        ' new one.
        If Contains(TheVarAddress.DeviceAddress) Then Return Item(TheVarAddress.DeviceAddress)
        Dim d As New TestDevice
        d.Init(Me, TheVarAddress)
        MyBase.Add(d)
        Return d
    End Function
    Public Overrides Sub Init(TheParent As Node)
        InitBase(TheParent)
    End Sub
End Class

Public Class TestCommand
    Inherits Tasks.TaskCommand
    Public Sub New(action As TASK_ACTION, driver As Driver, device As Device, var As Var, args As ArrayList, Optional poll As Boolean = False)
        MyBase.New(driver, device, var, poll)
        Me.Action = action
        ' Args are copied into the command when given. Nothing leaves the command's Args empty.
        If args IsNot Nothing Then Me.Args.AddRange(args)
    End Sub
End Class

Public Class TestTask
    Inherits Tasks.Task
    Public Sub New(cmd As TestCommand)
        MyBase.New(cmd)
    End Sub
    Public Overrides ReadOnly Property Name As String
        Get
            Return Command.ToString
        End Get
    End Property
End Class

Public Class TestDevice
    Inherits Device
    ''' <summary>Var IDs every test device holds.</summary>
    Public Shared ReadOnly VarIDs As String() = {"VALUE", "SETPOINT"}

    ''' <summary>
    ''' Each test device gets the vars VALUE and SETPOINT, both analog, readable and writable.
    ''' Datalogger support is on only for addresses starting with "DL".
    ''' </summary>
    Protected Overrides Sub CreateVars(TheVarAddress As VarAddress)
        Dim conf As VarConfig
        conf.DataloggerSupported = TheVarAddress.DeviceAddress.StartsWith("DL")
        TheVarAddress.VarConfig = conf
        For Each id In VarIDs
            ' The same address object is reused for each var, with only its ID changed.
            TheVarAddress.ID = id
            Dim v As Var
            ' In simulation the var is a simulated digital var added directly. Otherwise the var
            ' collection creates it.
            If TheVarAddress.NetConfig.Simulating Then
                v = New Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                _vars.Add(v)
            Else
                v = _vars.Add(Me, TheVarAddress)
            End If
            CType(v, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_ANALOG Or VAR_VALUE_BEHAVIOUR.VVB_READ Or VAR_VALUE_BEHAVIOUR.VVB_WRITE)
        Next
    End Sub
    Public Overrides Sub Init(TheParent As Devices, TheVarAddress As VarAddress)
        InitBase(TheParent, TheVarAddress)
    End Sub
    Protected Overrides Sub NetRequest(args As TaskCommandEventArgs)
        CType(args.Command, TestCommand).DriverRequest(args)
    End Sub
    Protected Overrides Function ReadVar(var As Var, args As ArrayList) As TaskAsyncResult
        ' Reads and writes are queued as tasks at normal priority, using the driver of the node
        ' that owns this device's collection.
        Return TaskAdd(New TestTask(New TestCommand(TASK_ACTION.TA_GET_VAR, Parent.Parent.Driver, Me, var, args)), TASK_PRIORITY.NORMAL)
    End Function
    Protected Overrides Function WriteVar(var As Var, args As ArrayList) As TaskAsyncResult
        Return TaskAdd(New TestTask(New TestCommand(TASK_ACTION.TA_SET_VAR, Parent.Parent.Driver, Me, var, args)), TASK_PRIORITY.NORMAL)
    End Function
    Public Overrides Function ExecuteVarRead(VarName As String) As TaskAsyncResult
        Return Vars.ItemFromID(VarName).Read(New ArrayList)
    End Function
    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As TaskAsyncResult
        Return Vars.ItemFromID(VarName).Write(New ArrayList({Value}))
    End Function
    Protected Overrides Function ReadTasksAreLinked(task1 As Tasks.Task, task2 As Tasks.Task) As Boolean
        ' Two read tasks are never treated as linked.
        Return False
    End Function
    Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)
    End Sub
    Public Overrides Function GetLogVar(Name As String) As Object
        Return Nothing
    End Function
    Public Overrides Sub SetLogVar(Name As String, Value As Object)
    End Sub
    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Return Nothing
    End Function
    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
    End Sub
    Public Overrides ReadOnly Property DeviceType As DEVICE_TYPE
        Get
            Return DEVICE_TYPE.DEVICE_TYPE_UNKNOWN
        End Get
    End Property
    Public Overrides ReadOnly Property DeviceModel As String
        Get
            Return "TEST"
        End Get
    End Property
    Public Overrides ReadOnly Property EnumDeviceModel As Short
        Get
            Return 0
        End Get
    End Property
    Public Overrides ReadOnly Property DeviceOrigin As String
        Get
            Return "TEST"
        End Get
    End Property
    Public Overrides Property Tracing As Boolean
    ''' <summary>
    ''' Test devices offer no client listener and no device window.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function
    Protected Overrides ReadOnly Property DeviceWindowInstance As iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property
    Protected Overrides Sub Terminate()
    End Sub
End Class
