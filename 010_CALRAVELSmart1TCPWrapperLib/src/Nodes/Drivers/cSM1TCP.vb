Imports System.Net.Sockets
Imports System.Net
Imports CALRAVEL.Globals

Namespace Nodes.Drivers
''' <summary>
''' Value object filled by Decode from one semicolon-separated record. The record's date comes from
''' a separate name string and its time from the record's first field. Fields the record does not
''' supply keep their initial values: Nothing for strings with no initializer, zero for numbers.
''' </summary>
<Serializable>
Public Class D9019Data
    Public Property MyDate As Date
    Public Property TScan As Integer
    Public Property Prot As String = ""
    Public Property Status As String = ""
    Public Property CHAN_ID As Integer = 0
    Public Property CHAN_NAME As String = ""
    Public Property UNIT_MIS As String = ""
    Public Property DESCRIPTION As String = ""
    Public Property SENSOR_TYPE As String = ""
    Public Property DEVICE_ID As String = ""
    Public Property MISURE As String = ""
    ''' <summary>
    ''' Fields are taken by position after splitting on ';'. Decode needs dataName to start with 8
    ''' digits and the first field to start with 6 digits. Fields 1 and 4 must convert with CInt. A
    ''' modbus record needs at least 9 fields and any other record needs at least 10; with fewer,
    ''' indexing past the array throws to the caller. For example, a modbus record with exactly 10
    ''' fields fills MISURE from field 9, while one with 9 fields leaves MISURE as "".
    ''' </summary>
    Public Shared Function Decode(s As String, dataName As String) As D9019Data
        Dim d As New D9019Data
        Dim Param() As String
        Param = s.Split(";")
        ' Date parts are taken as digits 0-3, 4-5 and 6-7 of dataName, in that order. Hour, minute
        ' and second come from digit pairs 0-1, 2-3 and 4-5 of the first field. New Date throws if
        ' any part is out of range.
        d.MyDate = New Date(CInt(dataName.Substring(0, 4)), CInt(dataName.Substring(4, 2)), CInt(dataName.Substring(6, 2)), CInt(Param(0).Substring(0, 2)), CInt(Param(0).Substring(2, 2)), CInt(Param(0).Substring(4, 2)))
        d.TScan = CInt(Param(1))
        d.Prot = CStr(Param(2))
        d.Status = CStr(Param(3))
        d.CHAN_ID = CInt(Param(4))
        d.CHAN_NAME = CStr(Param(5))
        d.UNIT_MIS = CStr(Param(6))
        d.DESCRIPTION = CStr(Param(7))
        ' The protocol is compared in lower case, so any capitalisation of "modbus" selects the
        ' shorter layout. In that layout MISURE is at index 9, because that layout has no
        ' DEVICE_ID field before it.
        If d.Prot.ToLower = "modbus" Then
            d.SENSOR_TYPE = Param(8)
            If Param.Length > 9 Then d.MISURE = Param(9)
        Else
            d.SENSOR_TYPE = Param(8)
            d.DEVICE_ID = Param(9)
            ' In the non-modbus layout the extra DEVICE_ID field shifts MISURE to index 10. MISURE
            ' stays "" when the record stops after the device id.
            If Param.Length > 10 Then d.MISURE = Param(10)
        End If
        Return d
    End Function

