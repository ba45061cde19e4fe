Imports CALRAVEL.Nodes
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Nodes.Devices

Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.C308.Nodes.Drivers
Imports CALRAVEL.C308.Nodes.Devices.DevicesC308
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.C308.Tasks

''' <summary>
''' Node for C308 loggers. Init wires in DriverC308 and DevicesC308, and PollDevices queues one
''' task per stale polled var.
''' </summary>
Public Class NodeC308
    Inherits Node
    Private _bTracing As Boolean
    Const _friendlyName As String = "C308"

    '----------------------------------------------------------------------------
    ' Name:         Tracing
    ' Parameters:   
    ' Candidates:
    ' Usage:
    '		active/disable comm tracing
    ' Side Effects:
    '----------------------------------------------------------------------------
    Public Overrides Property Tracing() As Boolean
        Get
            Return _bTracing
        End Get
        Set(ByVal value As Boolean)
            _bTracing = value
        End Set
    End Property

    Protected Overrides ReadOnly Property FriendlyName() As String
        Get
            Return _friendlyName
        End Get
    End Property

    ' Name:         Init
    ' Parameters:   
    ' Candidates:
    ' Usage:
    '		init noponent 
    ' Side Effects:
    '----------------------------------------------------------------------------
    Public Overloads Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Nodes, _
                                 ByRef TheNetConfig As NetConfig)
        ' InitBase receives the config with FriendlyName already set to "C308".
        TheNetConfig.Assembly.FriendlyName = _friendlyName
        MyBase.InitBase(TheParent, TheNetConfig, New DriverC308, New Devices.DevicesC308)
    End Sub

    ' Name:         NodeOnLine
    ' Parameters:   true/false
    ' Candidates:
    ' Usage:
    '		set the noponent  on-line status
    ' Side Effects:
    '----------------------------------------------------------------------------
    Protected Overrides Sub NodeOnline(ByVal online As Boolean)
        If _netConfig.Simulating Then
        End If
    End Sub

    ' Name:         PollDevices
    ' Parameters:   
    ' Candidates:
    ' Usage:
    '		poll all devices in the noponent
    ' Side Effects:
    '----------------------------------------------------------------------------
    Protected Overrides Sub PollDevices()
        Dim device As Device
        Dim var As Var
        For Each device In Devices
            ' We cannot just skip devices because it can be necessary to poll
            ' at least one parameter to detect a connected device
            If device.Monitor And (device.Connected Or Not _netConfig.Monitor.MonitorNet) Then
                For Each var In device.Vars

                    ''    - var variables (at least polled) and task related variables (all) are bound 
                    ''      to iVarToDriver so the driver can update the value interacting with the 
                    ''      physical network thru its proprietary library
                    ''The datalogger variables are processed just like normal Vars using special Variables Actions.
                    ''Particularly they have two variables to call the GetBulkReadings and GetBulkValues 
                    ''DriverNetFunctions. The last ReadRequested value is kept as bulk is accumulated.
                    ''Bulk are added to tasks with proper task name. Different name with different start addresses
                    ''(absolute from driver view).
                    If var.VarMon = VAR_MON.VM_POLLED AndAlso var.PolledValueIsOld AndAlso Not var.ReadRequested Then

                        Dim taskaction As TASK_ACTION
                        Dim _task As Task

                        ' Vars with an enabled datalogger are queued as ACT_POLL_BATCH, which
                        ' the driver answers with status plus temperature log. These tasks
                        ' carry no extra args.
                        If var.Address.VarConfig.DataloggerSupported AndAlso var.Datalogger.Enabled Then
                            'complete logs will be collected as bulks so a single logvar will be executed to collect all the memory
                            taskaction = TASK_ACTION.ACT_POLL_BATCH
                            _task = New TaskC308(taskaction, Me.Driver, device, var)

                        Else

                            taskaction = TASK_ACTION.ACT_POLL
                            _task = New TaskC308(taskaction, Me.Driver, device, var)

                        End If
                        TaskAdd(_task, ZabutLegacy.Calcara.TASK_PRIORITY.TSP_NORMAL)

                    End If

                Next

            End If

        Next

    End Sub

    ' Name:         Process TaskExecuted (by the socket class)
    ' Parameters:   the task 
    ' Candidates:
    ' Usage:
    '		dispatch task result according to task origin
    ' Side Effects:
    '----------------------------------------------------------------------------
    Protected Overrides Sub TaskExecuted(ByVal te As TaskExecution)
        ' Only a failed command that carries an exception is handled here; a failure with
        ' Exception Nothing passes through silently.
        Dim myEx As CALRAVELException = Nothing
        Dim _task As C308.Tasks.TaskC308 = CType(te.Task, TaskC308)

        Try

            If Not _task.Command.Success AndAlso Not _task.Command.Exception Is Nothing Then
                ' treat network error
                ProcessTaskError(te)

                ' treat node or connection error
                Dim e As CALRAVEL_ERR = _task.Command.Exception.ErrCode
                ' Communication and node-connection errors always reset the connection. Any
                ' other error resets it only once every polled device is in error.
                If e = CALRAVEL_ERR.CALRAVEL_ERR_COM OrElse e = CALRAVEL_ERR.CALRAVEL_ERR_NODECONNECTION Then
                    ProcessSocketError() ' if something goes wrong we disconnect and try to reconnect
                ElseIf AllPolledDevicesInError Then
                    ProcessSocketError()
                End If
            End If

        Catch ex As CALRAVELException
            myEx = ex
        Catch ex As Exception
            myEx = New CALRAVELException(ex)
        Finally
            ' This runs only when the handling above itself threw. In that case the task is
            ' removed and disposed here, and the exception is rethrown wrapped.
            If Not myEx Is Nothing Then
                'If the task is not completed due to a broken connection or error reading or writing
                'the var configuration address changed so the node is sending other tasks causing an unwanted new error
                'related to an invalid address
                If Not _task Is Nothing Then
                    _task.Command.Exception = myEx
                    TaskRemoveAndDispose(te)
                End If

                Throw New CALRAVELException(myEx)
            End If
        End Try

        Return
    End Sub

    ''' <summary>
    ''' Produces 15·sin(os/60), rounded to 2 decimals, after sleeping 998 to 2997 ms. os is
    ''' Static and grows by one per call, so the value repeats every 2π·60 ≈ 377 calls; for
    ''' example os = 30 gives 15·sin(0.5) ≈ 7.19.
    ''' </summary>
    Private Sub GetSimulatedDelayedAnalogValue(ByVal theVar As Var)
        Static os As Integer
        Dim r As Integer
        Dim d As Integer
        r = 0
        d = 0


        Randomize(Now.Millisecond)
        r = (Int(100 * Rnd() + 1) - 2)
        System.Threading.Thread.Sleep(Int(2000 * Rnd() + 1000) - 2) ' simulating delay
        If (r > 0) Then r = 0
        If (r < 0) Then r = -1

        CType(theVar, iVarToDriver).SetVarValueEx(CDbl(FormatNumber((System.Math.Sin(os / 60 + d) * 15), 2)))
        os += 1
        d += 1
    End Sub

    Protected Overrides Sub Terminate()

    End Sub

End Class
