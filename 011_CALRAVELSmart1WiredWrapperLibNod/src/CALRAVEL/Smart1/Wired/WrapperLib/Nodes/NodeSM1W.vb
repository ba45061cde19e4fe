' Implements a Smart1 wired node that queues read tasks for polled variables and reacts to failed
' tasks. Init passes the driver, the device collection and, when simulating, a simulator to
' InitBase. PollDevices then creates TaskSM1W read tasks at normal priority, and TaskExecuted
' inspects each finished task. A failed task's error is processed and may escalate to socket error
' handling. An exception raised while handling it removes and disposes that task, then is
' rethrown.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers
Imports CALRAVEL.Smart1.Wired.WrapperLib.Diagnostics
Imports CALRAVEL.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes
    Public Class NodeSM1W
        Inherits Node

        ''' <summary>
        ''' Backing field for Tracing; reads and writes have no side effects here.
        ''' </summary>
        Private _bTracing As Boolean : Public Overrides Property Tracing() As Boolean
            Get
                Return _bTracing
            End Get
            Set(value As Boolean)
                _bTracing = value
            End Set
        End Property

        Const _friendlyName As String = "Smart1"
        Protected Overrides ReadOnly Property FriendlyName() As String
            Get
                Return _friendlyName
            End Get
        End Property

        Protected Overrides Sub NodeOnline(online As Boolean)
            If _netConfig.Simulating Then
            End If
        End Sub

        ''' <summary>
        ''' Queues a read for each polled variable whose value is stale, skipping variables already
        ''' flagged with a pending read.
        ''' </summary>
        Protected Overrides Sub PollDevices()
            For Each d As Device In Devices
                ' A device is polled when it is monitored and either connected or network
                ' monitoring is off, so disconnected devices still get reads when connection state
                ' is not monitored.
                If d.Monitor And (d.Connected Or Not _netConfig.Monitor.MonitorNet) Then
                    For Each v As Var In d.Vars
                        If v.VarMon = VAR_MON.VM_POLL AndAlso v.PolledValueIsOld AndAlso Not v.ReadRequested Then
                            Dim t As TaskSM1W
                            ' Variables with an enabled datalogger on a datalogger-capable address
                            ' get the datalog read action; all others get a plain read.
                            If v.Address.VarConfig.DataloggerSupported AndAlso v.Datalogger.Enabled Then
                                t = New TaskSM1W(TASK_ACTION.TA_GET_VALUE_DATALOG, Driver, d, v)
                            Else
                                t = New TaskSM1W(TASK_ACTION.TA_GET_VALUE, Driver, d, v)
                            End If
                            TaskAdd(t, ZabutLegacy.Calcara.TASK_PRIORITY.TP_NORMAL)
                        End If
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Handles only failed tasks that carry an exception: the error is processed first.
        ''' Port-unavailable and driver-denied errors then always trigger socket error handling,
        ''' while other errors do so only when all polled devices are in error.
        ''' </summary>
        Protected Overrides Sub TaskExecuted(te As TaskExecution)
            Dim myEx As CALRAVELException = Nothing
            Dim t As TaskSM1W = CType(te.Task, TaskSM1W)

            Try
                If Not t.Command.Success AndAlso t.Command.Exception IsNot Nothing Then
                    ProcessTaskError(te)
                    Select Case t.Command.Exception.ErrCode
                        Case CALRAVEL.Exceptions.CALRAVEL_ERR.ET_ERROR_NET_PORT_NOTAVAIL, CALRAVEL.Exceptions.CALRAVEL_ERR.ET_ERROR_NET_DRIVER_DENIED
                            ProcessSocketError()
                        Case Else
                            If AllPolledDevicesInError Then
                                ProcessSocketError()
                            End If
                    End Select

                End If
            Catch ex As CALRAVELException
                myEx = ex
            Catch ex As Exception
                myEx = New CALRAVELException(ex)
            Finally
                ' If handling itself failed, the exception is stored on the command, the task is
                ' removed and disposed, and a wrapped exception is thrown.
                If myEx IsNot Nothing Then
                    If t IsNot Nothing Then
                        t.Command.Exception = myEx
                        TaskRemoveAndDispose(te)
                    End If
                    Throw New CALRAVELException(myEx)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Sleeps between 998 and 2997 ms, then sets the variable to 15·sin(spa/60) rounded to two
        ''' decimals. spa persists across calls and grows by one each call, so for example spa 90
        ''' gives about 14.96.
        ''' </summary>
        Private Sub GetSimulatedDelayedAnalogValue(TheVar As Var)
            Static spa As Int32 = 0
            Dim x As Int32 = 0
            Dim y As Int32 = 0

            Randomize(Now.Millisecond)
            x = (Int(100 * Rnd() + 1) - 2)
            Threading.Thread.Sleep(Int(2000 * Rnd() + 1000) - 2)
            If x > 0 Then
                x = 0
            End If
            If x < 0 Then
                x = -1
            End If

            CType(TheVar, iVarToDriver).SetVarValueEx(CDbl(FormatNumber(((Math.Sin(spa / 60 + y) * 15)), 2)))
            spa += 1
            y += 1
        End Sub

        ''' <summary>
        ''' Stamps the Smart1 friendly name on the config's assembly before the driver and device
        ''' collection are handed to InitBase.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Nodes, ByRef TheNetConfig As NetConfig)
            TheNetConfig.Assembly.FriendlyName = _friendlyName
            ' A simulating node gets the driver's simulator, which generates the devices' simulated vars.
            InitBase(TheParent, TheNetConfig, New Nodes.Drivers.DriverSM1W(), New Nodes.Devices.DevicesSM1W(), If(TheNetConfig.Simulating, New Simulate.URT232Simulator(), Nothing))
        End Sub

        Protected Overrides Sub Terminate()

        End Sub
    End Class

End Namespace
