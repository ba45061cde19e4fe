' Keeps a node's devices in a keyed collection guarded by a reader/writer lock, and defines the
' result of a job run. Subclasses implement Init and call InitBase to set the parent node and
' build the two change delegates; the monitor delegate forwards any device monitor change to the
' parent's MonitorDevicesChanged. Devices are added and looked up by address, and serial-line
' device addresses come from a counter. Dispose disposes every held device, then drops the
' collection and the parent and disposes the lock.
Imports CALRAVEL.Vars
Imports System.Threading

Namespace Nodes.Devices
    ''' <summary>
    ''' risultato dell'esecuzione di una commessa
    ''' </summary>
    <Serializable()> Public Class WebTaskResult
        ''' <summary>
        ''' The three fields are set only by the full constructor; the parameterless one leaves them
        ''' False, False and Nothing.
        ''' </summary>
        Private mIsCompleted As Boolean
        Private mSuccess As Boolean
        Private mErrorMsg As String

        Public ReadOnly Property IsCompleted As Boolean
            Get
                Return mIsCompleted
            End Get
        End Property

        Public ReadOnly Property Success As Boolean
            Get
                Return mSuccess
            End Get
        End Property

        Public ReadOnly Property ErrorMsg As String
            Get
                Return mErrorMsg
            End Get
        End Property

        Public Sub New()
        End Sub

        Public Sub New(ByVal iIsCompleted As Boolean, ByVal iSuccess As Boolean, ByVal iErrorMsg As String)
            mIsCompleted = iIsCompleted
            mSuccess = iSuccess
            mErrorMsg = iErrorMsg
        End Sub

    End Class

    Public MustInherit Class Devices
        Implements IEnumerable
        Implements IDisposable

        Private _disposed As Boolean = False
        Private _disposeRequested As Boolean = False

        Private _parent As Node
        ''' <summary>
        ''' Microsoft.VisualBasic.Collection keyed by device address; string keys match without
        ''' regard to case, and a repeated key is rejected.
        ''' </summary>
        Private _devices As New Collection
        Private _d_DeviceMonitorChanged As d_DeviceMonitorChanged
        Private _d_DeviceStatusChanged As d_DeviceStatusChanged

        ''' <summary>
        ''' Counter behind GetNewDevice232Address; it starts at zero, so the first address handed
        ''' out is "1".
        ''' </summary>
        Private _device232Address As Integer = 0

        ' interfaccia per gestione concorrenza
        Private _oLock As New ReaderWriterLockSlim


        Public MustOverride Overloads Function Add(ByRef TheVarAddress As VarAddress) As Device
        Public MustOverride Sub Init(ByVal TheParent As Node)

        Friend ReadOnly Property DeviceMonitorChanged() As d_DeviceMonitorChanged
            Get
                Return _d_DeviceMonitorChanged
            End Get
        End Property
        Friend ReadOnly Property DeviceStatusChanged() As d_DeviceStatusChanged
            Get
                Return _d_DeviceStatusChanged
            End Get
        End Property

        ''' <summary>
        ''' Runs through the delegate built in InitBase. The device argument is ignored and the
        ''' parent is only told that something changed, so _parent must be set before any device
        ''' raises it.
        ''' </summary>
        Private Sub DeviceMonitorChanged_proc(ByVal device As Device)
            Me._parent.MonitorDevicesChanged.Invoke()
        End Sub

        Private Sub DeviceStatusChanged_proc(ByVal device As Device)
        End Sub

        ''' <summary>
        ''' The extra parameters are ignored here; unless a subclass overrides this overload, it
        ''' falls through to the single-argument Add.
        ''' </summary>
        Public Overridable Overloads Function Add(ByRef TheVarAddress As VarAddress, ByVal TheVarGenericParameters As VarGenericParameters) As Device
            Return Me.Add(TheVarAddress)
        End Function

        Public ReadOnly Property Parent() As Node
            Get
                Return Me._parent
            End Get
        End Property

        Public Overloads Sub Add(ByVal TheDevice As Device)
            ' A write lock is used because the collection changes. Collection.Add throws if
            ' another device already has the same address, and Finally still releases the lock.
            _oLock.EnterWriteLock()
            Try

                Me._devices.Add(TheDevice, TheDevice.Address, Nothing, Nothing)

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="TheAddress">Address (case insensitive)</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function Contains(ByVal TheAddress As String) As Boolean
            _oLock.EnterReadLock()
            Try

                Return Me._devices.Contains(TheAddress)

            Finally
                _oLock.ExitReadLock()
            End Try
        End Function

        ''' <summary>
        ''' 
        ''' </summary>
        ''' <param name="TheAddress">Address (case insensitive)</param>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Item(ByVal TheAddress As String) As Device
            Get
                _oLock.EnterReadLock()
                Try
                    ' A missing address makes the collection throw rather than return Nothing, so
                    ' call Contains first when the device may be absent.
                    Return CType(Me._devices(TheAddress), Device)


                Finally
                    _oLock.ExitReadLock()
                End Try

            End Get
        End Property

        Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            _oLock.EnterReadLock()
            Try
                Return Me._devices.GetEnumerator

            Finally
                _oLock.ExitReadLock()
            End Try
        End Function


        ''' <summary>
        ''' Takes the write lock, not the read lock, because the counter is incremented. Each call
        ''' returns the next number as text, so three calls give "1", "2" and "3".
        ''' </summary>
        Protected Function GetNewDevice232Address() As String
            _oLock.EnterWriteLock()
            Try
                Me._device232Address += 1
                Return Me._device232Address.ToString

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Function

        ''' <summary>
        ''' Must run before devices report changes. It stores the parent and creates the delegates
        ''' returned by DeviceMonitorChanged and DeviceStatusChanged, which are Nothing until then.
        ''' </summary>
        Protected Sub InitBase(ByVal TheParent As Node)
            Me._parent = TheParent
            Me._d_DeviceMonitorChanged = New d_DeviceMonitorChanged(AddressOf Me.DeviceMonitorChanged_proc)
            Me._d_DeviceStatusChanged = New d_DeviceStatusChanged(AddressOf Me.DeviceStatusChanged_proc)
        End Sub

#Region "IDisposable Support"
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Devices are disposed before the collection and lock are released. _disposed is set even
        ''' when disposing is False, so later calls do nothing.
        ''' </summary>
        Private Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    ' Dispose each managed resource.
                    Me._disposeRequested = True

                    Try

                        If Not Me._devices Is Nothing Then
                            Dim device As Device
                            For Each device In Me._devices
                                device.Dispose()
                            Next
                        End If
                        Me._devices = Nothing

                        Me._parent = Nothing

                        Me._oLock.Dispose()
                    Catch ex As Exception

                    End Try
                End If

            End If
            Me._disposed = True
        End Sub

        Protected Sub New()
            MyBase.New()
        End Sub

#End Region


    End Class
End Namespace
