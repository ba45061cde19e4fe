' Sends a request frame over TCP and collects one reply frame that starts with STX, ends with ETX,
' and has a length taken from the reply's second byte. MessageSendAndWait drives the whole
' exchange. It calls OpenSocket to create the socket and Connect to open it within TimeoutConn. It
' then sends the request and assembles the reply, and finally calls CloseSocket unless
' KeepConnectionOpen is set. All methods share MySock and record their latest failure in mMyEx,
' which MyEx exposes. OpenSocket must run before Connect, because Connect uses MySock without
' checking it.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports System.Net
Imports System.Net.Sockets
Imports ZabutLegacy

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers
    Public Class TCP
        Public Enum TCP_ERRORS As Integer
            ME_ERR_SOCK = -1
            ME_ERR_TIMEOUT_CONNECT = -2
            ME_ERR_CONNECT = -3
            ME_ERR_SEND = -4
            ME_ERR_TIMEOUT = -5
        End Enum

        Private mConnErr As String = "Connection Error"
        ''' <summary>
        ''' Port used until the Port property is changed.
        ''' </summary>
        Private Const mDefaultPort As Int32 = 502

        Private mAddress As IPAddress
        Private mPort As Integer = mDefaultPort
        Private MySock As Socket

        Dim strInv(300), strRec(300) As Byte
        Dim size As Byte = 0
        Dim nByteRis As Byte

        ''' <summary>
        ''' Milliseconds that Connect keeps polling for the connection to complete.
        ''' </summary>
        Private mTimeoutConn As Integer = 500
        ''' <summary>
        ''' Milliseconds used both as the socket receive timeout and as the longest silence allowed
        ''' between received bytes.
        ''' </summary>
        Private mTimeoutRisp As Integer = 500

        ''' <summary>
        ''' Retry budget shared by reconnections and resends: with the default 1, Retry takes the
        ''' values 0 and 1, so there are at most two attempts in total.
        ''' </summary>
        Private mNumRetry As Integer = 1

        Private mMyCloseSocket As Boolean = True

        ''' <summary>
        ''' Framing bytes around the payload: until the length byte arrives, at most five bytes are
        ''' requested, and the full frame length is strRec(1) plus this value.
        ''' </summary>
        Const packetLen As Int32 = 5

        Private mMyEx As Exception

        ''' <summary>
        ''' Returns the latest failure recorded by any method, or a generic exception when none was
        ''' recorded; nothing clears the field on success, so it describes the latest call only when
        ''' that call returned False.
        ''' </summary>
        Public ReadOnly Property MyEx As Exception
            Get
                If mMyEx Is Nothing Then
                    mMyEx = New Exception("Unknown Exception")
                End If

                Return mMyEx
            End Get
        End Property

        Public Property Address As IPAddress
            Get
                Return mAddress
            End Get
            Set(value As IPAddress)
                mAddress = value
            End Set
        End Property

        Public Property Port As Integer
            Get
                Return mPort
            End Get
            Set(value As Integer)
                mPort = value
            End Set
        End Property

        Public Property TimeoutConn As Integer
            Get
                Return mTimeoutConn
            End Get
            Set(value As Integer)
                mTimeoutConn = value
            End Set
        End Property

        Public Property TimeoutRisp As Integer
            Get
                Return mTimeoutRisp
            End Get
            Set(value As Integer)
                mTimeoutRisp = value
            End Set
        End Property

        Public Property NumRetry As Integer
            Get
                Return mNumRetry
            End Get
            Set(value As Integer)
                mNumRetry = value
            End Set
        End Property

        Public Property Sock As System.Net.Sockets.Socket
            Get
                Return MySock
            End Get
            Set(value As System.Net.Sockets.Socket)
                MySock = value
            End Set
        End Property

        ''' <summary>
        ''' Milliseconds to sleep between Send and the first Receive; defaults to 0, so reading
        ''' starts right away.
        ''' </summary>
        Public Property WriteCompleteMsecs As Integer
        ''' <summary>
        ''' Byte that must open a reply; bytes before it in the first chunk are dropped.
        ''' </summary>
        Public Property STX As Byte = &H1D
        ''' <summary>
        ''' Byte that must be the last byte of a complete frame, otherwise the collected bytes are
        ''' discarded.
        ''' </summary>
        Public Property ETX As Byte = &H3
        ''' <summary>
        ''' When True, OpenSocket and Connect reuse the existing connected socket, and a successful
        ''' exchange leaves it open.
        ''' </summary>
        Public Property KeepConnectionOpen As Boolean = False

        ''' <summary>
        ''' Creates a new TCP stream socket for Address and Port without connecting it, or keeps the
        ''' current socket when KeepConnectionOpen is set and one exists; returns False and records
        ''' the exception if building the endpoint or socket throws.
        ''' </summary>
        Public Function OpenSocket() As Boolean
            OpenSocket = True
            If _KeepConnectionOpen AndAlso MySock IsNot Nothing Then
                Return True
            End If
            Try
                Dim HostRef As New IPEndPoint(mAddress, mPort)
                MySock = New Socket(HostRef.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
            Catch ex As Exception
                OpenSocket = False
                mMyEx = ex
                Exit Function
            End Try
        End Function

        ''' <summary>
        ''' Starts a non-blocking connect and returns True as soon as the socket becomes writable,
        ''' which signals that the connection is established; returns False with a Connection
        ''' Timeout exception once TimeoutConn milliseconds have passed.
        ''' </summary>
        Function Connect() As Boolean
            Connect = True
            If _KeepConnectionOpen AndAlso MySock.Connected Then
                Return True
            End If
            Try
                MySock.Blocking = False
                Try
                    ' On a non-blocking socket Connect normally throws while the connection is
                    ' still in progress, so the exception is ignored and completion is detected by
                    ' the polling below.
                    MySock.Connect(mAddress, mPort)
                Catch ex As Exception
                End Try
                Dim ConnTime As Date = Now
                Do
                    ' Each Poll waits up to 1000 microseconds, so the clock is checked about once
                    ' a millisecond; with the default 500 the connection has about half a second
                    ' to complete.
                    If MySock.Poll(1000, SelectMode.SelectWrite) Then
                        Exit Function
                    End If
                Loop Until Now > ConnTime.AddMilliseconds(mTimeoutConn)
                mMyEx = New Exception("Connection Timeout")
                Return False
            Catch ex As Exception
                Connect = False
                mMyEx = ex
                Exit Function
            End Try

        End Function

        ''' <summary>
        ''' Closes the socket and clears MySock so the next OpenSocket builds a new one; errors from
        ''' Close are swallowed.
        ''' </summary>
        Sub CloseSocket()
            If MySock Is Nothing Then
                Exit Sub
            End If
            Try
                MySock.Close()
                MySock = Nothing
                Exit Sub
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Sends strInv and fills strRec with one framed reply, returning True with DataRec set to
        ''' the frame length; returns False, with the reason in MyEx, when retries run out or
        ''' OpenSocket fails. strRec must be at least as long as the declared frame, otherwise the
        ''' reply is abandoned.
        ''' </summary>
        Function MessageSendAndWait(ByVal strInv() As Byte, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
            MessageSendAndWait = False
            Dim Retry As Integer = 0
            ' Retry is also advanced by the inner resend loop, so resends on an open connection
            ' and reconnections draw from the same NumRetry budget.
            While Retry <= mNumRetry
                If OpenSocket() Then
                    If Connect() Then
                        ' Connect leaves the socket non-blocking; blocking mode is restored
                        ' because the Send and Receive timeouts apply only to blocking calls.
                        MySock.Blocking = True
                        Try
                            While Retry <= mNumRetry
                                MySock.SendTimeout = 500
                                MySock.Send(strInv, strInv.Length, Sockets.SocketFlags.None)
                                Threading.Thread.Sleep(_WriteCompleteMsecs)
                                MySock.ReceiveTimeout = mTimeoutRisp
                                ' Each send starts a new frame: packLen begins at the five framing
                                ' bytes until the length byte is known.
                                Dim packLen As Int32 = packetLen
                                Dim recByte As Int32 = 0
                                Dim ReadLenPosted As Boolean = False
                                Dim Buff(500) As Byte
                                Dim RecData As Integer = 0
                                Dim LastRecTime As Date = Now
                                ' Asks Receive only for the bytes still missing, so a read never
                                ' goes past the current frame; for example, once packLen is 15 and
                                ' RecData is 6, the next read requests 9 bytes.
                                While RecData < packLen
                                    Try
                                        ' Every Receive writes from Buff(0), so Buff holds only
                                        ' the latest chunk, which is then copied into strRec at
                                        ' RecData.
                                        recByte = MySock.Receive(Buff, packLen - RecData, Sockets.SocketFlags.None)
                                        If recByte > 0 Then
                                            LastRecTime = Now
                                        End If
                                        ' While nothing is stored yet, a chunk that does not start
                                        ' with STX is searched for one; if none is found the whole
                                        ' chunk is dropped and RecData stays 0. For example, a
                                        ' 5-byte chunk with STX at index 2 copies three bytes into
                                        ' strRec(0..2) and sets RecData to 3.
                                        If RecData = 0 AndAlso Buff(0) <> _STX Then
                                            Dim PosSTX As Int32 = 0
                                            For cIdx As Int32 = 1 To recByte - 1
                                                If Buff(cIdx) = _STX Then
                                                    PosSTX = cIdx
                                                    Exit For
                                                End If
                                            Next
                                            ' Se trovo uno STX nel buffer, allora sposto tutti i valori successivi a partire da PosSTX
                                            ' Poichè nel caso di disturbi seriali, potrebbe darsi che vengano ricevuti caratteri spuri
                                            ' immediatamente prima che venga inviato uno STX.
                                            If PosSTX > 0 Then
                                                For cIdx As Int32 = PosSTX To recByte - 1
                                                    strRec(cIdx - PosSTX) = Buff(cIdx)
                                                Next
                                                ' RecData punta al prossimo elemento da riempire nell'array strRec(...)
                                                ' Siccome PosSTX punta all'ultimo char dello STX
                                                RecData = recByte - PosSTX
                                            End If
                                        Else
                                            ' The chunk either continues the frame or begins with
                                            ' STX, so it is appended after the bytes already
                                            ' collected.
                                            For i As Int32 = 0 To recByte - 1
                                                strRec(RecData + i) = Buff(i)
                                            Next
                                            RecData += recByte
                                        End If

                                        ' Si legge il secondo byte, che contiene la lunghezza del messaggio
                                        If ReadLenPosted = False AndAlso RecData >= 2 Then
                                            ' Length byte plus framing gives the whole frame: for
                                            ' example, 10 gives packLen 15 with ETX expected at
                                            ' strRec(14). ReadLenPosted makes this read happen
                                            ' once per frame.
                                            packLen = strRec(1) + packetLen
                                            ReadLenPosted = True
                                            If packLen > strRec.Length OrElse packLen > Buff.Length Then
                                                ' La lunghezza dichiarata non entra nel buffer di ricezione
                                                Exit While
                                            End If
                                        End If
                                        ' Se la lunghezza è raggiunta o superata, allora si deve controllare se l'ultimo
                                        ' carattere è l'ETX che conclude il messaggio. Se non troviamo l'ETX allora svuoto
                                        ' la coda della ricezione perchè preferiamo trovare uno (o più) errori nella string di OnBoard
                                        ' piuttosto che trovare i disturbi concatenati con il messaggio vero.
                                        If RecData >= packLen Then
                                            ' After the reset, RecData is 0, so the next chunk
                                            ' goes through the STX search again.
                                            If strRec(packLen - 1) <> _ETX Then
                                                ' Qualcosa è andato storto
                                                RecData = 0
                                                ReadLenPosted = False
                                                packLen = packetLen
                                            End If
                                        End If
                                        ' Un PC veloce può giungere qui prima che arrivi nulla in rete
                                        ' Quindi ad ogni giro cerchiamo i dati che arriveranno in seguito
                                        If LastRecTime.AddMilliseconds(mTimeoutRisp) < Now Then
                                            ' Non abbiamo ricevuto nulla in mTimeoutRisp Millisecondi
                                            ' Quindi si può stoppare il ciclo di ricezione
                                            Exit While
                                        End If
                                    Catch ex As Exception
                                        ' A receive timeout or socket error ends this attempt; the
                                        ' check below accepts it only if a full frame was already
                                        ' collected.
                                        Exit While
                                    End Try
                                End While

                                ' Leaving the loop with RecData at packLen means the ETX check
                                ' passed, since a wrong ETX would have reset RecData.
                                If RecData >= packLen Then
                                    DataRec = RecData
                                    If Not KeepConnectionOpen Then
                                        CloseSocket()
                                    End If
                                    Return True
                                End If

                                ' A failed attempt uses one retry; while the connection is still
                                ' up, the same request is sent again on the same socket.
                                Retry += 1

                                'se è sceso il segnale
                                If MySock.Connected = False Then
                                    Exit While
                                End If
                            End While
                            ' Retries ran out or the connection dropped: the socket is closed so
                            ' the outer loop reconnects if Retry is still within NumRetry.
                            mMyEx = New Exception("Timeout")
                            CloseSocket()
                        Catch ex As Exception
                            mMyEx = ex
                            ' Send and other socket failures also use a retry before a new
                            ' connection is tried.
                            Retry += 1
                            CloseSocket()
                        End Try
                        System.Threading.Thread.Sleep(100)
                    Else
                        ' A failed or timed-out connect uses a retry, and the socket is discarded
                        ' before the next attempt.
                        Retry = Retry + 1
                        CloseSocket()
                        System.Threading.Thread.Sleep(100)
                    End If
                Else
                    ' Si è verificato un errore Grave
                    CloseSocket()
                    ' An OpenSocket failure is not retried: the function returns False with the
                    ' OpenSocket exception in MyEx.
                    Exit While
                End If
            End While

        End Function

    End Class
End Namespace
