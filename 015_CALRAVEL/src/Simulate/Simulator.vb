' Base for a node simulator that runs a background ContinuusThread while on line; its work handler
' calls Simulate, which regenerates the node's simulated variables. Setting OnLine starts or
' cancels that thread under a reader-writer lock. Derived classes must call InitBase from Init so
' that Parent, Vars and Simulate have a node. Data passed to the _d_DataReceived delegate is
' re-raised as DataReceived until Dispose begins. Dispose cancels the thread, lets the subclass
' clean up in Terminate, then releases the node.
Imports System.ComponentModel
Imports System.Threading
Imports ZabutLegacy.Dorsara

Namespace Simulate
    Public MustInherit Class Simulator
        Implements IDisposable

#Region "Declare"
        ''' <summary>
        ''' Set at the start of Dispose, so data arriving during teardown is dropped; _disposed is
        ''' set at the end, making repeated Dispose calls do nothing.
        ''' </summary>
        Private _disposed As Boolean = False
        Private _disposeRequested As Boolean = False

        Protected _parent As Nodes.Node
        Protected _onLine As Boolean
        Private WithEvents _mainContinuusThread As New ContinuusThread("Simulator")

        ''' <summary>
        ''' Guards _onLine and the start or cancel of the worker in the OnLine setter.
        ''' </summary>
        Private _oLock As New ReaderWriterLockSlim

        ''' <summary>
        ''' Holds the DataReceived handlers under _dataReceivedEventKey.
        ''' </summary>
        Private _events As New EventHandlerList
        Private Const _dataReceivedEventKey = "DataReceivedEvent"

        ''' <summary>
        ''' Routes incoming data to DataReceived_Proc; it is exposed to subclasses as a
        ''' d_NetDataReceived delegate.
        ''' </summary>
        Protected _d_DataReceived As New Nodes.Drivers.d_NetDataReceived(AddressOf DataReceived_Proc)
#End Region

#Region "Events"
#Region "DataReceived"
        Public Custom Event DataReceived As EventHandler(Of Nodes.Drivers.NetDataReceivedEventArgs)
            AddHandler(value As EventHandler(Of Nodes.Drivers.NetDataReceivedEventArgs))
                _events.AddHandler(_dataReceivedEventKey, value)
            End AddHandler

            RemoveHandler(value As EventHandler(Of Nodes.Drivers.NetDataReceivedEventArgs))
                _events.RemoveHandler(_dataReceivedEventKey, value)
            End RemoveHandler

            RaiseEvent(sender As Object, e As Nodes.Drivers.NetDataReceivedEventArgs)
                ' The list's indexer gives Nothing when no handler is registered. The combined
                ' delegate and the arguments are handed to InvocationHelper.Invoke.
                InvocationHelper(Of EventHandler(Of Nodes.Drivers.NetDataReceivedEventArgs)).Invoke(CType(_events(_dataReceivedEventKey), EventHandler(Of Nodes.Drivers.NetDataReceivedEventArgs)), New Object() {sender, e})
            End RaiseEvent
        End Event

        Private Sub DataReceived_Proc(sender As Object, e As Nodes.Drivers.NetDataReceivedEventArgs)
            If _disposeRequested Then
                Exit Sub
            End If

            RaiseEvent DataReceived(sender, e)
        End Sub

#End Region
#End Region

#Region "Properties"
        Public ReadOnly Property Parent As Nodes.Node
            Get
                Parent = _parent
            End Get
        End Property

        ''' <summary>
        ''' Reads through _parent, so it is valid only after InitBase and before Dispose clears the
        ''' parent.
        ''' </summary>
        Public ReadOnly Property Vars As CALRAVEL.Vars.Vars
            Get
                Vars = _parent.Vars
            End Get
        End Property

        Public Property OnLine As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    OnLine = _onLine
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get

            Set(value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    ' Setting the current value again neither restarts nor cancels the worker.
                    If value = _onLine Then
                        Exit Property
                    End If

                    _onLine = value

                    ' The worker is started or cancelled while the write lock is held, so a reader
                    ' of OnLine waits until the transition has been requested.
                    If _onLine Then
                        _mainContinuusThread.Start()
                    ElseIf _mainContinuusThread IsNot Nothing Then
                        _mainContinuusThread.Cancel()
                    End If

                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property
#End Region

#Region "Functions"
#Region "ContinuusThread"
        ''' <summary>
        ''' Runs on the worker thread and passes the cancel event on, so Simulate can stop in the
        ''' middle of a pass.
        ''' </summary>
        Private Sub _MainContinuusThread_DoWork(CancelThread As Threading.ManualResetEvent) Handles _mainContinuusThread.DoWork
            Simulate(CancelThread)
        End Sub
#End Region

#Region "Synchronized"
        ''' <summary>
        ''' One pass per loop iteration, regenerating only simulated variables monitored as
        ''' VM_CHANGED; a plain Var of the node has no generator and is left to its device.
        ''' </summary>
        Protected Overridable Sub Simulate(CancelThread As Threading.ManualResetEvent)
            For Each v As CALRAVEL.Vars.Var In _parent.Vars
                If v.VarMon = CALRAVEL.Vars.VAR_MON.VM_CHANGED AndAlso TypeOf v Is CALRAVEL.Simulate.Vars.SimVar Then
                    CType(v, CALRAVEL.Simulate.Vars.SimVar).SimGenerate()
                End If

                ' Polled with zero timeout after each variable, so a cancel ends the pass without
                ' visiting the remaining vars.
                If CancelThread.WaitOne(0, False) Then
                    Exit For
                End If
            Next

            ' Pauses 100 ms after each pass; each SimVar also applies its own Interval throttle.
            Threading.Thread.Sleep(100)
        End Sub
#End Region

        ''' <summary>
        ''' Implementations must call InitBase so that _parent is set before the node goes on line.
        ''' </summary>
        Public MustOverride Sub Init(TheParent As Nodes.Node)

        Protected Sub InitBase(TheParent As Nodes.Node)
            _parent = TheParent
        End Sub

        ''' <summary>
        ''' Called from Dispose after the worker is cancelled and before _parent is cleared, so
        ''' Parent can still be reached here.
        ''' </summary>
        Protected MustOverride Sub Terminate()

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Order is: flag the request, cancel and drop the worker, call Terminate, then clear
        ''' _parent. _disposed is set even when disposing is False.
        ''' </summary>
        Private Sub Dispose(disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    _disposeRequested = True

                    If _mainContinuusThread IsNot Nothing Then
                        _mainContinuusThread.Cancel()
                        _mainContinuusThread = Nothing
                    End If

                    Terminate()

                    _parent = Nothing
                End If
            End If
            Me._disposed = True
        End Sub

        Public Sub New()
        End Sub
#End Region
    End Class
End Namespace
