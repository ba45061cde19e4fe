' Abstract base for a client connection owned by a Device and configured by a network port. It
' exposes the connection flag under a reader-writer lock and leaves connecting, disconnecting and
' terminating to subclasses. Dispose runs Terminate once, ignores any exception it throws, and
' then drops the reference to the parent device.
Namespace Nodes.Devices
Public MustInherit Class DeviceClientListener : Implements IDisposable

#Region "Class variables"
    Public Info As Action(Of String)
    Private _disposed As Boolean = False
    Private _disposeRequested As Boolean = False
    Protected _errorMessage As String = String.Empty
    Protected _parent As Device
    Protected _configPortForClient As Drivers.NetConfigPort
    Protected _connected As Boolean = False
    ''' <summary>
    ''' Guards _connected. Connected takes only the read lock, so several threads can check the
    ''' state at once while a writer is excluded.
    ''' </summary>
    Protected _oLock As New Threading.ReaderWriterLockSlim
#End Region

#Region "Constructor"
    Protected Sub New(parent As Device, configPortForClient As Drivers.NetConfigPort)
        _parent = parent
        _configPortForClient = configPortForClient
    End Sub

#End Region

#Region "Properties"
    Public ReadOnly Property ErrorMessage As String
        Get
            Return _errorMessage
        End Get
    End Property
    Public ReadOnly Property Parent As Device
        Get
            Return _parent
        End Get
    End Property
    Public ReadOnly Property ConfigPortForClient As Drivers.NetConfigPort
        Get
            Return _configPortForClient
        End Get
    End Property
    ReadOnly Property Connected As Boolean
        Get
            _oLock.EnterReadLock()
            Try
                Return _connected
            Finally
                _oLock.ExitReadLock()
            End Try
        End Get
    End Property
#End Region

#Region "Public methods"
    Public MustOverride Function Connect() As Boolean
    Public MustOverride Sub Disconnect()
    Public MustOverride Sub Terminate()

#End Region

#Region "Private methods"
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' logica di Dispose
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Private Sub Dispose(ByVal disposing As Boolean)
        ' Makes repeated Dispose calls no-ops, so Terminate runs at most once.
        If Not _disposed Then
            If disposing Then
                _disposeRequested = True
                Try
                    ' Any exception from Terminate is discarded, so disposal still clears the
                    ' parent and marks the object disposed.
                    Terminate()
                Catch ex As Exception

                End Try
                ' After disposal, Parent returns Nothing.
                _parent = Nothing
            End If
        End If
        ' _disposed is used to avoid calling twice the same resource destruction logic
        _disposed = True
    End Sub
#End Region

End Class
End Namespace