End Class
''' <summary>
''' Plain serializable property bag. No logic is attached to it in this class.
''' </summary>
<Serializable>
Public Class D9019Channel
    Public Property SAMP_TIME As Integer
    Public Property CHANNEL_NAME As String
    Public Property TYPE_SENSOR As String
    Public Property ADDRESS As Integer
    Public Property Description As String
    Public Property UnitMis As String
End Class
''' <summary>
''' Serializable property bag with a name, a timestamp and an unsigned size. None of the methods
''' below read or write it.
''' </summary>
<Serializable>
Public Class FileDati
    Public Property Nome As String = ""
    Public Property Data As Date
    Public Property Size As UInteger
End Class
''' <summary>
''' Client for a device reached over TCP, with one UDP exchange as well. Every method shares the
''' single socket MySock, so calls on one instance must not overlap. Failures return False and leave
''' the cause in mMyEx, which MyEx exposes. SendCommand opens and closes its own connection on each
''' attempt. MessageSendAndWaitTCP, SendMessage and RecieveMessage use whatever socket is already
''' open and connected.
''' </summary>
Public Class cSM1TCP
    Private Const STX As Byte = &HF
    Private Const ETX As Byte = &HF0
    ''' <summary>
    ''' packetLen is the framing overhead of a command frame: STX, two length bytes, three command
    ''' bytes and ETX, giving 7. packetLenTCP is added to the length byte or bytes read by the UFV
    ''' receive methods to get the total bytes to read.
    ''' </summary>
    Public Property packetLen As Integer = 7
    Public Property packetLenTCP As Integer = 4
    Private Const mDefaultPort As Integer = 1001
    Private mAddress As System.Net.IPAddress
    Private mPort As Integer = mDefaultPort
    Private MySock As Socket
    Private size As Byte = 0
    ''' <summary>
    ''' Both timeouts are in milliseconds. mTimeoutConn bounds the writability poll in Connect.
    ''' mTimeoutRisp is used both as the socket ReceiveTimeout and as the overall deadline for
    ''' collecting one reply.
    ''' </summary>
    Private mTimeoutConn As Integer = 500
    Private mTimeoutRisp As Integer = 500
    ''' <summary>
    ''' The retry loops run while n &lt;= mNumRetry, so the default of 1 allows up to two attempts
    ''' and 0 allows one.
    ''' </summary>
    Private mNumRetry As Integer = 1
    Private mMyCloseSocket As Boolean = True
    Private mMyEx As System.Exception
    ''' <summary>
    ''' MyEx never returns Nothing. Before any failure it creates and keeps a generic exception. A
    ''' later success does not clear the last recorded failure.
    ''' </summary>
    Public ReadOnly Property MyEx() As Exception
        Get
            If mMyEx Is Nothing Then
                mMyEx = New System.Exception("Unknown Exception")
            End If
            Return mMyEx
        End Get
    End Property
    Public Property Address() As System.Net.IPAddress
        Get
            Return mAddress
        End Get
        Set(ByVal Value As Net.IPAddress)
            mAddress = Value
        End Set
    End Property
    Public Property Port() As Integer
        Get
            Return mPort
        End Get
        Set(ByVal Value As Integer)
            mPort = Value
        End Set
    End Property
    Public Property TimeoutConn() As Integer
        Get
            Return mTimeoutConn
        End Get
        Set(ByVal Value As Integer)
            mTimeoutConn = Value
        End Set
    End Property
    Public Property TimeoutRisp() As Integer
        Get
            Return mTimeoutRisp
        End Get
        Set(ByVal Value As Integer)
            mTimeoutRisp = Value
        End Set
    End Property
    Public Property NumRetry() As Integer
        Get
            Return mNumRetry
        End Get
        Set(ByVal Value As Integer)
            mNumRetry = Value
        End Set
    End Property
    ''' <summary>
    ''' Lets a caller supply or take the socket used by the UFV methods, which never create one
    ''' themselves.
    ''' </summary>
    Public Property Sock() As Socket
        Get
            Return MySock
        End Get
        Set(ByVal Value As Socket)
            MySock = Value
        End Set
    End Property
    Public Property MyCloseSocket() As Boolean
        Get
            Return mMyCloseSocket
        End Get
        Set(ByVal Value As Boolean)
            mMyCloseSocket = Value
        End Set
    End Property
#Region "LOG"
    Public Property FileLog As String = "D9019Test.txt"
    Public Property Log As Boolean = False
    ''' <summary>
    ''' Prefixes the message with a day/month/year time stamp and appends CRLF. The text is then
    ''' passed to the shared size-controlled log writer.
    ''' </summary>
    Private Sub LogMsg(s As String)
        Dim str As String
        str = Now.ToString("dd/MM/yy HH:mm:ss") & " " & s
        str &= vbCrLf
        GlobalFunctions.LogWithSizeControl(FileLog, str)
    End Sub
