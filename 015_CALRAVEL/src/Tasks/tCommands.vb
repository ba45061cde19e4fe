' Wraps the Calcara task classes so that each queued task also carries the driver, device and
' variable it works on. A TaskExecution created for a poll request sets the variable's
' ReadRequested flag, and disposing the execution or its command clears it again. When a command
' is executed it calls the device's network delegate synchronously, and any error is mirrored into
' the base class and pushed to the variable. A command can instead take over the result of a
' linked command, after which its own Execute does nothing. TaskQueue adds removal and abort
' operations that cancel and dispose the executions they take out.
Imports ZabutLegacy

Namespace Tasks
    ''' <summary>
    ''' Estende TaskCommand della libreria Calcara
    ''' Aggiunge alla definizione base riferimenti all'entity
    ''' </summary>
    Public MustInherit Class TaskCommand
        Inherits Calcara.TaskCommand

        Protected _driver As CALRAVEL.Nodes.Drivers.Driver
        Protected _device As CALRAVEL.Nodes.Devices.Device
        Protected _var As CALRAVEL.Vars.Var
        Protected _pollRequest As Boolean
        ''' <summary>
        ''' Holds the value returned by Clone on the variable's protocol configuration. It is
        ''' replaced only through the ProtocolConfig setter.
        ''' </summary>
        Protected _pc As CALRAVEL.Nodes.Drivers.ProtocolConfig
        ''' <summary>
        ''' Has no value of its own until the Action property is set, and ToString prints it as the
        ''' first part of the description.
        ''' </summary>
        Protected _action As TASK_ACTION

        ''' <summary>
        ''' The constructor reads _var.ProtocolConfig, so var must not be Nothing here or a
        ''' NullReferenceException is raised.
        ''' </summary>
        Protected Friend Sub New(ByVal driver As CALRAVEL.Nodes.Drivers.Driver,
                          ByVal device As CALRAVEL.Nodes.Devices.Device,
                          ByVal var As CALRAVEL.Vars.Var,
                          ByVal PollRequest As Boolean)
            MyBase.New()
            Me._driver = driver
            Me._device = device
            Me._var = var
            Me._pc = _var.ProtocolConfig.Clone() 'Lettura toplogia del protocollo
            Me._pollRequest = PollRequest
        End Sub
#Region " IDisposable Support "
        Private _disposed As Boolean = False
        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Runs only once per instance. The flag is set inside the Try and the base Dispose
            ' runs in the Finally, so the base class is disposed even if clearing the variable
            ' flag throws.
            If Not Me._disposed Then
                Try
                    If disposing Then
                        ' Undoes the ReadRequested = True that the TaskExecution constructor sets
                        ' for poll requests. It is skipped when the call comes from a finalizer.
                        If _pollRequest Then
                            If _var IsNot Nothing Then
                                _var.ReadRequested = False
                            End If
                        End If
                    End If
                    Me._disposed = True
                Finally
                    ' Chiamo la Dispose ereditata della classe padre
                    MyBase.Dispose(disposing)
                End Try
            End If
        End Sub
#End Region
        ''' <summary>
        ''' Restituisce una descrizione testuale del comando task
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            ' Builds the action name, then " Var: ", then either the variable's full friendly
            ' address or the literal "null" when no variable is attached.
            Dim b As New Text.StringBuilder
            b.Append(_action.ToString)          'Azione richiesta
            b.Append(" Var: ")
            If _var IsNot Nothing Then          'Variabile associata
                b.Append(_var.Address.FullFriendlyAddress)
            Else
                b.Append("null")
            End If

            Return b.ToString
        End Function

        ''' <summary>
        ''' Stabilisce se il comando è stato generato da una richiesta di polling
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property PollRequest As Boolean
            Get
                Return Me._pollRequest
            End Get
        End Property

        ''' <summary>
        ''' Inoltra la richiesta al driver
        ''' </summary>
        ''' <param name="args"></param>
        Public Sub DriverRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
            ' Goes to the driver's d_NetRequest delegate, whereas Execute goes to the device's
            ' d_NetRequest.
            _driver.d_NetRequest.Invoke(args)
        End Sub

