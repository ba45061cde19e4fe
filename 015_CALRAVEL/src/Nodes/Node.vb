' Abstract base for a device-network node: it owns the driver, devices, vars, settings and
' optional simulator, and it runs a background ContinuusThread that drives everything else. That
' thread loops about every 10 ms, re-arming polling timers, calling PollDevices, stepping a
' connection state machine held in _CnnStatus and executing queued tasks one at a time through
' MainWork. A per-instance request counter in RequestComm enables _tmrComm, and each expiry of
' that timer allows one MainWork step. InitBase must run before anything else, because it creates
' the timers, the queue and the thread. Dispose stops the thread, disconnects and releases the
' children.
Imports System.Net.Sockets
Imports System.Threading

Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Batia

Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Globals
Imports CALRAVEL.Simulate
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions

Namespace Nodes
Public MustInherit Class Node
  Implements IDisposable

  Private _disposed As Boolean = False
  Private _disposeRequested As Boolean = False

  Protected _name As String
  Protected _parent As Nodes
  Private _address As String
  Private _driver As Driver
  Private _devices As Devices.Devices
  Private _vars As Vars.Vars
  Private _online As Boolean
  Private _settings As XMLSettings

  Private _simulator As Simulator

  Private WithEvents _fWindow As iNodeWindow

  ''' <summary>
  ''' Guards writes to _online, the device enumeration in AllPolledDevicesInError and the
  ''' polling-timer reset in MonitorDevicesChanged_proc.
  ''' </summary>
  Private _oLock As New ReaderWriterLockSlim

  Private _d_MonitorDevicesChanged As d_MonitorDevicesChanged
  ''' <summary>
  ''' 3600000 ms is one hour, the second wait TerminateWork allows for the worker to stop before it
  ''' aborts the thread.
  ''' </summary>
  Private _resolveDeadlockOnDisposingAfterMsecs As Integer = 3600000

  ''' <summary>
  ''' In seconds; multiplied by 1000 it gives the 3000 ms that a CNN_STAT_NONE to CONNECTING step
  ''' waits for the driver.
  ''' </summary>
  Private Const CNN_TIMEOUT_INTERVAL As Long = 3
  Private Const CYCLE_SECS As Long = 1

  ''' <summary>
  ''' Connection state, read and changed by MainWork_CheckConnection, MainWork_CheckConnectionIdle,
  ''' ProcessSocketError and Disconnect on the worker thread.
  ''' </summary>
  Private _CnnStatus As CNN_STAT
  Private _tmrComm As TimerTimeout
  Private _pollingNetSecs As Double
  ''' <summary>
  ''' Starts at the largest Double; it drops to one second only when MonitorDevicesChanged_proc
  ''' runs.
  ''' </summary>
  Private _pollingDevicesSecs As Double = Double.MaxValue
  Private _tmrPollingNet As TimerTimeout
  Private _tmrPollingDevices As TimerTimeout
  Private _tmrWaitConnection As TimerTimeout
  Private _tmrWaitIdle As TimerTimeout
  Private _netPolled As Boolean
  Private _devicesPolled As Boolean
  Private _rebooting As Boolean
  Private _socketError As Boolean
  Private _netWorking As Boolean
  Private _driverConnected As Boolean
  Private _driverBusy As Boolean

  Private WithEvents _mainContinuusThread As ContinuusThread

  Private _taskQueue As Tasks.TaskQueue
  ''' <summary>
  ''' The task being executed right now, taken from index 0 of the queue, or Nothing when MainWork
  ''' must start the next one.
  ''' </summary>
  Private _currentTastExecution As Tasks.TaskExecution = Nothing
  Protected _netConfig As NetConfig

  Friend Delegate Sub d_MonitorDevicesChanged()