#End Region
#Region "TCP Function"
#Region "Commento"
    ' Opens socket on SM1 for communication
    Public Function OpenSocket() As Boolean
        ' Only creates the socket; Connect must follow. The address family comes from the
        ' endpoint, so IPv4 and IPv6 addresses both work. A Nothing address or an invalid port
        ' makes the endpoint constructor throw, which is caught and reported as False.
        OpenSocket = True
        Try
            Dim RemoteEP As New IPEndPoint(mAddress, mPort)
            MySock = New Socket(RemoteEP.AddressFamily, SocketType.Stream, ProtocolType.Tcp)
        Catch ex As Exception
            OpenSocket = False
            mMyEx = ex
        End Try
    End Function
    Public Function Connect() As Boolean
        ' Connects to SM1 using socket that was previously opened
        Dim d As Date
        Connect = True
        Try
            ' In non-blocking mode Connect returns at once, usually with a would-block exception
            ' that is deliberately swallowed. Completion is then detected by polling for
            ' writability. Poll waits 1000 microseconds per call, so a 500 ms mTimeoutConn allows
            ' roughly 500 polls. A refused connection never becomes writable, so it is reported as
            ' "Connection Timeout" once the deadline passes. The socket is left non-blocking after
            ' this call.
            MySock.Blocking = False
            Try
                MySock.Connect(mAddress, mPort)
            Catch ex As Exception
            End Try
            d = Now
            Do
                ' Evaluate if after Connect method frame status is CONNECTED
                If MySock.Poll(1000, SelectMode.SelectWrite) Then
                    ' Leaving here keeps the True assigned at the top.
                    Exit Function
                End If
            Loop While Now <= d.AddMilliseconds(mTimeoutConn)
            'time error
            mMyEx = New System.Exception("Connection Timeout")
            Connect = False
        Catch ex As Exception
            Connect = False
            mMyEx = ex
        End Try
    End Function
    Public Sub CloseSocket()
        ' Errors from Close are ignored. Setting the field to Nothing makes repeated calls
        ' harmless and forces the next exchange to open a new socket.
        If Not (MySock Is Nothing) Then
            ' we have to close the socket and set its reference to nothing
            Try
                MySock.Close()
                MySock = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub
    'SUBFUNCTION: SendCommand(byref command() as byte, byref data() as byte, byref ReceivedData() as byte) as boolean
    'NOTE: 
    'Assembles the Packet and sends it using the open socket. 
    'Waits for SM1 to respond. 
    Public Function SendCommand(ByRef command() As Byte, ByRef data() As Byte, ByRef ReceivedData() As Byte) As Boolean

        ' Asseble the packet to send
        '   1 byte   = STX (15) (0x0F)
        '   2 bytes  'size of all the packet
        '   3 bytes = command
        '   n bytes = optional data
        '   1 byte   = ETX (240) (0xF0)
        Dim size As Integer
        ' The frame length includes the framing bytes. For example, 5 data bytes give packetsize
        ' 12: STX at 0, length bytes 0 and 12 at 1-2, command at 3-5, data at 6-10 and ETX at 11.
        ' A Nothing data array sends a bare 7-byte frame.
        If data Is Nothing Then
            size = 0
        Else
            size = data.Length
        End If
        Dim packetsize As Integer = packetLen + size
        Dim dat(packetsize - 1) As Byte
        dat(0) = STX
        ' The length is written high byte first. CByte throws an OverflowException, which is not
        ' caught here, if packetsize exceeds 65535.
        dat(1) = CByte(packetsize >> 8)
        dat(2) = CByte(packetsize Mod 256)
        ' command must hold at least three bytes; only the first three are sent.
        dat(3) = command(0)
        dat(4) = command(1)
        dat(5) = command(2)
        For i As Integer = 0 To size - 1
            dat(6 + i) = data(i)
        Next
        dat(packetsize - 1) = ETX
        ' The reply buffer starts at 301 bytes. It is passed ByRef so MessageSendAndWait can
        ' enlarge it when the reply's length header announces a longer frame.
        Dim strRec(300) As Byte
        Dim nData As Integer
        If MessageSendAndWait(dat, strRec, nData) = False Then
            Return False
        End If
        If strRec(0) <> STX Then
            ' The byte at the start must always be STX (0x0F)
            mMyEx = New System.Exception("Invalid start byte")
            Return False
        End If
        ' Check the end byte (ETX)
        If strRec(nData - 1) <> ETX Then
            ' The byte at the end must always be end byte (0xF0)
            mMyEx = New System.Exception("Invalid end byte")
            Return False
        End If
        ' The payload is the reply minus its framing, starting after the 6 header bytes. For
        ' example, nData 12 gives a 5-byte ReceivedData copied from strRec(6) to strRec(10). When
        ' the reply is exactly packetLen bytes, ReceivedData is left as the caller passed it.
        If nData > packetLen Then
            ReDim ReceivedData(nData - packetLen - 1)
            For i As Integer = 0 To nData - packetLen - 1
                ReceivedData(i) = strRec(i + 6)
            Next
        End If
        Return True
    End Function
