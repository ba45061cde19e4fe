' Node that polls Smart1 TCP devices and reacts to failed tasks. Init names the node and passes a
' new DriverSM1TCP and DevicesSM1TCP to InitBase. PollDevices then queues a TaskSM1TCP for each
' stale, continuously monitored variable, and TaskExecuted decides afterwards whether a failure
' counts as a socket error.
Imports CALRAVEL.Metabase
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tasks
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Internal
Imports CALRAVEL
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Drivers
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices

Namespace Nodes
Public Class NodeSM1TCP
    Inherits Node
    Private _bTracing As Boolean

    Private Const _friendlyName As String = "Smart1"

    Public Overrides Property Tracing As Boolean
        Get
            Return _bTracing
        End Get
        Set(value As Boolean)
            _bTracing = value
        End Set
    End Property

    Protected Overrides ReadOnly Property FriendlyName() As String
        Get
            Return _friendlyName
        End Get
    End Property

    Protected Overrides Sub NodeOnline(online As Boolean)
        If Not _netConfig.Simulating Then
        End If

    End Sub

    ''' <summary>
    ''' A device is polled when it is monitored and is either connected or net monitoring is off; a
    ''' variable is queued only when it is continuously monitored, its polled value is old and no
    ''' read is already requested, so a pending read is not queued twice.
    ''' </summary>
    Protected Overrides Sub PollDevices()
        Dim d As Device
        Dim v As Var
        For Each d In Me.Devices
            If d.Monitor And (d.Connected Or Not _netConfig.Monitor.MonitorNet) Then
                For Each v In d.Vars
                    'checks if var is polled

                    If v.VarMon = CALRAVEL.Vars.VAR_MON.VAR_CONT_MON _
                        AndAlso v.PolledValueIsOld _
                        AndAlso Not v.ReadRequested Then


                        Dim newTask As TaskSM1TCP
                        ' A datalogger read is chosen only when the variable's config supports a
                        ' datalogger and the datalogger is enabled; every other case reads the
                        ' real-time value.
                        If v.Address.VarConfig.DataloggerSupported Then
                            If v.Datalogger.Enabled Then
                                newTask = New TaskSM1TCP(TASK_ACTION.TASK_READ_DATALOGGER, Me.Driver, d, v)
                            Else
                                newTask = New TaskSM1TCP(TASK_ACTION.TASK_READ_RT_VAR, Me.Driver, d, v)
                            End If
                        Else
                            newTask = New TaskSM1TCP(TASK_ACTION.TASK_READ_RT_VAR, Me.Driver, d, v)
                        End If
                        Me.TaskAdd(newTask, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
                    End If
                Next
            End If
        Next

    End Sub

    Protected Overrides Sub TaskExecuted(te As TaskExecution)
        Dim ex As CALRAVELException = Nothing
        Dim t As TaskSM1TCP = DirectCast(te.Task, TaskSM1TCP)

        Try
            ' Only failures that carry an exception are handled. CANT_CONNECT and GENERIC (GENERIC
            ' is also raised when the driver cannot resolve the host) go straight to socket-error
            ' handling, while any other code, the driver's CONNECTION_ERR included, does so only
            ' when all polled devices are in error.
            If Not t.Command.Success AndAlso t.Command.Exception IsNot Nothing Then
                Me.ProcessTaskError(te)

                Select Case t.Command.Exception.ErrCode
                    Case CALRAVEL_ERR.CALRAVEL_ERR_CANT_CONNECT, CALRAVEL_ERR.CALRAVEL_ERR_GENERIC
                        'socket error
                        Me.ProcessSocketError()
                    Case Else
                        If Me.AllPolledDevicesInError Then
                            Me.ProcessSocketError()
                        End If
                End Select
            End If
        Catch ex1 As CALRAVELException
            ex = ex1
        Catch ex2 As Exception
            ex = New CALRAVELException(ex2)
        Finally
            ' An exception raised while handling the failure is stored on the command, the task is
            ' removed and disposed, and the error is rethrown wrapped.
            If ex IsNot Nothing Then
                If t IsNot Nothing Then
                    t.Command.Exception = ex
                    Me.TaskRemoveAndDispose(te)
                End If
                Throw (New CALRAVELException(ex))
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Sleeps a random 998 to 2997 ms, then sets the variable to 15·sin(tick/60) rounded to two
    ''' decimals, with phase 0 at that point. Tick is static and grows by one per call, so for
    ''' example tick 90 gives sin(1.5)·15 ≈ 14.96.
    ''' </summary>
    Private Sub GetSimulatedDelayedAnalogValue(TheVar As Var)
        Static tick As Integer = 0
        Dim direction As Integer = 0
        Dim phase As Integer = 0

        Randomize(Now.Millisecond)
        direction = CInt(Int(100 * Rnd() + 1) - 2)
        System.Threading.Thread.Sleep(CInt(Int(2000 * Rnd() + 1000) - 2))
        If direction > 0 Then
            direction = 0
        End If
        If direction < 0 Then
            direction = -1
        End If
        CType(TheVar, iVarToDriver).SetVarValueEx(CDbl(FormatNumber(Math.Sin(tick / 60 + phase) * 15, 2)))
        tick += 1
        phase += 1
    End Sub

    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Nodes, ByRef TheNetConfig As CALRAVEL.Nodes.Drivers.NetConfig)
        TheNetConfig.Assembly.FriendlyName = _friendlyName
        Me.InitBase(TheParent, TheNetConfig, New DriverSM1TCP(), New DevicesSM1TCP())
    End Sub

    Protected Overrides Sub Terminate()
    End Sub


End Class
End Namespace