#Region "Public Implementation"
  Public MustOverride Property Tracing As Boolean
  Protected MustOverride Sub NodeOnline(ByVal online As Boolean)
  Protected MustOverride ReadOnly Property FriendlyName() As String
  Public MustOverride Sub Init(ByVal TheParent As Nodes, ByRef TheNetConfig As NetConfig)
  Protected MustOverride Sub Terminate()
  ''' <summary>
  ''' Called on the worker thread once a task reports Executed, before linked tasks are pulled and
  ''' before the task leaves the queue.
  ''' </summary>
  Protected MustOverride Sub TaskExecuted(ByVal te As Tasks.TaskExecution)
  ''' <summary>
  ''' Called from MainWork_CheckPolling each time the device polling timer expires, after any
  ''' pending Delay has elapsed.
  ''' </summary>
  Protected MustOverride Sub PollDevices()

  Public ReadOnly Property Parent As Nodes
    Get
      Return _parent
    End Get
  End Property
  Public ReadOnly Property Address As String
    Get
      Return _address
    End Get
  End Property
  Public ReadOnly Property Driver As Driver
    Get
      Return _driver
    End Get
  End Property
  Public ReadOnly Property Devices As Devices.Devices
    Get
      Return _devices
    End Get
  End Property
  Public ReadOnly Property Vars As Vars.Vars
    Get
      Return _vars
    End Get
  End Property
  Public Property Name As String
    Set(ByVal value As String)
      _name = value
    End Set
    Get
      Return _name
    End Get
  End Property
  Public ReadOnly Property Settings As SettingsBase
    Get
      Return _settings
    End Get
  End Property
  Public ReadOnly Property Simulator As Simulator
    Get
      Return _simulator
    End Get
  End Property
#End Region

#Region "Public"
  Protected Sub InitBase(ByVal TheParent As Nodes, ByVal TheNetConfig As NetConfig, ByVal TheDriver As Driver, ByVal TheDevices As Devices.Devices)
    InitBase(TheParent, TheNetConfig, TheDriver, TheDevices, Nothing)
  End Sub
  ''' <summary>
  ''' Order matters: the name is built and capped at 200 characters before the settings file is
  ''' named from it, so that file name is at most 204 characters. The simulator, driver and devices
  ''' are initialised next, and InitBaseWork runs last so the worker thread never sees unset fields.
  ''' </summary>
  Protected Sub InitBase(ByVal TheParent As Nodes, ByVal TheNetConfig As NetConfig, ByVal TheDriver As Driver, ByVal TheDevices As Devices.Devices, ByVal TheSimulator As Simulator)
    _parent = TheParent
    _address = NodeGetAddress(TheNetConfig)
    _name = "Node " & NodeGetFriendlyAddress(FriendlyName, TheNetConfig.Port.Type, TheNetConfig.Port.Address)
    If _name.Length > 200 Then
      _name = _name.Substring(0, 200)
    End If
    _settings = New XMLSettings(_name & ".xml")

    _vars = New Vars.Vars

    _simulator = TheSimulator
    If _simulator IsNot Nothing Then
      _simulator.Init(Me)
    End If

    _netConfig = TheNetConfig
    _driver = TheDriver
    _driver.Init(Me, TheNetConfig)

    _devices = TheDevices
    _devices.Init(Me)

    InitBaseWork()
  End Sub
  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)

    GC.SuppressFinalize(Me)
  End Sub
  ''' <summary>
  ''' Teardown order is: go offline, drop the simulator, close the window, stop the worker, call
  ''' Terminate, then dispose devices before the driver. Only the disposing path releases members,
  ''' but _disposed is set on every call, so later calls only log.
  ''' </summary>
  Private Sub Dispose(ByVal disposing As Boolean)
    LogWithSizeControlTimeCR("Node.Dispose " & Me.Address)
    If Not Me._disposed Then
      If disposing Then
        _disposeRequested = True
        _online = False

        If _simulator IsNot Nothing Then
          _simulator.Dispose()
          _simulator = Nothing
        End If

        ' Errors from closing the window, stopping the worker or Terminate are swallowed, so
        ' devices and the driver are still disposed.
        Try
          If _fWindow IsNot Nothing Then
            _fWindow.Close()
          End If

          TerminateWork()
          Terminate()
        Catch ex As Exception
        End Try

        If _simulator IsNot Nothing Then
          _simulator.Dispose()
          _simulator = Nothing
        End If

        If _devices IsNot Nothing Then
          LogWithSizeControlTimeCR("_devices.Dispose " & Me.Address)
          _devices.Dispose()
          _devices = Nothing
        End If
        _vars = Nothing
        If _driver IsNot Nothing Then
          LogWithSizeControlTimeCR("_driver.Dispose " & Me.Address)
          _driver.Dispose()
          _driver = Nothing
        End If
        _parent = Nothing
      End If
      LogWithSizeControlTimeCR("End Dispose " & Me.Address)
    End If
    Me._disposed = True
  End Sub