#End Region
    ''' <summary>
    ''' Each attempt opens a fresh socket, connects, sends the whole frame and collects one reply.
    ''' The socket is closed in Finally whether the attempt succeeds or fails, so callers need not
    ''' open one first. n counts attempts across both loops: a failed connect, a reply that does not
    ''' complete, or an exception each add one. The function returns False by default when all
    ''' attempts are used.
    ''' </summary>
    Private Function MessageSendAndWait(ByVal strInv() As Byte, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
        MessageSendAndWait = False
        Dim n As Integer = 0
        ' The outer loop handles reconnection. The inner loop re-sends on the same connection
        ' while it stays connected.
        While n <= mNumRetry
            If Log Then CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(FileLog, "Retry: " & n.ToString)
            If OpenSocket() = False Then
                CloseSocket()
                Return False
            End If
            If Connect() = True Then
                Try
                    While n <= mNumRetry
                        If Log Then CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(FileLog, "Retry: " & n.ToString)
                        ' The send timeout is fixed at 500 ms and does not follow any of the
                        ' configurable timeouts.
                        MySock.SendTimeout = 500
                        MySock.Send(strInv, strInv.Length, SocketFlags.None)
                        If Log = True Then
                            Dim s As String
                            s = Now.ToString("dd/MM/yy HH:mm:ss") & " TX: "
                            For i As Integer = 0 To strInv.Length - 1
                                s &= "[" & strInv(i).ToString("X") & "]"
                            Next
                            s &= vbCrLf
                            GlobalFunctions.LogWithSizeControl(FileLog, s)
                        End If
                        MySock.ReceiveTimeout = mTimeoutRisp
                        ' Until the length header is read, a minimal frame of packetLen bytes is
                        ' expected. This keeps the loop reading at least until the header bytes
                        ' are available.
                        Dim dataRx As Integer = packetLen
                        Dim dataToRead As Integer = 0
                        Dim firstRead As Boolean = False
                        Dim rx(500) As Byte

                        Dim buffercounter As Integer = 0
                        Dim dd As Date = Now
                        While (buffercounter < dataRx)
                            Try
                                If Log Then CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(FileLog, "buffercounter: " & buffercounter.ToString)
                                dataToRead = 0
                                Dim iar As IAsyncResult = Nothing
                                ' Each pass waits up to mTimeoutRisp for data. If the wait ends
                                ' without completion, dataToRead stays 0 and nothing is added.
                                ' Every pass reads into rx from offset 0, at most 501 bytes, and
                                ' the bytes are then copied into strRec after what has already
                                ' been collected.
                                iar = MySock.BeginReceive(rx, 0, Math.Min(dataRx - buffercounter, rx.Length), SocketFlags.None, Nothing, Nothing)
                                iar.AsyncWaitHandle.WaitOne(mTimeoutRisp)
                                If iar.IsCompleted Then
                                    dataToRead = MySock.EndReceive(iar)
                                End If

                                If dataToRead > 0 Then
                                    ' Resynchronisation only applies to the first chunk. Bytes
                                    ' before the first STX are logged and dropped. For example, a
                                    ' 9-byte chunk starting 00 0F gives posCar 1, copies 8 bytes
                                    ' and sets buffercounter to 8. A first chunk with no STX is
                                    ' discarded entirely, and the next chunk is again treated as
                                    ' the first.
                                    If buffercounter = 0 AndAlso rx(0) <> STX Then
                                        'se nel pacchetto di risposta il primo caratteri non è STX
                                        'cerco lo STX e lo salto
                                        Dim posCar As Integer = -1
                                        For i As Integer = 0 To dataToRead - 1
                                            If rx(i) = STX Then
                                                posCar = i
                                                Exit For
                                            End If
                                        Next
                                        If posCar > -1 Then
                                            'ho trovato lo STX, scrivo il resto
                                            If Log = True AndAlso dataToRead > 0 Then
                                                Dim s As String
                                                s = Now.ToString("dd/MM/yy HH:mm:ss") & " RX: "
                                                For i As Integer = 0 To posCar - 1
                                                    s &= "[" & rx(i).ToString("X") & "]"
                                                Next
                                                s &= vbCrLf
                                                GlobalFunctions.LogWithSizeControl(FileLog, s)
                                            End If
                                            For i As Integer = posCar To dataToRead - 1
                                                strRec(i - posCar + buffercounter) = rx(i)
                                            Next
                                            buffercounter += dataToRead - posCar
                                        Else
                                            'non ho trovato lo STX, scarto tutto
                                            If Log = True AndAlso dataToRead > 0 Then
                                                Dim s As String
                                                s = Now.ToString("dd/MM/yy HH:mm:ss") & " RX: "
                                                For i As Integer = 0 To dataToRead - 1
                                                    s &= "[" & rx(i).ToString("X") & "]"
                                                Next
                                                s &= vbCrLf
                                                GlobalFunctions.LogWithSizeControl(FileLog, s)
                                            End If
                                        End If
                                    Else
                                        For i As Integer = 0 To dataToRead - 1
                                            strRec(i + buffercounter) = rx(i)
                                        Next
                                        buffercounter += dataToRead
                                    End If
                                    ' Once 3 bytes are present, bytes 1 and 2 give the full reply
                                    ' length, high byte first. For example, 00 and 0C give dataRx
                                    ' 12. The buffer is grown only for replies longer than its
                                    ' current size, such as over 301 bytes with the default
                                    ' buffer.
                                    If firstRead = False And buffercounter >= 3 Then
                                        dataRx = strRec(1) * 256 + strRec(2) 'il secondo e il terzo byte sono la lunghezza della risposta
                                        If strRec.Length < dataRx Then
                                            ReDim Preserve strRec(dataRx - 1)
                                        End If
                                        firstRead = True
                                    End If
                                End If
                                ' The deadline runs from the start of reading, not from the last
                                ' chunk. A reply that arrives in pieces must finish within one
                                ' mTimeoutRisp.
                                If Now > dd.AddMilliseconds(mTimeoutRisp) Then
                                    Exit While
                                End If
                            Catch ex As Exception
                                ' Any exception while reading ends the collection. The outcome is
                                ' then judged only by how many bytes arrived.
                                Exit While
                            End Try
                        End While
                        If Log = True AndAlso buffercounter > 0 Then
                            Dim s As String
                            s = Now.ToString("dd/MM/yy HH:mm:ss") & " RX: "
                            For i As Integer = 0 To buffercounter - 1
                                s &= "[" & strRec(i).ToString("X") & "]"
                            Next
                            s &= vbCrLf
                            GlobalFunctions.LogWithSizeControl(FileLog, s)
                        End If
                        ' Returning here still runs the Finally below, so the socket is closed
                        ' even on success.
                        If buffercounter >= dataRx Then
                            DataRec = buffercounter
                            Return True
                        End If

                        ' When the connection has dropped, the inner loop is left. The Finally
                        ' closes the socket and the outer loop reconnects with the same attempt
                        ' count.
                        n += 1 'così non faccio più di una ritrasmissione
                        If Not MySock.Connected Then
                            Exit While
                        End If
                    End While
                    mMyEx = New System.Exception("Timeout")
                    If Log = True Then
                        Dim s As String
                        s = Now.ToString("dd/MM/yy HH:mm:ss") & " Timeout"
                        s &= vbCrLf
                        GlobalFunctions.LogWithSizeControl(FileLog, s)
                    End If
                Catch ex As Exception
                    ' An exception from Send or from setting socket options counts as one attempt.
                    ' The socket is still closed in Finally.
                    mMyEx = ex
                    n += 1
                    If Log = True Then
                        Dim s As String
                        s = Now.ToString("dd/MM/yy HH:mm:ss") & " " & ex.Message
                        s &= vbCrLf
                        GlobalFunctions.LogWithSizeControl(FileLog, s)
                    End If
                Finally
                    CloseSocket()
                End Try
                ' A 100 ms pause separates consecutive attempts, whether the connect succeeded or
                ' failed.
                Threading.Thread.Sleep(100)
            Else
                ' A failed connect also uses up an attempt; its cause is already stored in mMyEx
                ' by Connect.
                n += 1
                CloseSocket()
                Threading.Thread.Sleep(100)
            End If
        End While
    End Function
#End Region
#Region "UDP COMMAND"
    'NOTE: Opens socket on Client PC (not SM1) for UDP communication 
    Public Function OpenSocketUDP() As Boolean
        OpenSocketUDP = True
        Try
            'Crea una socket su di un edpoint particolare, 
            'connetterla e disconnetterla è un esercizio inutile
            Dim d As New IPEndPoint(IPAddress.Parse("127.0.0.1"), 65535)
            ' Creates an unbound IPv4 UDP socket. The first SendTo binds it implicitly to a local
            ' port, and that port receives the device's reply.
            MySock = New Socket(AddressFamily.InterNetwork, SocketType.Dgram, ProtocolType.Udp)
        Catch ex As Exception
            OpenSocketUDP = False
            mMyEx = ex
        End Try
    End Function
    'SUBFUNCTION: SendResetCommand() as boolean
    'NOTE:
    'Opens UDP socket on Client PC. 
    'Sends UDP packet to SM1, comprising of 1 byte (0x4C) to request IP details. 
    'If SM1 responds (unicast) with 1 byte (0x41), then it sends another single byte (0x45) and terminates UDP socket on Client. 
    'If SM1 does not respond, then program terminates UDP socket on Client. 
    Public Function SendResetCommand() As Boolean

        SendResetCommand = True
        If Log = True Then
            LogMsg("Open UDP Socket")
        End If
        If OpenSocketUDP() = False Then
            If Log = True Then
                LogMsg("Failed Open UDP Socket: " & mMyEx.Message)
            End If
            CloseSocket()
            Return False
        End If

        Try
            ' Send a null packet (1 byte with value 0x4C)
            '   1 byte = 0x4C
            Dim Data(0) As Byte
            Data(0) = &H4C

            ' Send to the device, set a timeout for socket
            MySock.SendTimeout = 500
            If Log = True Then
                LogMsg("Sending 4C UPD message to " & mAddress.ToString)
            End If
            ' The request and the follow-up byte both go to port 65535 on the configured address.
            Dim ep As New IPEndPoint(mAddress, 65535)
            MySock.SendTo(Data, 1, SocketFlags.None, ep)

            ' Wait for a response from the device for a time period of "mTimeoutRisp"

            Dim d As Date = Now

            ' ReceiveFrom blocks for up to mTimeoutRisp. If nothing arrives it throws a
            ' SocketException, which the handler below turns into a False result with that
            ' exception recorded.
            MySock.ReceiveTimeout = mTimeoutRisp

            Dim nDataRx As Boolean = False
            While Now < d.AddMilliseconds(mTimeoutRisp)
                Dim datatemp(100) As Byte
                Dim epR As EndPoint = ep
                ' A datagram counts only if it comes from exactly the device endpoint, address and
                ' port compared as text, and its first byte matches. Other datagrams are ignored,
                ' and listening continues until the loop's deadline.
                If MySock.ReceiveFrom(datatemp, epR) >= 1 And epR.ToString = ep.ToString AndAlso datatemp(0) = &H41 Then
                    nDataRx = True
                    If Log = True Then
                        LogMsg("Received UDP 41 from " & epR.ToString)
                    End If
                    Exit While
                End If
            End While
            If nDataRx = False Then
                mMyEx = New System.Exception("Timeout")
                If Log Then
                    LogMsg("UDP Timeout")
                End If
                Return False
            Else
                If Log = True Then
                    LogMsg("Sending 45 UPD message to " & mAddress.ToString)
                End If
                ' The second byte is sent only after a matching reply. The Finally closes the UDP
                ' socket on every path, including the early Returns.
                Data(0) = &H45
                MySock.SendTo(Data, 1, SocketFlags.None, ep)
            End If
            'After Finished the reset, close udp socket
        Catch ex As SocketException
            mMyEx = ex
            If Log = True Then
                LogMsg("SocketException " & ex.Message)
            End If
            Return False
        Catch ex As Exception
            mMyEx = ex
            If Log = True Then
                LogMsg("Exception " & ex.Message)
            End If
            Return False
        Finally
            CloseSocket()
        End Try
    End Function
#End Region
#Region "UFV"
    ''' <summary>
    ''' Works on the socket already in MySock, which must be connected first, for example via
    ''' OpenSocket and Connect or the Sock property. It never opens or closes that socket. It also
    ''' switches the socket back to blocking mode, which Connect had turned off.
    ''' </summary>
    Public Function MessageSendAndWaitTCP(ByVal strInv() As Byte, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
        MessageSendAndWaitTCP = False
        Dim n As Integer = 0
        While n <= mNumRetry
            MySock.Blocking = True
            Try
                While n <= mNumRetry
                    MySock.SendTimeout = 500
                    MySock.Send(strInv, strInv.Length, SocketFlags.None)
                    MySock.ReceiveTimeout = mTimeoutRisp
                    ' The first 3 bytes are read before the length is known. After that, the total
                    ' to read is byte 2 plus packetLenTCP. For example, 10 in byte 2 means 14
                    ' bytes in all. strRec is not enlarged here, so the caller's buffer must
                    ' already be large enough.
                    Dim dataRx As Integer = 3
                    Dim dataToRead As Integer = 0
                    Dim firstRead As Boolean = False
                    Dim rx(500) As Byte

                    Dim buffercounter As Integer = 0
                    Dim d As Date = Now
                    While (buffercounter < dataRx)
                        Try
                            ' Each Receive blocks for up to mTimeoutRisp and asks only for the
                            ' bytes still missing, so data belonging to a following frame is not
                            ' consumed.
                            dataToRead = MySock.Receive(rx, dataRx - buffercounter, SocketFlags.None)

                            For i As Integer = 0 To dataToRead - 1
                                strRec(i + buffercounter) = rx(i)
                            Next
                            buffercounter += dataToRead
                            If firstRead = False AndAlso buffercounter >= 3 Then
                                dataRx = strRec(2) + packetLenTCP
                                firstRead = True
                            End If
                            ' Exceeding the overall deadline is raised as an exception only to
                            ' leave the read loop. Whatever arrived is then checked against
                            ' dataRx.
                            If Now > d.AddMilliseconds(mTimeoutRisp) Then
                                Throw New System.Exception("Timeout")
                            End If
                        Catch ex As Exception
                            Exit While
                        End Try
                    End While
                    If buffercounter >= dataRx Then
                        DataRec = buffercounter
                        Return True
                    End If

                    n += 1 'così non faccio ripetute retransmission
                    ' A dropped connection ends the inner loop. The next outer pass then fails on
                    ' Send, is caught, and uses up another attempt.
                    If Not MySock.Connected Then
                        Exit While
                    End If
                End While
                mMyEx = New System.Exception("Timeout")
            Catch ex As Exception
                mMyEx = ex
                n += 1
            End Try
            Threading.Thread.Sleep(100)
        End While
    End Function
    ''' <summary>
    ''' Sends the bytes exactly as given, with no framing added. The socket must already be
    ''' connected.
    ''' </summary>
    Public Function SendMessage(ByVal strSend() As Byte) As Boolean
        ' Asseble the packet to send
        SendMessage = False
        Try
            MySock.SendTimeout = 500
            MySock.Send(strSend, strSend.Length, SocketFlags.None)
            Return True
        Catch ex As Exception
            mMyEx = ex
            Return False
        End Try
    End Function
    ''' <summary>
    ''' With byteRis greater than 0, exactly that many bytes are read, and strRec must already be
    ''' large enough. With byteRis 0, a 4-byte header is read first. The total length is then byte 2
    ''' plus byte 3 times 256 (low byte first) plus packetLenTCP. For example, 10 and 01 give 16 +
    ''' 256 + 4 = 276.
    ''' </summary>
    Public Function RecieveMessage(ByVal byteRis As Integer, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
        RecieveMessage = False
        Try
            MySock.ReceiveTimeout = mTimeoutRisp
            Dim dataRx As Integer = byteRis
            Dim dataToRead As Integer = 0
            Dim firstRead As Boolean = False
            Dim rx(1200) As Byte

            Dim buffercounter As Integer = 0
            'conta quanti byte sono arrivati
            Dim flagget4 As Boolean = False
            If dataRx = 0 Then
                dataRx = 4
                flagget4 = True
            End If
            Dim d As Date = Now

            While (buffercounter < dataRx)
                Try
                    ' Each Receive asks for at most the missing count, capped at rx's 1201 bytes.
                    ' Larger replies are therefore collected over several passes.
                    dataToRead = MySock.Receive(rx, Math.Min(dataRx - buffercounter, rx.Length), SocketFlags.None)

                    For i As Integer = 0 To dataToRead - 1
                        strRec(i + buffercounter) = rx(i)
                    Next
                    buffercounter += dataToRead
                    If flagget4 AndAlso firstRead = False AndAlso buffercounter >= 4 Then
                        'non sò quanto sono lunghi gli streaming file ufv
                        dataRx = CInt(strRec(2) + strRec(3) * 256 + packetLenTCP)
                        ' strRec is passed ByRef, so growing it here gives the caller the larger
                        ' buffer. Bytes already read are kept by Preserve.
                        If strRec.Length < dataRx Then
                            ReDim Preserve strRec(dataRx - 1)
                        End If
                        firstRead = True
                    End If
                    ' A peer that closes the connection makes Receive return 0 repeatedly. The
                    ' loop then ends only through this deadline check, and mMyEx becomes
                    ' "Timeout".
                    If Now > d.AddMilliseconds(mTimeoutRisp) Then
                        Throw New System.Exception("Timeout")
                    End If
                Catch ex As Exception
                    mMyEx = ex
                    Exit While
                End Try
            End While
            If Log Then
                If buffercounter > 0 Then
                    Dim s As String = "RX: "
                    For i As Integer = 0 To buffercounter - 1
                        s &= "[" & strRec(i).ToString("X") & "]"
                    Next
                    LogMsg(s)
                Else
                    LogMsg("RX: no data")
                End If

            End If
            ' An incomplete reply falls through and returns False. The last caught exception stays
            ' in mMyEx.
            If buffercounter >= dataRx Then
                DataRec = buffercounter
                Return True
            End If
            If Log Then
                If buffercounter > 0 Then
                    Dim s As String = "RX: "
                    For i As Integer = 0 To buffercounter - 1
                        s &= "[" & strRec(i).ToString("X") & "]"
                    Next
                    LogMsg(s)
                Else
                    LogMsg("RX: no data")
                End If

            End If
        Catch ex As Exception
            mMyEx = ex
            Return False
        End Try
    End Function

#End Region
End Class
End Namespace
