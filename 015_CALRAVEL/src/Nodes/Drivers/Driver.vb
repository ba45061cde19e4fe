' Abstract base for network drivers that belong to a Node. Subclasses supply connect, disconnect,
' teardown and the NetRequest handler. InitBase stores the parent and configuration and binds
' NetRequest into a delegate that code in the same assembly reads through d_NetRequest.
' Server-side traffic goes to listeners through three events, which subclasses raise with the
' protected Raise helpers; a ByRef Ack flag lets handlers send an answer back to the raiser. One
' ReaderWriterLockSlim guards most of the state. Dispose runs Terminate on the first call only and
' drops the parent reference.
Imports CALRAVEL.Nodes
Imports ZabutLegacy
Namespace Nodes.Drivers
    Public MustInherit Class Driver
        Implements IDisposable

        ''' <summary>
        ''' Once this is True, later Dispose calls skip Terminate entirely.
        ''' </summary>
        Private _disposed As Boolean = False
        Private _disposeRequested As Boolean = False

        ''' <summary>
        ''' There are only two underlying values: WMT_UNDEFINED is 0 and WMT_NO_ETX is 1. The other
        ''' names are aliases, so a handler comparing against NoAnswer also matches STCP and
        ''' WMT_UNDEFINED.
        ''' </summary>
        Public Enum WRONG_MESSAGE_TYPE
            WMT_UNDEFINED
            WMT_NO_ETX
            ''' <summary>Smart1 Wired (011): an empty event (no answer) and a frame without ETX (parser error).</summary>
            STCP = WMT_UNDEFINED
            NoAnswer = WMT_UNDEFINED
            ETX = WMT_NO_ETX
            ParserError = WMT_NO_ETX
        End Enum

        ''' <summary>
        ''' Ack is ByRef, so handlers may change it and the raiser reads the final value once
        ''' RaiseEvent returns. With several handlers, each one sees the value the previous handler
        ''' left.
        ''' </summary>
        Public Event ServerReceivedData(ByVal Address As Byte, ByVal Command As Byte(), ByVal Data As Byte(), ByRef Ack As Boolean, ByVal Annidato As Boolean)
        Public Event ServerReceivedDataString(ByVal DeviceID As String, ByVal Message As String, ByVal ErrorMessage As String)
        ''' <summary>
        ''' Uses the same Ack contract as ServerReceivedData; Type tells which of the two failure
        ''' values was detected.
        ''' </summary>
        Public Event ServerWrongMessage(ByVal Address As Byte, ByVal Command As Byte(), ByVal Type As WRONG_MESSAGE_TYPE, ByRef Ack As Boolean, ByVal Annidato As Boolean)

        Protected _parent As Node
        Protected _config As NetConfig
        Protected _defaultShortOperation As New ProtocolConfig
        Protected _defaultLongOperation As New ProtocolConfig
        Protected _errNumber As Exceptions.CALRAVEL_ERR
        Protected _errDescr As String
        Protected _isAlsoServer As Boolean = False
        Protected _isNetScan As Boolean = False
        Protected _deviceWindowAddress As Integer = -1
        ''' <summary>
        ''' Nothing in this class assigns it; it is only read, through NetWorking.
        ''' </summary>
        Protected _netWorking As Boolean

        Public MustOverride Function Connect() As Boolean
        Public MustOverride Sub Disconnect()
        Protected MustOverride Sub NetRequest(ByVal args As Calcara.TaskCommandEventArgs)
        Public MustOverride Sub Init(ByVal TheParent As Node, ByVal TheNetConfig As NetConfig)
        Protected MustOverride Sub Terminate()

        ''' <summary>
        ''' InitBase binds this to this instance's NetRequest override; it stays Nothing until then.
        ''' </summary>
        Private _d_NetRequest As d_NetRequest

        ''' <summary>
        ''' A default ReaderWriterLockSlim disallows recursion. Code already holding the write lock,
        ''' such as an IsAlsoServerSetChange override, must not read any lock-guarded property here,
        ''' or it throws LockRecursionException.
        ''' </summary>
        Private _oLock As New Threading.ReaderWriterLockSlim


        Public ReadOnly Property Config As NetConfig
            Get
                _oLock.EnterReadLock()
                Try
                    Return _config
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
        End Property


        ''' <summary>
        ''' Unlike the surrounding properties, these two getters take no lock and hand out the
        ''' driver's own field values.
        ''' </summary>
        Public ReadOnly Property DefaultShortOperation As ProtocolConfig
            Get
                Return _defaultShortOperation
            End Get
        End Property
        Public ReadOnly Property DefaultLongOperation As ProtocolConfig
            Get
                Return _defaultLongOperation
            End Get
        End Property


        Public ReadOnly Property NetWorking As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    Return _netWorking
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
        End Property

        Public Property ErrorNumber As Exceptions.CALRAVEL_ERR
            Get
                _oLock.EnterReadLock()
                Try
                    Return _errNumber
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(value As Exceptions.CALRAVEL_ERR)
                _oLock.EnterWriteLock()
                Try
                    _errNumber = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Public Property ErrorDescr As String
            Get
                _oLock.EnterReadLock()
                Try
                    Return _errDescr
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(value As String)
                _oLock.EnterWriteLock()
                Try
                    _errDescr = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Public Property IsAlsoServer As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    Return _isAlsoServer
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    ' IsAlsoServerSetChange runs only when the value actually changes, and it runs
                    ' while the write lock is still held.
                    If _isAlsoServer <> value Then
                        _isAlsoServer = value
                        IsAlsoServerSetChange()
                    End If
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Public Property IsNetScan As Boolean
            Get
                _oLock.EnterReadLock()
                Try
                    Return _isNetScan
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(value As Boolean)
                _oLock.EnterWriteLock()
                Try
                    If _isNetScan <> value Then
                        _isNetScan = value
                    End If
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        ''' <summary>
        ''' This auto-property has no locking, and neither does ExtDriver.
        ''' </summary>
        Public Property Log As Boolean = False

        Public Property DeviceWindowAddress As Integer
            Get
                _oLock.EnterReadLock()
                Try
                    Return _deviceWindowAddress
                Finally
                    _oLock.ExitReadLock()
                End Try
            End Get
            Set(value As Integer)
                _oLock.EnterWriteLock()
                Try
                    If _deviceWindowAddress <> value Then
                        _deviceWindowAddress = value
                    End If
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Public Property ExtDriver As IExtDriver

        ''' <summary>
        ''' This hook for subclasses is called from inside the write lock; see _oLock for what an
        ''' override must avoid.
        ''' </summary>
        Protected Overridable Sub IsAlsoServerSetChange()

        End Sub

        Protected Sub RaiseServerReceivedData(ByVal Address As Byte, ByVal Command As Byte(), ByVal Data As Byte(), ByRef Ack As Boolean, ByVal Annidato As Boolean)
            RaiseEvent ServerReceivedData(Address, Command, Data, Ack, Annidato)
        End Sub

        Protected Sub RaiseServerReceivedDataString(ByVal DeviceID As String, ByVal Message As String, ByVal ErrorMessage As String)
            RaiseEvent ServerReceivedDataString(DeviceID, Message, ErrorMessage)
        End Sub

        Protected Sub RaiseServerWrongMessage(ByVal Address As Byte, ByVal Command As Byte(), ByVal WrongMessageType As WRONG_MESSAGE_TYPE, ByRef Ack As Boolean, ByVal Annidato As Boolean)
            RaiseEvent ServerWrongMessage(Address, Command, WrongMessageType, Ack, Annidato)
        End Sub

        ''' <summary>
        ''' This must run before d_NetRequest is used, because it creates the delegate. It writes
        ''' _parent and _config without taking the lock.
        ''' </summary>
        Protected Sub InitBase(ByVal TheParent As Node, ByVal TheNetConfig As NetConfig)
            _parent = TheParent
            _config = ZabutLegacy.Adranon.BinSerializeEx.ObjectCopy(TheNetConfig)
            ' Binding through the overridable NetRequest means the delegate calls the concrete
            ' subclass's implementation.
            _d_NetRequest = AddressOf NetRequest
        End Sub


        ''' <summary>
        ''' Friend access lets code in this assembly invoke the protected NetRequest through the
        ''' delegate.
        ''' </summary>
        Friend ReadOnly Property d_NetRequest As d_NetRequest
            Get
                Return _d_NetRequest
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The disposing=False branch only marks the object disposed. Terminate and the release of
        ''' _parent happen only on the Dispose() path.
        ''' </summary>
        Private Sub Dispose(disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then

                    _disposeRequested = True

                    ' Exceptions from Terminate are swallowed so that _parent is still cleared
                    ' afterwards.
                    Try
                        Terminate()
                    Catch ex As Exception

                    End Try

                    _parent = Nothing
                End If

            End If
            ' This is set on both branches, so a second Dispose call does nothing.
            _disposed = True
        End Sub


    End Class
End Namespace