#End Region

#Region "Online"
  ''' <summary>
  ''' The value is written under the write lock, then the simulator and NodeOnline are updated on
  ''' the caller's thread outside the lock. The worker notices the change through its oldOnline
  ''' comparison and re-arms its polling timers.
  ''' </summary>
  Public Property Online As Boolean
    Set(ByVal value As Boolean)
      _oLock.EnterWriteLock()
      Try
        _online = value
      Finally
        _oLock.ExitWriteLock()
      End Try

      If _simulator IsNot Nothing Then
        _simulator.OnLine = _online
      End If

      NodeOnline(_online)
    End Set
    Get
      Return _online
    End Get
  End Property
#End Region

#Region "Properties"
  Friend ReadOnly Property MonitorDevicesChanged As d_MonitorDevicesChanged
    Get
      Return _d_MonitorDevicesChanged
    End Get
  End Property
  Public Property Delay As Integer = 0
  ''' <summary>
  ''' Needs the thread created by InitBaseWork; before InitBase, or after TerminateWork, the field
  ''' is Nothing and setting this throws.
  ''' </summary>
  Public WriteOnly Property Priority As ThreadPriority
    Set(ByVal value As ThreadPriority)
      _mainContinuusThread.Priority = value
    End Set
  End Property
  Public Property ResolveDeadlockOnDisposingAfterMsecs As Integer
    Get
      Return _resolveDeadlockOnDisposingAfterMsecs
    End Get
    Set(ByVal value As Integer)
      _resolveDeadlockOnDisposingAfterMsecs = value
    End Set
  End Property
  Public ReadOnly Property Status As CNN_STAT
    Get
      Return _CnnStatus
    End Get
  End Property
  Public ReadOnly Property DriverConnected As Boolean
    Get
      Return _driverConnected
    End Get
  End Property
  ''' <summary>
  ''' Returns False as soon as any connected device has a change-monitored var without an exception.
  ''' Otherwise it returns True, including when there are no devices or none is connected. For
  ''' example, one disconnected device plus one connected device whose only VM_CHANGED var holds an
  ''' exception gives True.
  ''' </summary>
  Public ReadOnly Property AllPolledDevicesInError As Boolean
    Get
      _oLock.EnterReadLock()
      Try
        For Each dev As Device In Me.Devices
          If dev.Connected Then
            For Each v As Var In dev.Vars
              If v.VarMon = VAR_MON.VM_CHANGED AndAlso v.Exception Is Nothing Then
                Return False
              End If
            Next
          End If
        Next
        Return True
      Finally
        _oLock.ExitReadLock()
      End Try
    End Get
  End Property
  Public Property Log As Boolean = False
#End Region

#Region "Log"
  Private Function GetFileName() As String
    Return GlobalFunctions.GetAssemblyDirectory() & "\" & Address.Replace("à", "_").Replace(":", "-").Replace("/", "$") & ".txt"
  End Function
  ''' <summary>
  ''' Writes only while a parent exists and has Log enabled; Dispose clears _parent.
  ''' </summary>
  Public Sub LogWithSizeControl(ByVal text As String)
    If _parent IsNot Nothing AndAlso _parent.Log Then
      GlobalFunctions.LogWithSizeControl(GetFileName(), text)
    End If
  End Sub
  Public Sub LogWithSizeControlTimeCR(ByVal text As String)
    If _parent IsNot Nothing AndAlso _parent.Log Then
      GlobalFunctions.LogWithSizeControlTimeCR(GetFileName(), "CALRAVEL Node " & text)
    End If
  End Sub