#Region " Esecuzione Task "
        Private _started As Boolean
        ''' <summary>
        ''' Inside this class it is only stored and exposed through StepCmd.
        ''' </summary>
        Protected _stepCmd As Integer = 0
        Protected _success As Boolean = False
        ''' <summary>
        ''' Set by ReadLinkedResult. Once it is True, both Execute and any later ReadLinkedResult do
        ''' nothing, so the copied result stays in place.
        ''' </summary>
        Private _linkExecuted As Boolean
        Protected _ex As Exceptions.CALRAVELException = Nothing       'Eventuale eccezione sollevata 


        ''' <summary>
        ''' Chiamata sincrona dell'indirizzo di rete del dispositivo
        ''' </summary>
        Public Overrides Sub Execute()
            ' A command that already took a linked result does not send its own request.
            If Not _linkExecuted Then
                _started = True

                Dim args As Calcara.TaskCommandEventArgs
                Dim cex As Exceptions.CALRAVELException
                Dim ex As Exception
                args = New Calcara.TaskCommandEventArgs(Me)

                ' Clears any previous error in the base class and in _ex, so that the success test
                ' below only reflects this run.
                SetExceptionEx2(Nothing)
                Try
                    ' Synchronous call. A handler can also report a failure without throwing by
                    ' setting Exception during the call; _ex is then non-null and the command is
                    ' marked unsuccessful.
                    _device.d_NetRequest.Invoke(args)
                Catch cex
                    ' Errors that are already CALRAVELException are kept as they are. Any other
                    ' exception becomes ERR_NETWORK and carries only its message.
                    _ex = cex
                Catch ex
                    _ex = New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.ERR_NETWORK, ex.Message)
                Finally
                    ' Success is derived only from whether an error is recorded. On failure the
                    ' error is passed on again through SetExceptionEx2, so the base class and the
                    ' variable receive it.
                    _success = (_ex Is Nothing)
                    If Not _success Then SetExceptionEx2(_ex)
                End Try
            End If

        End Sub

        ''' <summary>
        ''' The setter lets callers overwrite the outcome directly without touching the recorded
        ''' exception.
        ''' </summary>
        Public Overrides Property Success As Boolean
            Get
                Return _success
            End Get
            Set(value As Boolean)
                _success = value
            End Set
        End Property

        ''' <summary>
        ''' Guards the copying in ReadLinkedResult. It is separate from the lock of the same name in
        ''' Task.
        ''' </summary>
        Private _oLock As New Threading.ReaderWriterLockSlim

        ''' <summary>
        ''' Legge il risultato di un comando linkato
        ''' </summary>
        ''' <param name="cmd"></param>
        Friend Sub ReadLinkedResult(ByVal cmd As TaskCommand)
            ' Makes this command a mirror of another one: its Args and RtnArgs are replaced with
            ' the other command's items, and its success flag and exception are copied.
            If Not _linkExecuted Then
                _oLock.EnterWriteLock()
                Try
                    ' Clearing first makes the copy replace the current contents instead of
                    ' appending to them.
                    MyBase.Args.Clear()
                    For Each arg As Object In cmd.Args
                        MyBase.Args.Add(arg)
                    Next
                    MyBase.RtnArgs.Clear()
                    For Each rtnArg As Object In cmd.RtnArgs
                        MyBase.RtnArgs.Add(rtnArg)
                    Next
                    ' Copying the exception through SetExceptionEx2 also forwards a non-null error
                    ' to this command's variable.
                    _success = cmd.Success
                    SetExceptionEx2(cmd.Exception)
                Catch ex As Exception
                    _success = False
                    _ex = New Exceptions.CALRAVELException(ex)
                Finally
                    ' The command counts as linked even when the copy failed, so a later Execute
                    ' will not retry it.
                    _linkExecuted = True
                    _oLock.ExitWriteLock()
                End Try
            End If
        End Sub


        ''' <summary>
        ''' Tipo azione associata al comando
        ''' </summary>
        ''' <returns></returns>
        Public Property Action As TASK_ACTION
            Get
                Return Me._action
            End Get
            Set(value As TASK_ACTION)
                Me._action = value
            End Set
        End Property

        ''' <summary>
        ''' Riferimento al driver che ha generato il task
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Driver As CALRAVEL.Nodes.Drivers.Driver
            Get
                Return Me._driver
            End Get
        End Property


        ''' <summary>
        ''' Riferimento al device cui è associato il task
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Device As Nodes.Devices.Device
            Get
                Return Me._device
            End Get
        End Property


        ''' <summary>
        ''' Riferimento alla variabile
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property Var As CALRAVEL.Vars.Var
            Get
                Return Me._var
            End Get
        End Property

        ''' <summary>
        ''' Definisce la topologia del protocollo utilizzato per colloquiare con il device
        ''' </summary>
        ''' <returns></returns>
        Public Property ProtocolConfig As CALRAVEL.Nodes.Drivers.ProtocolConfig
            Set(ByVal value As CALRAVEL.Nodes.Drivers.ProtocolConfig)
                ' Stores the value returned by Clone. Passing Nothing raises a
                ' NullReferenceException.
                Me._pc = value.Clone()
            End Set
            Get
                Return _pc
            End Get
        End Property
        Public Property StepCmd As Integer
            Set(value As Integer)
                Me._stepCmd = value
            End Set
            Get
                Return Me._stepCmd
            End Get
        End Property

        ''' <summary>
        ''' Ritorna l'eventuale errore generato dall'esecuzione 
        ''' </summary>
        ''' <returns></returns>
        Public Property Exception As Exceptions.CALRAVELException
            Get
                Return _ex
            End Get
            Set(ByVal value As Exceptions.CALRAVELException)
                SetExceptionEx2(value)
            End Set
        End Property
        ''' <summary>
        ''' The single path that keeps the base Exception and _ex equal. Only a non-null error is
        ''' sent to the variable, so clearing the error never changes the variable's value. The cast
        ''' requires the variable to implement iVarToDriver.
        ''' </summary>
        Friend Sub SetExceptionEx2(ByVal ex As Exceptions.CALRAVELException)

            MyBase.Exception = ex
            _ex = ex
            If (_ex IsNot Nothing) AndAlso (_var IsNot Nothing) Then
                CType(_var, Vars.Internal.iVarToDriver).SetVarValueEx(_ex)
            End If
        End Sub

#End Region



    End Class

    ''' <summary>
    ''' Ties a typed TaskCommand to a Calcara.Task. Subclasses supply Name.
    ''' </summary>
    Public MustInherit Class Task
        Inherits Calcara.Task

        Protected _cmd As TaskCommand

        Public MustOverride ReadOnly Property Name As String

        ''' <summary>
        ''' The command is stored both here and in the base Command, so the typed Command property
        ''' and the base class refer to the same object.
        ''' </summary>
        Public Sub New(ByVal cmd As TaskCommand)
            MyBase.New()
            Me._cmd = cmd
            MyBase.Command = _cmd
        End Sub