#End Region

#Region "Working Thread"
  ''' <summary>
  ''' Each pass first checks for cancellation. While online, and not waiting after a socket error,
  ''' it restarts expired poll timers, polls devices and requests a comm step if tasks are queued.
  ''' MainWork runs only when _tmrComm times out; otherwise the idle check runs. While offline it
  ''' disconnects, or, once already disconnected, aborts every queued task. Any exception silently
  ''' ends the loop and the thread.
  ''' </summary>
  Private Sub _mainContinuusThread_DoWork(ByVal CancelThread As System.Threading.ManualResetEvent) Handles _mainContinuusThread.DoWork
    Dim oldOnline As Boolean = False

    Try
      SetPollingTimers()
      Do While True
        If CancelThread.WaitOne(0, False) Then
          Exit Do
        End If
        ' oldOnline starts False, so the timers are re-armed again on the first pass after going
        ' online.
        If oldOnline <> _online Then
          SetPollingTimers()
          oldOnline = _online
        End If

        If _online Then
          If _CnnStatus <> CNN_STAT.CNN_STAT_WAIT_AFTER_SOCKET_ERROR Then
            If _tmrPollingNet.Timeout Then
              _tmrPollingNet.Start()
              _netPolled = False
            End If
            If _tmrPollingDevices.Timeout Then
              _tmrPollingDevices.Start()
              _devicesPolled = False
              MainWork_CheckPolling(CancelThread)
              If CancelThread.WaitOne(0, False) Then
                Exit Do
              End If
              If _taskQueue.Count > 0 Then
                RequestComm(True)
              End If
            End If
          End If
          If CancelThread.WaitOne(0, False) Then
            Exit Do
          End If
          If _tmrComm.Timeout Then
            ' Consumes one pending request before the step; most MainWork paths add one back,
            ' which keeps _tmrComm enabled while work remains.
            RequestComm(False)
            MainWork()
          Else
            MainWork_CheckConnectionIdle()
          End If
        Else
          If _CnnStatus <> CNN_STAT.CNN_STAT_NONE Then
            Disconnect()
          ElseIf _taskQueue.Count > 0 Then
            TasksAbort(New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED), String.Empty)
          End If
        End If
        System.Threading.Thread.Sleep(10)
      Loop
    Catch cex As CALRAVELException
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Does one step per call. It first makes sure the connection state is CONNECTED, then starts the
  ''' task at index 0 if none is running, then finishes it once Executed. If the driver has dropped,
  ''' the status is reset to NONE so the next step reconnects. Any exception flags a socket error
  ''' and aborts the tasks; the next MainWork_CheckConnection then moves to WAIT_AFTER_SOCKET_ERROR.
  ''' </summary>
  Private Sub MainWork()
    Dim ex As CALRAVELException = Nothing
    Try
      If Not MainWork_CheckConnection() Then
        Exit Sub
      End If

      If _currentTastExecution Is Nothing Then
        If _taskQueue.Count > 0 Then
          If Not _driverConnected Then
            _CnnStatus = CNN_STAT.CNN_STAT_NONE
            Exit Sub
          End If
          _currentTastExecution = _taskQueue.Item(0)
          _driverBusy = True
          _currentTastExecution.Task.RunSync()
          RequestComm(True)
        Else
          Exit Sub
        End If
      End If

      ' A task whose RunSync returned without completing stays current, and later steps check it
      ' again.
      If _currentTastExecution.Task.Executed Then
        Dim t As Tasks.Task = _currentTastExecution.Task
        TaskExecuted(_currentTastExecution)
        PullLinkedTasks(t)
        _taskQueue.Remove(_currentTastExecution)
        _currentTastExecution = Nothing
        _driverBusy = False
      End If
      RequestComm(True)
    Catch cex As CALRAVELException
      _socketError = True
      ex = cex
    Catch ex1 As Exception
      ex = New CALRAVELException(ex1)
      _socketError = True
    Finally
      If _socketError AndAlso ex IsNot Nothing Then
        TasksAbort(ex)
        RequestComm(True)
      End If
    End Try
  End Sub
  ''' <summary>
  ''' Net polling only flips its flag. A positive Delay is waited out once in 1 ms sleeps and then
  ''' cleared; for example, Delay 500 holds the first device poll for about 500 ms, and later polls
  ''' do not wait. If cancellation arrives during the wait, it returns without polling and
  ''' _devicesPolled stays False. The result is True on every path.
  ''' </summary>
  Private Function MainWork_CheckPolling(ByVal CancelThread As System.Threading.ManualResetEvent) As Boolean
    If _netConfig.Monitor.MonitorNet Then
      If Not _netPolled Then
        _netPolled = True
      End If
    End If

    If Not _devicesPolled Then
      If _Delay > 0 Then
        Dim inicio As Date = Date.Now
        Dim lapsed As TimeSpan = Date.Now - inicio
        While lapsed.TotalMilliseconds < _Delay
          System.Threading.Thread.Sleep(1)
          If CancelThread.WaitOne(0, False) Then
            Return True
          End If
          lapsed = Date.Now - inicio
        End While
        _Delay = 0
      End If
      _devicesPolled = True
      PollDevices()
    End If
    Return True
  End Function
  Private Sub MountDevices(ByVal DevsOnNet As ArrayList)
  End Sub
#End Region

#Region "Tasks"
  Protected Function TaskExecution(ByVal index As Integer) As Tasks.TaskExecution
    SyncLock _taskQueue
      Return _taskQueue.Item(index)
    End SyncLock
  End Function
  ''' <summary>
  ''' Called from any thread; the queue lock serialises it with the other SyncLock users. The
  ''' returned AsyncResult belongs to the new execution and is completed as the worker runs or
  ''' aborts it.
  ''' </summary>
  Protected Friend Function TaskAdd(ByVal task As Tasks.Task, ByVal priority As TASK_PRIORITY) As TaskAsyncResult
    SyncLock _taskQueue
      Dim te As New Tasks.TaskExecution(task, priority, 0, True)
      _taskQueue.Enqueue(te)
      Return te.AsyncResult
    End SyncLock
  End Function
  Protected Sub TaskRemoveAndDispose(ByVal te As Tasks.TaskExecution)
    _taskQueue.Remove(te)
  End Sub
  ''' <summary>
  ''' Aborts the current and queued tasks of the failing command's device, using that command's
  ''' exception.
  ''' </summary>
  Protected Sub ProcessTaskError(ByVal te As Tasks.TaskExecution)
    TasksAbort(te.Task.Command.Exception, te.Task.Command.Device.Address)
  End Sub
  Private Sub TasksAbort(ByVal cex As CALRAVELException)
    TasksAbort(cex, String.Empty)
  End Sub
  ''' <summary>
  ''' An empty DeviceAddress means every task. Otherwise the current execution is cancelled only if
  ''' its var is on that device; for example, with address 3 and the current task on device 5, the
  ''' current task keeps running. The rest of the queue goes to AbortTasks. Errors are swallowed.
  ''' </summary>
  Private Sub TasksAbort(ByVal cex As CALRAVELException, ByVal DeviceAddress As String)
    Try
      Dim abort As Boolean = _currentTastExecution IsNot Nothing
      If abort And DeviceAddress.Length > 0 Then
        abort = _currentTastExecution.Task.Command.Var.Address.DeviceAddress = DeviceAddress
      End If
      If abort Then
        _currentTastExecution.Task.Cancel(cex)
        _currentTastExecution.Dispose()
        _currentTastExecution = Nothing
      End If
      _taskQueue.AbortTasks(cex, DeviceAddress)
    Catch ex As Exception
    End Try
  End Sub
  ''' <summary>
  ''' Walks the queue backwards so that Remove cannot shift entries not yet visited. For each
  ''' unexecuted task on the same device object with a different command ID that the device reports
  ''' as linked, it copies the finished task's result, runs the task and drops it. The ID comparison
  ''' skips the finished task itself.
  ''' </summary>
  Private Sub PullLinkedTasks(ByVal task As Tasks.Task)
    Try
      SyncLock _taskQueue
        For i As Integer = _taskQueue.Count - 1 To 0 Step -1
          Dim t As Tasks.Task = _taskQueue.Item(i).Task
          If Not t.Executed Then
            If t.Command.ID.ToString() <> task.Command.ID.ToString() AndAlso t.Command.Device Is task.Command.Device Then
              Console.WriteLine(task.ToString())
              Console.WriteLine(t.ToString())
              If t.Command.Device.ReadTasksAreLinked(task, t) Then
                t.ReadLinkedResult(task)
                ' Run with the copied result, so it completes without a request of its own.
                t.RunSync()

                _taskQueue.Remove(t)
              End If
            End If
          End If
        Next
      End SyncLock
    Catch ex As Exception
    End Try
  End Sub
#End Region

#Region "Polling"
  ''' <summary>
  ''' On Error Resume Next lets this pass silently when timers or config are missing. The net timer
  ''' runs only when MonitorNet is set and the node is online; seconds become milliseconds, so
  ''' PollingNetSecs 5 gives 5000.
  ''' </summary>
  Private Sub SetPollingTimers()
    On Error Resume Next
    _netPolled = False
    _devicesPolled = False
    _tmrPollingNet.SetEx(_netConfig.Monitor.PollingNetSecs * 1000, _netConfig.Monitor.MonitorNet And _online)
    _tmrPollingDevices.SetEx(_pollingDevicesSecs * 1000, _online)
    RequestComm(True)
  End Sub
  ''' <summary>
  ''' Reached through the MonitorDevicesChanged delegate on the caller's thread; it switches device
  ''' polling to every second and re-arms the timers.
  ''' </summary>
  Private Sub MonitorDevicesChanged_proc()
    _oLock.EnterWriteLock()
    Try
      _pollingDevicesSecs = 1
      SetPollingTimers()
      _devicesPolled = False
    Finally
      _oLock.ExitWriteLock()
    End Try
  End Sub
#End Region

#Region "Connection Status"
  ''' <summary>
  ''' Returns True only when a task may run. The transitions are: NONE to CONNECTING; CONNECTING to
  ''' CONNECTED once the driver is up, or after 3 s to WAIT_AFTER_CONNECTION_FAIL; each wait state
  ''' back to NONE when its IdleAfterErrorSecs timer expires; CONNECTED_IDLE to NONE to reconnect;
  ''' WAIT_FOR_IDLE back to CONNECTED.
  ''' </summary>
  Private Function MainWork_CheckConnection() As Boolean
    If _socketError Then
      ProcessSocketError()
      Return False
    End If

    Select Case _CnnStatus
      Case CNN_STAT.CNN_STAT_CONNECTED
        Return True
      Case CNN_STAT.CNN_STAT_CONNECTED_WAIT_FOR_IDLE
        _tmrWaitIdle.Enabled = False
        _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED
        Return True
      Case CNN_STAT.CNN_STAT_CONNECTED_IDLE
        _CnnStatus = CNN_STAT.CNN_STAT_NONE
        _netWorking = True
        RequestComm(True)
        Return False
      Case CNN_STAT.CNN_STAT_NONE
        _CnnStatus = CNN_STAT.CNN_STAT_CONNECTING_TO_DEVICE
        ' When Connect throws, the timer line is skipped and MainWork's handler flags a socket
        ' error, so the next step goes to WAIT_AFTER_SOCKET_ERROR instead of waiting the 3 s.
        Connect()
        _tmrWaitConnection.SetEx(CNN_TIMEOUT_INTERVAL * 1000, True)
        RequestComm(True)
        Return False
      Case CNN_STAT.CNN_STAT_CONNECTING_TO_DEVICE
        If _driverConnected Then
          _tmrWaitConnection.Enabled = False
          RequestComm(True)
          _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED
          _netWorking = True
          Return True
        End If
        If _tmrWaitConnection.Timeout Then
          ' Disconnect sets NONE and aborts tasks; the status is then overwritten so the retry
          ' waits IdleAfterErrorSecs.
          Disconnect()
          _tmrWaitConnection.SetEx(_netConfig.Idle.IdleAfterErrorSecs * 1000, True)
          _tmrComm.SetEx(_netConfig.Idle.IdleAfterErrorSecs * 1000, True)
          _CnnStatus = CNN_STAT.CNN_STAT_WAIT_AFTER_CONNECTION_FAIL
          _netWorking = True
          Return False
        End If
        RequestComm(True)
        Return False
      Case CNN_STAT.CNN_STAT_WAIT_AFTER_SOCKET_ERROR
        If _tmrWaitConnection.Timeout Then
          DisconnectDriverIfNecessary()
          _CnnStatus = CNN_STAT.CNN_STAT_NONE
          _netWorking = True
          RequestComm(True)
          Return False
        End If
        RequestComm(True)
        Return False
      Case CNN_STAT.CNN_STAT_WAIT_AFTER_CONNECTION_FAIL
        ' Runs on every step while waiting, so tasks added during the wait fail at once with
        ' ERR_DEVICE_DISCONNECTED.
        TasksAbort(New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED), String.Empty)
        If _tmrWaitConnection.Timeout Then
          RequestComm(True)
          _CnnStatus = CNN_STAT.CNN_STAT_NONE
          _netWorking = True
          Return False
        End If
        RequestComm(True)
        Return False
      Case CNN_STAT.CNN_STAT_RECOVERING
        TasksAbort(New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED), String.Empty)
      Case CNN_STAT.CNN_STAT_WAIT_AFTER_RECOVER
        TasksAbort(New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED), String.Empty)
    End Select
    Return True
  End Function
  ''' <summary>
  ''' Active only when idle is allowed, the queue is empty and the node is online. From CONNECTED it
  ''' starts an IdleSecs timer; for example, with 30 the driver is released after 30 s with no
  ''' tasks, and the next MainWork reconnects from CONNECTED_IDLE. Its result is ignored by the
  ''' caller.
  ''' </summary>
  Private Function MainWork_CheckConnectionIdle() As Boolean
    If Not _netConfig.Idle.Allowed Or _taskQueue.Count > 0 Or Not _online Then
      _tmrWaitIdle.Enabled = False
      Return False
    End If

    If _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED_IDLE Then
      Return True
    End If

    Dim startWait As Boolean = True
    If _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED_WAIT_FOR_IDLE Then
      If _tmrWaitIdle.Timeout Then
        DisconnectDriverIfNecessary()
        _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED_IDLE
        _netWorking = True
        Return False
      End If
      startWait = Not _tmrWaitIdle.Enabled
    End If
    If startWait And _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED Then
      _tmrWaitIdle.SetEx(_netConfig.Idle.IdleSecs * 1000, True)
      _CnnStatus = CNN_STAT.CNN_STAT_CONNECTED_WAIT_FOR_IDLE
      _netWorking = True
      Return False
    End If
    Return False
  End Function