#Region " IDisposable Support "
        Private _disposed As Boolean = False
        ' IDisposable
        Protected Overrides Sub Dispose(disposing As Boolean)
            If Not Me._disposed Then
                Try
                    _disposed = True
                Finally
                    ' Chiamo la Dispose ereditata della classe padre
                    MyBase.Dispose(disposing)
                End Try
            End If
        End Sub
#End Region

        Public ReadOnly Property Command As TaskCommand
            Get
                Return Me._cmd
            End Get
        End Property
        ''' <summary>
        ''' Always False.
        ''' </summary>
        Public ReadOnly Property Timeout As Boolean
            Get
                Return False
            End Get
        End Property
        ''' <summary>
        ''' The error is recorded on the command, and through it on the variable, before the base
        ''' Cancel runs. The base result is returned unchanged.
        ''' </summary>
        Public Function Cancel(ByVal ex As Exceptions.CALRAVELException) As Boolean
            _oLock.EnterWriteLock()
            Try
                _cmd.SetExceptionEx2(ex)
            Finally
                _oLock.ExitWriteLock()
            End Try

            Return MyBase.Cancel()

        End Function

        Private _oLock As New Threading.ReaderWriterLockSlim

        ''' <summary>
        ''' Passes the linked task's command to this task's command, which then copies its
        ''' arguments, results and outcome.
        ''' </summary>
        Public Sub ReadLinkedResult(ByVal task As Task)
            _oLock.EnterWriteLock()
            Try

                _cmd.ReadLinkedResult(task.Command)

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub
        ''' <summary>
        ''' Ritorna una descrizione testuale del contenuto del comando associato al task
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function ToString() As String
            ' Falls back to the base description only when no command is attached.
            If _cmd Is Nothing Then
                Return MyBase.ToString()
            Else
                Return _cmd.ToString
            End If
        End Function


    End Class

    ''' <summary>
    ''' Stores the typed task and marks the command's variable as having a read pending for the
    ''' lifetime of a poll execution.
    ''' </summary>
    Public Class TaskExecution
        Inherits Calcara.TaskExecution

        Private _task As Tasks.Task

        Public Sub New(ByVal task As Tasks.Task,
                       ByVal priority As Calcara.TASK_PRIORITY,
                       ByVal msecsTimeout As Double,
                       ByVal asyncResultByTask As Boolean)
            MyBase.New(task, priority, msecsTimeout, asyncResultByTask)
            _task = task
            Dim tc As Tasks.TaskCommand = _task.Command
            ' Requires the task's command and, for poll requests, its variable to be non-null.
            ' ReadRequested is set as soon as the execution is created, before it is queued.
            If tc.PollRequest Then
                tc.Var.ReadRequested = True
            End If
            tc = Nothing
        End Sub

        Public ReadOnly Property Task As Tasks.Task
            Get
                Return _task
            End Get
        End Property

        ''' <summary>
        ''' Hides the base Dispose by signature. A call through Calcara.TaskExecution disposes the
        ''' task and its command, whose Dispose clears ReadRequested for poll requests too.

        ''' </summary>
        Public Overloads Sub Dispose()
            ' Clears the flag set in the constructor before the base disposal runs.
            Dim tc As Tasks.TaskCommand = _task.Command
            If tc.PollRequest Then
                tc.Var.ReadRequested = False
            End If
            tc = Nothing
            MyBase.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Adds typed accessors and disposing removal on top of Calcara.TaskQueue. Remove and
    ''' AbortTasks serialize on _lockObj.
    ''' </summary>
    Public Class TaskQueue
        Inherits Calcara.TaskQueue

        Private _lockObj As New Object

        Public Shadows Function Dequeue() As Tasks.TaskExecution
            ' The cast raises an InvalidCastException if the base queue returns an item that is
            ' not a Tasks.TaskExecution.
            Return CType(MyBase.Dequeue, TaskExecution)
        End Function

        Public Shadows Function Item(ByVal index As Integer) As Tasks.TaskExecution
            Return CType(MyBase.Item(index), TaskExecution)
        End Function

        ''' <summary>
        ''' The execution is disposed even when it was not in the queue. The variable's static type
        ''' is TaskExecution, so the Dispose defined here runs.
        ''' </summary>
        Public Shadows Sub Remove(ByVal te As TaskExecution)
            SyncLock _lockObj
                If te IsNot Nothing Then
                    If MyBase.Contains(te) Then
                        MyBase.Remove(te)
                    End If
                    te.Dispose()
                End If
            End SyncLock
        End Sub
        ''' <summary>
        ''' As above, the task is disposed whether or not it was found in the queue.
        ''' </summary>
        Public Shadows Sub Remove(ByVal task As Calcara.Task)
            SyncLock _lockObj
                If task IsNot Nothing Then
                    If MyBase.Contains(task) Then
                        MyBase.Remove(task)
                    End If
                    task.Dispose()
                End If
            End SyncLock
        End Sub

        Public Sub AbortTasks(ByVal cex As Exceptions.CALRAVELException)
            Me.AbortTasks(cex, String.Empty)
        End Sub

        Public Sub AbortTasks(ByVal cex As Exceptions.CALRAVELException, DeviceAddress As String)
            SyncLock _lockObj
                ' An exception inside either branch ends the abort and is not passed on. Items not
                ' reached yet stay in the queue.
                Try
                    ' An empty address, as passed by the one-argument overload, aborts everything.
                    ' Any other value selects items by exact match on the variable's device
                    ' address.
                    If DeviceAddress.Length > 0 Then
                        Dim i As Integer
                        ' Walks from the end so that removing an item does not shift the ones
                        ' still to visit. For example, with three items, removing index 2 leaves
                        ' indices 1 and 0 unchanged.
                        For i = MyBase.Count - 1 To 0 Step -1
                            Dim te As TaskExecution = Me.Item(i)
                            ' Each item needs a command with a variable and an address, otherwise
                            ' the exception ends the loop.
                            If te.Task.Command.Var.Address.DeviceAddress = DeviceAddress Then
                                MyBase.Remove(te)
                                te.Task.Cancel(cex)
                                te.Dispose()
                            End If
                        Next
                    Else

                        Dim te As TaskExecution
                        ' Drains the queue in dequeue order, cancelling each task with the same
                        ' error before disposing it.
                        While MyBase.Count > 0
                            te = Me.Dequeue
                            te.Task.Cancel(cex)
                            te.Dispose()
                        End While
                        te = Nothing
                    End If
                Catch ex As Exception

                End Try

            End SyncLock
        End Sub

    End Class


End Namespace