#End Region

#Region "Connection"
  Private Sub Connect()
    ' The result is stored before the throw, so _driverConnected stays False after a failure.
    _driverConnected = Driver.Connect()
    If Not _driverConnected Then
      Throw New CALRAVELException(Driver.ErrorNumber, New String() {Driver.ErrorDescr})
    End If
  End Sub
  ''' <summary>
  ''' On Error Resume Next lets every reset step run even if one fails, such as the abort or the
  ''' driver disconnect.
  ''' </summary>
  Private Sub Disconnect()
    On Error Resume Next
    _socketError = False
    _CnnStatus = CNN_STAT.CNN_STAT_NONE
    _netWorking = False
    TasksAbort(New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED))
    DisconnectDriverIfNecessary()
    _netPolled = False
    _devicesPolled = False
  End Sub
  ''' <summary>
  ''' Used for MainWork exceptions; it delays reconnection by IdleAfterErrorSecs, and the worker
  ''' loop skips polling while in this state.
  ''' </summary>
  Protected Sub ProcessSocketError()
    DisconnectDriverIfNecessary()

    _socketError = False

    _tmrWaitConnection.SetEx(_netConfig.Idle.IdleAfterErrorSecs * 1000, True)
    _CnnStatus = CNN_STAT.CNN_STAT_WAIT_AFTER_SOCKET_ERROR
    _netWorking = True

    RequestComm(True)
  End Sub
  Private Sub DisconnectDriverIfNecessary()
    ' With KeepPortOpenedWhenSocketError set, the port stays open and _driverConnected keeps its
    ' value.
    If Not Driver.Config.Port.KeepPortOpenedWhenSocketError Then
      Driver.Disconnect()
      _driverConnected = False
    End If
  End Sub
  ''' <summary>
  ''' The Static counter is per Node instance and counts outstanding step requests; _tmrComm stays
  ''' enabled while it is positive. It wraps to 1 at Long.MaxValue and never goes below 0. For
  ''' example, three requests then one consume leave 2, so the timer stays enabled.
  ''' </summary>
  Private Sub RequestComm(ByVal enqueue As Boolean)
    Static requests As Long = 0
    If enqueue Then
      requests += 1
      If requests = Long.MaxValue Then
        requests = 1
      End If
    Else
      requests -= 1
      If requests < 0 Then
        requests = 0
      End If
    End If
    _tmrComm.Enabled = requests > 0
  End Sub
#End Region

#Region "Work"
  ''' <summary>
  ''' Arms _tmrComm at 10 ms so the worker's first pass can run MainWork soon. The thread is started
  ''' last, after every field it uses exists.
  ''' </summary>
  Private Sub InitBaseWork()
    _tmrComm = New TimerTimeout
    _tmrComm.SetEx(10, True)
    _tmrPollingNet = New TimerTimeout
    _tmrPollingDevices = New TimerTimeout
    _tmrWaitConnection = New TimerTimeout
    _tmrWaitIdle = New TimerTimeout
    _d_MonitorDevicesChanged = New d_MonitorDevicesChanged(AddressOf MonitorDevicesChanged_proc)
    _taskQueue = New Tasks.TaskQueue
    _mainContinuusThread = New ContinuusThread(_address)
    _mainContinuusThread.Start()
  End Sub
  ''' <summary>
  ''' Tries a 1 ms cancel, then the longer configured wait, and aborts the thread only if both fail.
  ''' The queue is cleared after Disconnect so that Disconnect can still abort the queued tasks.
  ''' </summary>
  Private Sub TerminateWork()
    On Error Resume Next
    _online = False
    If _mainContinuusThread IsNot Nothing Then
      If Not _mainContinuusThread.Cancel(1) Then
        If Not _mainContinuusThread.Cancel(_resolveDeadlockOnDisposingAfterMsecs) Then
          _mainContinuusThread.Abort()
        End If
      End If
      _mainContinuusThread = Nothing
    End If
    _tmrWaitConnection = Nothing
    _tmrWaitIdle = Nothing
    _tmrComm = Nothing
    _tmrPollingNet = Nothing
    Disconnect()
    _taskQueue = Nothing
  End Sub
#End Region

End Class
End Namespace
