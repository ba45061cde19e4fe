' Exchanges framed request/reply messages with devices over a serial port, a TCP client
' (I_NETSCAN1) or an external driver, and, when the node is also a server, answers unsolicited
' serial frames. NetRequest configures the chosen transport from the command, then calls
' PicCommand, which builds an STX…ETX frame with XOR checksums, sends it and validates the
' acknowledged reply; serial failures are retried until the retry count or cancellation. For
' incoming traffic, DataReceived feeds AppendDataReceived, which buffers bytes, extracts embedded
' frames with ControllaMessaggiAnnidati and checks each with ProcessaMessaggi. PicCommand clears
' ReceiveAsynch while it runs so DataReceived leaves the port's bytes to it.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Globals.GlobalFunctions
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Globals
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Tasks
Imports CALRAVEL.Modes
Imports CALRAVEL.Net
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Calcara
Imports System.IO.Ports
Imports System.Threading

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers

    ''' <summary>
    ''' Overrides six members of Driver (NetRequest, Connect, Disconnect, Init, Terminate,
    ''' IsAlsoServerSetChange) and works on its inherited state: _config, _parent, _errNumber,
    ''' _errDescr, ExtDriver, _isAlsoServer and Log. PicCommand is public but expects the transport,
    ''' the timeouts and STX/ETX to have been prepared the way NetRequest prepares them.
    ''' </summary>
    Public Class DriverSM1W
        Inherits Driver


        ''' <summary>
        ''' Frame delimiters, reassigned before use by NetRequest, DataReceived and
        ''' AppendDataReceived: &amp;HF/&amp;HF0 for COM_EL and COM_USBEL, &amp;H1D/&amp;H3 for the
        ''' other port types. Values passed to the constructor therefore last only until the first
        ''' of those calls.
        ''' </summary>
        Private STX As Byte
        Private ETX As Byte
        ''' <summary>
        ''' ACK and NAK are two-byte status pairs that replies and incoming frames are compared
        ''' against; in non-EL frames the pair arrives in reverse order, so those comparisons test
        ''' element 1 against the first received byte. ACKPC is the pair written into the
        ''' acknowledgement that DataReceived sends back.
        ''' </summary>
        Private ACK() As Byte = {&H0, &HC8}
        Private NAK() As Byte = {&H0, &HC9}
        Private ACKPC() As Byte = {&H0, &HCA}
        ''' <summary>
        ''' _serial is created in Init for every port type except I_NETSCAN1, or passed to the
        ''' second constructor; MyTcp is created on the first I_NETSCAN1 request when none was
        ''' supplied.
        ''' </summary>
        Private _serial As SerialPort
        Private _conf As String = ""
        Private MyTcp As TCP
        ''' <summary>
        ''' Enforces the BetweenRequestsMsecs gap: NetRequest restarts it after each successful
        ''' exchange and busy-waits on its Timeout before the next exchange.
        ''' </summary>
        Private _tmrBetweenRequests As New TimerTimeout
        ''' <summary>
        ''' _portInitialized is cleared by every Disconnect, so the next Connect reapplies the port
        ''' settings from _config; _connected follows the outcome of the last Connect or Disconnect.
        ''' </summary>
        Private _connected As Boolean = False
        Private _portInitialized As Boolean = False


        ''' <summary>
        ''' Last timeouts taken from a command's protocol config. _readTimeout is also the silence
        ''' gap after which AppendDataReceived drops a partly received frame, and _writeTimeout is
        ''' applied to the port before DataReceived writes an acknowledgement.
        ''' </summary>
        Private _writeTimeout As Integer = 5000
        Private _readTimeout As Integer = 5000
        ''' <summary>
        ''' False only while PicCommand runs; DataReceived tests it first and does nothing while it
        ''' is False, so the bytes stay in the port for PicCommand's ReadByte loop.
        ''' </summary>
        Private ReceiveAsynch As Boolean = True
        ''' <summary>
        ''' While False, frames found nested inside the receive buffer are processed as server
        ''' messages instead of being discarded; nothing in this class sets it to True.
        ''' </summary>
        Private SCARTA_MESSAGGI_ANNIDATI As Boolean = False
        ''' <summary>
        ''' _isUSB lets Connect and Disconnect tolerate a port name that is not in the system list;
        ''' Init sets it from the port description or, when the port is not listed, from the value
        ''' saved in the parent's settings.
        ''' </summary>
        Private _isUSB As Boolean = False
        Private _portFound As Boolean = False
        ''' <summary>
        ''' Threshold that NetRequest compares with its polling statistic to decide whether the TCP
        ''' connection is kept open.
        ''' </summary>
        Private SOGLIA_CONNESSIONE_APERTA As Integer = 5
        Private mReceiving As Boolean = False


        Private mMutex As New Threading.Mutex
        ''' <summary>
        ''' Accumulates unsolicited serial bytes across DataReceived events. It has 1001 slots (0 To
        ''' 1000), and AppendDataReceived resets the counter whenever a chunk would take it past
        ''' 999. BufferDataReceivedCounter is the number of valid bytes, and LastDataReceivedDate is
        ''' the arrival time of the previous chunk.
        ''' </summary>
        Private BufferDataReceived As Byte() = New Byte(0 To 1000) {}
        Private BufferDataReceivedCounter As Integer = 0
        Private LastDataReceivedDate As DateTime = Now

        ''' <summary>
        ''' Parameterless form for a driver that is configured afterwards by Init.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Takes an existing port and TCP client plus initial delimiters; no port is opened here.
        ''' </summary>
        Public Sub New(_ser As SerialPort, _tcp As TCP, _stx As Byte, _etx As Byte, _conf As NetConfig)
            _serial = _ser
            MyTcp = _tcp
            STX = _stx
            ETX = _etx
            ' Inside this constructor _conf names the NetConfig parameter, which shadows the
            ' String field of the same name, so this line sets the inherited _config and leaves
            ' the field untouched.
            _config = _conf
        End Sub

        ''' <summary>
        ''' Prepares the transport for the command's variable, sends cmd.Args(0) with optional data,
        ''' and returns the reply in cmd.RtnArgs. Failures are thrown as CALRAVELException. In
        ''' simulation nothing is sent and RtnArgs is not touched.
        ''' </summary>
        Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)

            Dim cmd As CALRAVEL.Tasks.TaskCommand = Nothing
            Dim address As Byte
            Dim command(1) As Byte

            Dim ReceivedData() As Byte = Nothing
            Dim counter As Integer = 0

            If _config.Simulating Then
                Exit Sub
            End If

            cmd = args.Command
            Dim DeviceModel As String = cmd.Device.DeviceModel
            ' RtnArgs is emptied before anything can fail, so a thrown failure leaves it empty; it
            ' gains exactly one element, the reply data, only when the exchange succeeds.
            cmd.RtnArgs.Clear()
            ' The default target is the variable's device address; cmd.Args(2), when present,
            ' replaces it further down, and PicCommand checks the reply against whichever value is
            ' passed.
            address = cmd.Var.Address.DeviceAddress
            Dim cfgTimeout As ProtocolConfigTimeouts = cmd.ProtocolConfig.Timeouts

            ' Keeping these fields in step matters outside this method: AppendDataReceived uses
            ' _readTimeout as its frame-gap limit, and DataReceived applies _writeTimeout before
            ' acknowledging.
            If _readTimeout <> cfgTimeout.ReadTimeoutMsecs Then 'Se il protocol config è differente devo cambiare la sua definizione sulle risorse 
                _readTimeout = cfgTimeout.ReadTimeoutMsecs
            End If
            If (_writeTimeout <> cfgTimeout.WriteTimeoutMsecs) Then 'Se il protocol config è differente devo cambiare la sua definizione sulle risorse 
                _writeTimeout = cfgTimeout.WriteTimeoutMsecs
            End If
            If ExtDriver Is Nothing Then
                ' Transport choice: with no ExtDriver, I_NETSCAN1 uses the TCP client and every
                ' other port type uses the SerialPort. With ExtDriver set, it is used whatever the
                ' port type.
                If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    ' The TCP client is built only once, so the keep-open decision below is taken
                    ' from the polled variables of the device in the first I_NETSCAN1 request
                    ' only.
                    If MyTcp Is Nothing Then
                        MyTcp = New TCP
                        Dim numero, TempoTot As Integer
                        numero = 0
                        TempoTot = 0
                        Dim _dev As Device = cmd.Var.Parent
                        ' Counts the device's polled variables and sums their intervals. Example:
                        ' two polled variables with intervals 4 and 6 give TempoTot 10 and
                        ' tempomedio 5; 5 / 2 = 2.5 is below the threshold of 5, so the connection
                        ' is kept open. With no polled variable the flag is left as the TCP class
                        ' sets it.
                        For Each dv As CALRAVEL.Vars.Var In _dev.Vars
                            If dv.VarMon = CALRAVEL.Vars.VAR_MON.VM_POLL Then
                                numero += 1
                                TempoTot += dv.Interval
                            End If
                        Next
                        If numero > 0 Then
                            Dim tempomedio As Double = TempoTot / numero
                            If tempomedio / numero < SOGLIA_CONNESSIONE_APERTA Then
                                MyTcp.KeepConnectionOpen = True
                                If Log Then
                                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", "MyTcp.KeepConnectionOpen = True")
                                End If
                            End If
                        End If
                    End If
                    ' Port.Address is split as host:port. An address without a colon makes pos(1)
                    ' throw IndexOutOfRangeException, which leaves NetRequest as is rather than as
                    ' a CALRAVELException. The port part is passed on as a string.
                    Dim pos() As String = cmd.Var.Address.NetConfig.Port.Address.Split(":".ToCharArray)
                    Dim hostname As String = pos(0)
                    Dim port As String = pos(1)
                    Dim hostAddress As System.Net.IPAddress = Nothing
                    Dim stringtolog As String
                    If Log Then
                        stringtolog = Now.ToString("dd/MM/yy HH:mm:ss") & ": Connecting with " & hostname & vbCrLf
                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stringtolog)
                    End If
                    ' A literal IP address is used as it is. Otherwise DNS is queried and the
                    ' first returned address is taken, whatever its address family. A lookup
                    ' exception and an empty address list both end as CALRAVEL_ERR_HOST_NOT_FOUND.
                    If Not System.Net.IPAddress.TryParse(hostname, hostAddress) Then
                        Try
                            Dim addresses As System.Net.IPHostEntry
                            addresses = System.Net.Dns.GetHostEntry(hostname)
                            If addresses.AddressList.Length > 0 Then
                                hostAddress = addresses.AddressList(0)
                            End If
                        Catch ex As Exception
                            If Log Then
                                stringtolog = "Errore resolving " & hostname & ": " & ex.Message & vbCrLf
                                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stringtolog)
                            End If
                            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_HOST_NOT_FOUND, ex.Message)
                        End Try
                    End If
                    If hostAddress Is Nothing Then
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_HOST_NOT_FOUND, $"HostName {hostname} cannot be resolved")
                    End If
                    MyTcp.Address = hostAddress
                    MyTcp.Port = port
                    ' The TCP transport always uses the &H1D/&H3 delimiters, and the client gets
                    ' the same values. The connect timeout reuses the read timeout, and the
                    ' client's own NumRetry takes over retrying from the loop used for serial
                    ' ports.
                    STX = &H1D
                    ETX = &H3
                    MyTcp.STX = STX
                    MyTcp.ETX = ETX
                    MyTcp.TimeoutRisp = cfgTimeout.ReadTimeoutMsecs
                    MyTcp.TimeoutConn = cfgTimeout.ReadTimeoutMsecs
                    MyTcp.WriteCompleteMsecs = cfgTimeout.WriteCompleteMsecs
                    MyTcp.NumRetry = cfgTimeout.Retry

                Else
                    ' The variable's own NetConfig may describe other port settings than the
                    ' driver's current ones. Any difference in settings string, RTS, DTR or port
                    ' type closes the port, copies the new values into both _config and the
                    ' SerialPort, and reopens it through Connect.
                    Dim net As NetConfig = cmd.Var.Address.NetConfig
                    If (net.Port.Settings <> _config.Port.Settings) Or (net.Port.RTSEnabled <> _config.Port.RTSEnabled) Or (net.Port.DTREnabled <> _config.Port.DTREnabled) Or (net.Port.Type <> _config.Port.Type) Then
                        Disconnect()
                        System.Threading.Thread.Sleep(100)
                        ' _config.Port.Settings is stored as cfg.ToString, so the comparison above
                        ' sees the string in the form COMMSettings produces, not the form the
                        ' variable's config holds.
                        Dim cfg As COMMSettings = New COMMSettings(net.Port.Settings)
                        _config.Port.Settings = cfg.ToString
                        _serial.BaudRate = cfg.BaudRate
                        _serial.Parity = cfg.Parity
                        _serial.DataBits = cfg.DataBits
                        _serial.StopBits = cfg.StopBits
                        _serial.Handshake = Handshake.None
                        _config.Port.DTREnabled = net.Port.DTREnabled
                        _serial.DtrEnable = net.Port.DTREnabled
                        _config.Port.RTSEnabled = net.Port.RTSEnabled
                        _serial.RtsEnable = net.Port.RTSEnabled
                        _config.Port.Type = net.Port.Type
                        System.Threading.Thread.Sleep(100)
                        Connect()
                    End If

                    ' Delimiters are chosen from the port type that is current after any
                    ' reconfiguration above, which is why this step comes after it.
                    If _config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL Then
                        STX = &HF
                        ETX = &HF0
                    Else
                        STX = &H1D
                        ETX = &H3
                    End If

                    ' Applied on every request because different variables can carry different
                    ' protocol configs. PicCommand's ReadByte loop depends on ReadTimeout to raise
                    ' TimeoutException when the line goes quiet.
                    _serial.ReadTimeout = cfgTimeout.ReadTimeoutMsecs
                    _serial.WriteTimeout = cfgTimeout.WriteTimeoutMsecs

                End If
            Else 'Gestisco l'oggeto ExtDriver
                ' The ExtDriver path resolves host:port the same way as the TCP path, forces the
                ' &H1D/&H3 delimiters and passes the timeouts. It sets no delimiters on ExtDriver
                ' itself and makes no keep-open decision.
                Dim pos() As String = cmd.Var.Address.NetConfig.Port.Address.Split(":".ToCharArray)
                Dim hostname As String = pos(0)
                Dim port As String = pos(1)
                Dim hostAddress As System.Net.IPAddress = Nothing
                Dim stringtolog As String
                If Log Then
                    stringtolog = Now.ToString("dd/MM/yy HH:mm:ss") & ": Connecting with " & hostname & vbCrLf
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stringtolog)
                End If
                If Not System.Net.IPAddress.TryParse(hostname, hostAddress) Then
                    Try
                        Dim addresses As System.Net.IPHostEntry
                        addresses = System.Net.Dns.GetHostEntry(hostname)
                        If addresses.AddressList.Length > 0 Then
                            hostAddress = addresses.AddressList(0)
                        End If
                    Catch ex As Exception
                        If Log Then
                            stringtolog = "Errore resolving " & hostname & ": " & ex.Message & vbCrLf
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stringtolog)
                        End If
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_HOST_NOT_FOUND, ex.Message)
                    End Try
                End If
                If hostAddress Is Nothing Then
                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_HOST_NOT_FOUND, $"HostName {hostname} cannot be resolved")
                End If
                ExtDriver.Address = hostAddress
                ExtDriver.Port = port
                STX = &H1D
                ETX = &H3
                ExtDriver.TimeoutRisp = cfgTimeout.ReadTimeoutMsecs
                ExtDriver.TimeoutConn = cfgTimeout.ReadTimeoutMsecs
                ExtDriver.WriteCompleteMsecs = cfgTimeout.WriteCompleteMsecs
                ExtDriver.NumRetry = cfgTimeout.Retry
            End If

            ' Args layout: Args(0) holds the two command bytes, Args(1) optional payload bytes
            ' (Nothing means none), Args(2) an address override, and any fourth element turns the
            ' request into a driver reset.
            command = cmd.Args(0)
            Dim data2() As Byte = Nothing
            If cmd.Args.Count > 1 AndAlso cmd.Args(1) IsNot Nothing Then
                data2 = cmd.Args(1)
            End If

            If cmd.Args.Count > 2 Then
                address = cmd.Args(2)
            End If

            ' The reset path runs ResetD9040 and clears _errNumber, then returns without adding to
            ' RtnArgs and without restarting the between-requests timer. An exception from the
            ' reset reaches the caller unchanged.
            If cmd.Args.Count > 3 Then 'RESET Driver


                ResetD9040()
                _errNumber = 0
                Exit Sub
            End If

            ' Busy-waits in 1 ms sleeps until the gap started after the previous successful
            ' exchange has elapsed.
            While Not _tmrBetweenRequests.Timeout
                System.Threading.Thread.Sleep(1)
            End While
            ' TCP and ExtDriver get a single attempt here because their own NumRetry was set
            ' above. Any error code is thrown as a CALRAVELException carrying the code and text
            ' that PicCommand left.
            If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Or Not ExtDriver Is Nothing Then
                _errNumber = PicCommand(cfgTimeout, address, command, data2, ReceivedData, DeviceModel)
                If (_errNumber <> CALRAVEL_ERR.CALRAVEL_ERR_NO_ERROR) Then
                    Throw New CALRAVELException(_errNumber, _errDescr)
                End If
            Else
                ' Serial retries: the loop allows Retry + 1 attempts, so Retry 3 means up to four
                ' calls before the last error is thrown. Between attempts the cancel handle is
                ' polled with a zero wait, and if it is set after a failed attempt the loop ends
                ' with the error still pending.
                Do
                    _errNumber = PicCommand(cfgTimeout, address, command, data2, ReceivedData, DeviceModel)
                    If _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_NO_ERROR Then Exit Do
                    counter += 1
                    If counter > cfgTimeout.Retry Then
                        Throw New CALRAVELException(_errNumber, _errDescr)
                    End If
                Loop While Not cmd.Cancel.WaitOne(0, False)
                ' Reaching this point with an error means cancellation stopped the retries, so the
                ' error is replaced by OPERATION_CANCELED. A success never becomes a cancel,
                ' because Exit Do leaves the loop with NO_ERROR.
                If _errNumber <> CALRAVEL_ERR.CALRAVEL_ERR_NO_ERROR Then
                    _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_CANCELED
                    _errDescr = CALRAVELException.ErrCodeMessage(CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_CANCELED)
                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_CANCELED)
                End If
            End If

            ' The gap timer starts only after success; a thrown failure skips this line, so the
            ' next request does not wait for a gap.
            cmd.RtnArgs.Add(ReceivedData)
            _tmrBetweenRequests.Start(cfgTimeout.BetweenRequestsMsecs)
        End Sub

        ''' <summary>
        ''' Sends one framed command and validates the reply. Failure is reported through the return
        ''' code and _errDescr rather than thrown; any exception becomes CALRAVEL_ERR_RECEIVE_ERR.
        ''' ReceivedData is assigned only when the reply carries data.
        ''' </summary>
        Public Function PicCommand(tm As ProtocolConfigTimeouts, address As Integer, ByRef command() As Byte, ByRef data() As Byte, ByRef ReceivedData() As Byte, DeviceModel As String) As CALRAVEL_ERR
            Dim CorrectResponse As Boolean
            Dim buffercounter As Short
            Dim Nrxdos As Short
            Dim arch() As Byte, trasm() As Byte
            Dim resp() As Byte, resp1() As Byte
            Dim indx As Integer, ndata As Short
            Dim risp() As Byte, crc1, crc2, resp2() As Byte
            Dim lrisp, numdati As Byte
            ' _errDescr is emptied on entry so a successful exchange leaves it empty. NetRequest
            ' overwrites _errNumber with the returned code.
            _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_ABORTED : _errDescr = String.Empty
            ' Cleared for the whole exchange and restored in Finally on every exit path, including
            ' the early Returns and the outer Catch.
            ReceiveAsynch = False
            Try
                ' For serial port types other than COM_EL and COM_USBEL, RTS is raised before
                ' sending and dropped after the write-complete wait. The EL types and the TCP and
                ' ExtDriver transports leave RTS alone.
                If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                    If Not (_config.Port.Type = PORT_TYPE.I_NETSCAN1 Or Not ExtDriver Is Nothing) Then
                        _serial.RtsEnable = True
                    End If
                End If
                ' CByte throws OverflowException for a payload longer than 255 bytes; the outer
                ' Catch turns that into CALRAVEL_ERR_RECEIVE_ERR with a message starting
                ' "PICCMD:".
                If data Is Nothing Then ndata = 0 Else ndata = CByte(data.Length)
                ' EL frame: STX, payload length, command(1), command(0), payload, XOR of bytes 1
                ' to 3+ndata, ETX, so its length is 6 + ndata. Example: two payload bytes give
                ' eight bytes, with the checksum over indices 1..5 at index 6 and ETX at index 7.
                ' A reply is complete at 6 plus its length byte, hence buffercounter 6.
                If (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                    Nrxdos = 256 : buffercounter = 6
                    ReDim trasm(buffercounter + ndata - 1)
                    trasm(0) = STX
                    trasm(1) = CByte(ndata)
                    trasm(3) = command(0)
                    trasm(2) = command(1)
                    For indx = 0 To ndata - 1
                        trasm(4 + indx) = data(indx)
                    Next
                    trasm(4 + ndata) = bcc(trasm, 1, 3 + ndata)
                    trasm(5 + ndata) = ETX
                Else
                    ' Non-EL frames nest an inner block [ndata, command(1), command(0), payload,
                    ' XOR of inner bytes 0..2+ndata] inside [STX, inner length, address, inner
                    ' block, XOR of bytes 1..inner length+2, ETX]. Example: no payload gives a
                    ' 4-byte inner block and a 9-byte frame, which is buffercounter 5 plus the
                    ' length byte 4; the reader uses that sum to know when a reply is complete.
                    Nrxdos = 255
                    buffercounter = 5
                    ReDim resp(3 + ndata)
                    resp(0) = CByte(ndata)
                    resp(1) = command(1)
                    resp(2) = command(0)
                    For indx = 0 To ndata - 1
                        resp(3 + indx) = data(indx)
                    Next
                    resp(3 + ndata) = bcc(resp, 0, 2 + ndata)
                    ReDim trasm(resp.Length + 3 + 1)
                    trasm(0) = STX
                    trasm(1) = CByte(resp.Length)
                    trasm(2) = CByte(address)
                    For indx = 0 To resp.Length - 1
                        trasm(3 + indx) = resp(indx)
                    Next
                    trasm(resp.Length + 3) = bcc(trasm, 1, resp.Length + 2)
                    trasm(resp.Length + 3 + 1) = ETX
                End If

                ' Receive buffer of 256 bytes for non-EL frames and 257 for EL frames, shared by
                ' all three transports.
                ReDim arch(Nrxdos)

                ' Only the serial transport writes here. Bytes pending in either direction are
                ' discarded first, so leftovers from an earlier exchange cannot be read as this
                ' reply.
                If Not (_config.Port.Type = PORT_TYPE.I_NETSCAN1 Or Not ExtDriver Is Nothing) Then
                    _serial.DiscardOutBuffer()
                    Threading.Thread.Sleep(1)
                    _serial.DiscardInBuffer()
                    Threading.Thread.Sleep(1)
                    _serial.Write(trasm, 0, trasm.Length)
                    CorrectResponse = False
                    Threading.Thread.Sleep(tm.WriteCompleteMsecs)  'scrittura completata è un certo tempo associabile al tempo di trasmissione 
                End If
                If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                    If Not (_config.Port.Type = PORT_TYPE.I_NETSCAN1 Or Not ExtDriver Is Nothing) Then
                        ' DM_EASYLINK is the one device model that keeps RTS raised after the
                        ' write.
                        If Not DeviceModel = DEVICE_MODEL_SM1W.DM_EASYLINK.ToString Then
                            _serial.RtsEnable = False
                        End If
                    End If
                End If
                ' Log lines go to a file in the assembly folder named after the parent's address,
                ' with "à" replaced by "_" and ":" by "-", or to Log.txt when there is no parent.
                ' Bytes are written as hex inside brackets.
                If Log Then
                    Dim stringtolog As String = Now.ToString("dd/MM/yy HH:mm:ss") & " TX: "
                    For i1 As Integer = 0 To trasm.Length - 1
                        stringtolog &= "[" & trasm(i1).ToString("X") & "]"
                    Next
                    stringtolog &= vbCrLf
                    Dim nomefile As String = "Log.txt"
                    If Not _parent Is Nothing Then
                        nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                    End If
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                End If
                ' indx counts the bytes of the reply in arch for every transport; the TCP and
                ' ExtDriver paths take it from buffercTCP.
                indx = 0
                If ExtDriver Is Nothing Then
                    ' The TCP client sends the frame and fills arch and buffercTCP with the reply.
                    ' When it returns False, the message of its MyEx exception becomes the error
                    ' text.
                    If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                        Dim buffercTCP As Integer = 0
                        If Not MyTcp.MessageSendAndWait(trasm, arch, buffercTCP) Then
                            If Log Then
                                Dim stringtolog As String = "Errore " & MyTcp.MyEx.Message & ". buffercounter=" & buffercTCP
                                stringtolog = stringtolog & vbCrLf
                                Dim nomefile As String = "Log.txt"
                                If Not _parent Is Nothing Then
                                    nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                End If
                                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                            End If
                            _errDescr = MyTcp.MyEx.Message
                            Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR
                        End If
                        indx = buffercTCP
                    Else
                        ' Serial read loop: reads one byte per pass, and the overall deadline is
                        ' measured from StartTimeout, taken after the write and its wait, not per
                        ' byte.
                        Dim StartTimeout As DateTime = Now
                        Do
                            Try
                                If Log Then
                                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", "buffercounter: " & indx.ToString)
                                End If
                                arch(indx) = CByte(_serial.ReadByte)
                                indx += 1
                                ' Resynchronises on the first byte: anything that is not STX at
                                ' index 0 is overwritten by the next byte, so noise ahead of the
                                ' reply is skipped.
                                If indx = 1 Then
                                    If arch(0) <> STX Then indx = 0
                                End If
                                ' A frame is complete when its byte count equals buffercounter
                                ' plus the length byte at index 1, for example 5 + 4 = 9 for a
                                ' non-EL reply with no payload. A complete frame whose last byte
                                ' is not ETX restarts collection from index 0.
                                If (indx > 2) AndAlso (indx = buffercounter + arch(1)) Then
                                    If arch(indx - 1) = ETX Then
                                        ' As a server, other devices' frames can arrive around the
                                        ' reply. Called with the target address,
                                        ' ControllaMessaggiAnnidati moves a valid embedded frame
                                        ' from that address to the start of arch and shortens
                                        ' indx, and the frame is accepted only if byte 2 then
                                        ' equals the address; otherwise collection starts over.
                                        If _isAlsoServer Then
                                            'Potrei  controllare se è un messaggio annidato
                                            ControllaMessaggiAnnidati(address, indx, arch, buffercounter)
                                            ' message in a netscan1 network
                                            If (indx > 2) AndAlso (arch(2) = address) Then
                                                CorrectResponse = True
                                            Else
                                                indx = 0
                                            End If

                                        Else
                                            CorrectResponse = True
                                        End If

                                    Else
                                        indx = 0
                                    End If
                                End If
                                ' Checked after every byte and after every exception, so a device
                                ' that keeps sending bytes without forming a valid frame still
                                ' ends the call once ReadTimeoutMsecs has passed.
                                If StartTimeout.AddMilliseconds(tm.ReadTimeoutMsecs) < Now Then
                                    _errDescr = "Errore di timeout"
                                    If Log Then
                                        Dim stringtolog As String = "Errore di timeout. buffercounter=" & indx
                                        stringtolog = stringtolog & vbCrLf
                                        Dim nomefile As String = "Log.txt"
                                        If Not _parent Is Nothing Then
                                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                        End If
                                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                                    End If
                                    Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR
                                End If

                            Catch ex As Exception
                                ' ReadByte throws TimeoutException when no byte arrives within the
                                ' port's ReadTimeout. A frame that is already complete is accepted
                                ' then; otherwise the call fails at once, without waiting for the
                                ' overall deadline. Any other exception falls through to the
                                ' deadline check, and reading goes on.
                                If TypeOf ex Is TimeoutException Then
                                    If (indx > 2) AndAlso (indx = buffercounter + arch(1)) AndAlso (arch(0) = STX) AndAlso (arch(indx - 1) = ETX) Then
                                        If _isAlsoServer Then
                                            'Potrei  controllare se è un messaggio annidato
                                            ControllaMessaggiAnnidati(address, indx, arch, buffercounter)
                                            ' message in a netscan1 network
                                            If (indx > 2) AndAlso (arch(2) = address) Then

                                                ' Exit Try leaves only the Try block; the Loop While
                                                ' test then sees CorrectResponse True and ends the
                                                ' loop.
                                                CorrectResponse = True
                                                Exit Try
                                            Else
                                                _errDescr = "Errore di timeout"
                                                If Log Then
                                                    Dim stringtolog As String = "Errore di TimeoutException. buffercounter=" & indx
                                                    stringtolog = stringtolog & vbCrLf
                                                    Dim nomefile As String = "Log.txt"
                                                    If Not _parent Is Nothing Then
                                                        nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                                    End If
                                                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                                                End If
                                                Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR

                                            End If
                                        Else
                                            CorrectResponse = True
                                            Exit Try
                                        End If


                                    Else
                                        _errDescr = "Errore di timeout"
                                        If Log Then
                                            Dim stringtolog As String = "Errore di timeout. buffercounter=" & indx
                                            stringtolog = stringtolog & vbCrLf
                                            Dim nomefile As String = "Log.txt"
                                            If Not _parent Is Nothing Then
                                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                            End If
                                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                                        End If
                                        Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR
                                    End If
                                End If
                                If StartTimeout.AddMilliseconds(tm.ReadTimeoutMsecs) < Now Then
                                    _errDescr = "Errore di timeout"
                                    If Log Then
                                        Dim stringtolog As String = "Errore di timeout. buffercounter=" & indx
                                        stringtolog = stringtolog & vbCrLf
                                        Dim nomefile As String = "Log.txt"
                                        If Not _parent Is Nothing Then
                                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                        End If
                                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                                    End If
                                    Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR
                                End If
                            End Try
                        Loop While Not CorrectResponse
                    End If
                Else 'Gestisco l'oggeto ExtDriver
                    ' Same contract as the TCP client: it sends, fills arch and the byte count,
                    ' and on False supplies the error text through MyEx.
                    Dim buffercTCP As Integer = 0
                    If Not ExtDriver.MessageSendAndWait(trasm, arch, buffercTCP) Then
                        If Log Then
                            Dim stringtolog As String = "Errore " & ExtDriver.MyEx.Message & ". buffercounter=" & buffercTCP
                            stringtolog = stringtolog & vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stringtolog)
                        End If
                        _errDescr = ExtDriver.MyEx.Message
                        Return CALRAVEL_ERR.CALRAVEL_ERR_SEND_RECEIVE_ERR
                    End If
                    indx = buffercTCP
                End If


                If Log Then
                    Dim DataString As New Text.StringBuilder
                    DataString.Append(Now.ToString("dd/MM/yy HH:mm:ss")) : DataString.Append(" RX: ")
                    For i1 As Integer = 0 To indx - 1
                        DataString.Append("[") : DataString.Append(arch(i1).ToString("X")) : DataString.Append("]")
                    Next
                    DataString.Append(vbCrLf)
                    Dim nomefile As String = "Log.txt"
                    If Not _parent Is Nothing Then
                        nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                    End If
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, DataString.ToString)
                End If


                ' From here on, validation is shared by all transports and works only on arch and
                ' indx.
                If arch(0) <> STX Then
                    If Log Then
                        Dim stg As String
                        stg = "Il messaggio non comincia con STX" & vbCrLf
                        Dim nomefile As String = "Log.txt"
                        If Not _parent Is Nothing Then
                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                        End If
                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                    End If
                    _errDescr = "Errore di ricezione"
                    Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                End If
                ' An indx of 0, for example a TCP byte count of 0, makes arch(indx - 1) throw; the
                ' outer Catch then reports CALRAVEL_ERR_RECEIVE_ERR.
                If arch(indx - 1) <> ETX Then
                    If Log Then
                        Dim stg As String
                        stg = "Il messaggio non finisce con ETX" & vbCrLf
                        Dim nomefile As String = "Log.txt"
                        If Not _parent Is Nothing Then
                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                        End If
                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                    End If
                    _errDescr = "Errore di ricezione"
                    Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                End If

                ' The reply address is compared with the address passed in, which NetRequest may
                ' have replaced with cmd.Args(2). EL replies carry no address byte.
                If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) AndAlso arch(2) <> address Then
                    If Log Then
                        Dim stg As String
                        stg = "L'indirizzo non corrisponde a quello di trasmissione" & vbCrLf
                        Dim nomefile As String = "Log.txt"
                        If Not _parent Is Nothing Then
                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                        End If
                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                    End If
                    _errDescr = "Errore indirizzo"
                    Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                End If

                ReDim resp2(1)
                ' EL reply: STX, data count, status pair at 2 and 3, data, XOR over bytes
                ' 1..3+count, ETX. The status must equal ACK in stored order, and the data bytes
                ' start at index 4. Example: count 2 puts the checksum at index 6 over bytes 1..5.
                If (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                    resp2(0) = arch(2)
                    resp2(1) = arch(3)
                    numdati = arch(1)
                    If arch(4 + numdati) <> bcc(arch, 1, numdati + 3) Then
                        _errDescr = "Errore di ricezione"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If
                    If resp2(0) <> ACK(0) OrElse resp2(1) <> ACK(1) Then
                        _errDescr = "Errore di ricezione"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If
                    If numdati > 0 Then
                        ReDim ReceivedData(numdati - 1)
                        For indx = 0 To numdati - 1
                            ReceivedData(indx) = arch(4 + indx)
                        Next
                    End If
                Else
                    ' Non-EL reply: the outer checksum at 3 + length covers bytes 1..length+2.
                    ' resp1 then copies the inner block, which starts at index 3.
                    Dim numdati2 As Byte = 0
                    numdati2 = arch(1)

                    If (arch(numdati2 + 3) <> bcc(arch, 1, numdati2 + 2)) Then
                        If Log Then
                            Dim stg As String = "Errore CRC485" & vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                        _errDescr = "Errore di ricezione"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If
                    ReDim resp1(numdati2 - 1)
                    For indx = 0 To numdati2 - 1
                        resp1(indx) = arch(indx + 3)
                    Next

                    ' Within the inner block, byte 0 is the data count and bytes 1 and 2 are the
                    ' status pair in reverse order. So resp1(2) must equal ACK(1) and resp1(1)
                    ' must equal ACK(0).
                    resp2(0) = resp1(2)
                    resp2(1) = resp1(1)
                    If Not ((resp2(0) = ACK(1)) And (resp2(1) = ACK(0))) Then
                        If Log Then
                            Dim stg As String = "Errore ACK0 ACK1" & vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                        _errDescr = "Errore di ricezione ACK0 ACK1"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If

                    ' The inner checksum sits right after the data at 3 + lrisp and covers bytes
                    ' 0..lrisp+2; the data bytes start at resp1(3). Example: two data bytes give
                    ' lrisp 2, an inner block of 6 bytes, an outer length byte of 6 and an 11-byte
                    ' frame.
                    lrisp = resp1(0)

                    crc2 = resp1(3 + lrisp)
                    crc1 = bcc(resp1, 0, lrisp + 2)
                    If (crc1 <> crc2) Then
                        If Log Then
                            Dim stg As String = "Errore CRC232" & vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                        _errDescr = "Errore di ricezione"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If
                    If (resp2(0) <> ACK(1)) OrElse (resp2(1) <> ACK(0)) Then
                        If Log Then
                            Dim stg As String = "Errore ACK0 ACK1" & vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                        _errDescr = "Errore di ricezione ACK0 ACK1"
                        Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
                    End If

                    ' With lrisp 0 nothing is assigned, so NetRequest adds the Nothing that
                    ' ReceivedData started with to RtnArgs.
                    If lrisp > 0 Then
                        ReDim ReceivedData(lrisp - 1)
                        For indx = 0 To lrisp - 1
                            ReceivedData(indx) = resp1(3 + indx)
                        Next
                    End If
                End If
                If Log Then

                    Dim stg As String
                    stg = "Risposta OK" & vbCrLf
                    Dim nomefile As String = "Log.txt"
                    If Not _parent Is Nothing Then
                        nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                    End If
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                End If
                Return CALRAVEL_ERR.CALRAVEL_ERR_NO_ERROR
            Catch ex As Exception
                _errDescr = "PICCMD: " & ex.Message
                Return CALRAVEL_ERR.CALRAVEL_ERR_RECEIVE_ERR
            Finally
                ReceiveAsynch = True
            End Try
        End Function

        ''' <summary>
        ''' XOR of trasm(startb) through trasm(stopb) inclusive; a range with stopb below startb
        ''' yields 0. Example: bytes &amp;H02, &amp;H10, &amp;HC8 give &amp;H12 after two steps and
        ''' &amp;HDA after the third. Every frame in both directions is checked with this routine.
        ''' </summary>
        Private Function bcc(ByVal trasm() As Byte, ByVal startb As Short, ByVal stopb As Integer) As Byte
            Dim j As Short
            Dim bc As Integer
            j = startb
            Do While (j <= stopb)
                bc = trasm(j) Xor bc
                j += 1
            Loop
            bcc = CByte(bc)
        End Function

        ''' <summary>
        ''' Returns True without touching the serial port in simulation and for I_NETSCAN1. For
        ''' serial ports it closes an open port before applying settings. A port name missing from
        ''' the system list counts as connected for USB ports and is an error for the others. Any
        ''' failure sets CALRAVEL_ERR_CONNECT_ERR, runs Disconnect and returns False.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            Try
                If Config.Simulating = True Then
                    _portInitialized = True
                    _connected = True
                    MyBase._netWorking = False
                    Return True
                End If
                If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    _connected = True
                    MyBase._netWorking = False
                    Return True
                End If
                If _serial.IsOpen Then
                    _serial.Close()
                End If
                ' Settings are applied from _config on the first Connect and after each Disconnect,
                ' which clears _portInitialized, so a reconfiguration in NetRequest takes effect.
                If Not _portInitialized Then
                    ' PortName always comes from the driver's own _config; the reconfiguration in
                    ' NetRequest changes settings, RTS, DTR and type, but not the name.
                    _serial.PortName = MyBase._config.Port.Address
                    Dim cfg As COMMSettings = New COMMSettings(_config.Port.Settings)
                    _serial.BaudRate = cfg.BaudRate
                    _serial.Parity = cfg.Parity
                    _serial.DataBits = cfg.DataBits
                    _serial.StopBits = cfg.StopBits
                    _serial.Handshake = Handshake.None
                    _portInitialized = True
                End If
                ' A missing USB port is reported as connected without being opened, so a later
                ' request fails inside PicCommand when it writes to the closed port and surfaces
                ' as CALRAVEL_ERR_RECEIVE_ERR.
                If Not CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.My.Computer.Ports.SerialPortNames.Contains(_serial.PortName) Then
                    If _isUSB Then
                        _connected = True
                        MyBase._netWorking = False
                        Return True
                    Else
                        Throw New Exception("Serial port " & _serial.PortName & " does not exist")
                    End If
                End If
                ' DTR and RTS are not set here; their values come from Init or from the
                ' reconfiguration in NetRequest.
                _serial.Open()
                _connected = True
                MyBase._netWorking = False
                If Log Then
                    Dim nomefile As String = "Log.txt"
                    If Not _parent Is Nothing Then
                        nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                    End If
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, "Driver Connected")
                End If
                Return True
            Catch ex As Exception
                _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_CONNECT_ERR
                _errDescr = ex.Message
                Disconnect()
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Close failures are recorded as CALRAVEL_ERR_CONNECT_ERR and not thrown. The Finally
        ''' block clears _portInitialized, _netWorking and _connected on every path, including the
        ''' Exit Sub in the USB branch, so the next Connect reapplies the settings.
        ''' </summary>
        Public Overrides Sub Disconnect()
            Try
                If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    MyBase._netWorking = False
                    _connected = False

                Else
                    If Not CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.My.Computer.Ports.SerialPortNames.Contains(_serial.PortName) Then
                        ' A USB port that is no longer listed is not closed; only the flags in
                        ' Finally are reset.
                        If _isUSB Then Exit Sub
                    End If
                    If _serial.IsOpen Then
                        _serial.Close()
                    End If
                    If Log Then
                        Dim nomefile As String = "Log.txt"
                        If Not _parent Is Nothing Then
                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                        End If
                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControlTimeCR(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, "Disconnected")
                    End If
                End If
            Catch ex As Exception
                _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_CONNECT_ERR
                _errDescr = ex.Message
            Finally
                _portInitialized = False
                MyBase._netWorking = False
                _connected = False
            End Try
        End Sub

        ''' <summary>
        ''' For port types other than I_NETSCAN1, creates and configures the SerialPort without
        ''' opening it and records whether it is USB. The default timeouts in the With blocks below
        ''' run for every port type, so for I_NETSCAN1 they replace the write timeouts and retry
        ''' counts set first, while the read timeout is 1000 either way.
        ''' </summary>
        Public Overrides Sub Init(TheParent As Node, TheNetConfig As NetConfig)

            InitBase(TheParent, TheNetConfig)
            If _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                _defaultShortOperation.Timeouts.ReadTimeoutMsecs = 1000
                _defaultShortOperation.Timeouts.WriteTimeoutMsecs = 1000
                _defaultShortOperation.Timeouts.Retry = 3
                _defaultLongOperation.Timeouts.ReadTimeoutMsecs = 1000
                _defaultLongOperation.Timeouts.WriteTimeoutMsecs = 1000
                _defaultLongOperation.Timeouts.Retry = 10
            Else
                _serial = New SerialPort
                _serial.PortName = TheNetConfig.Port.Address
                Dim cfg As COMMSettings = New COMMSettings(TheNetConfig.Port.Settings)
                _serial.BaudRate = cfg.BaudRate
                _serial.Parity = cfg.Parity
                _serial.DataBits = cfg.DataBits
                _serial.StopBits = cfg.StopBits
                _serial.Handshake = Handshake.None
                _serial.DtrEnable = TheNetConfig.Port.DTREnabled
                _serial.RtsEnable = TheNetConfig.Port.RTSEnabled
                _serial.ReadTimeout = 1000
                _conf = TheNetConfig.Port.Settings
                ' Consults the system port list once. A listed port whose description contains
                ' "usb" is treated as USB, and the result is saved under isUSB in the parent's
                ' settings. When the port is not listed, the last saved value (default False) is
                ' used, so a USB adapter absent at start is still treated as USB.
                Dim comps As CommSerials = New CommSerials
                comps.Load()
                For Each c As CommSerial In comps
                    If c.PortName = TheNetConfig.Port.Address Then
                        If c.PortNameAndDescription.ToLower.Contains("usb") Then _isUSB = True
                        _portFound = True
                        Exit For
                    End If
                Next
                If _portFound Then
                    TheParent.Settings.SetVal(TheParent.Address, "isUSB", _isUSB)
                Else
                    _isUSB = TheParent.Settings.GetVal(TheParent.Address, "isUSB", False)
                End If
            End If
            ' inizializzade timeout sono gli stessi per Short e Long Operation
            With _defaultShortOperation.Timeouts
                .ReadTimeoutMsecs = 1000
                .WriteTimeoutMsecs = -1 'Not defined, used default port speed
                .Retry = 3
                .WriteCompleteMsecs = 0
                .BetweenRequestsMsecs = 0
            End With
            With _defaultLongOperation.Timeouts
                .ReadTimeoutMsecs = 1000
                .WriteTimeoutMsecs = -1 'Not defined, used default port speed
                .Retry = 3
                .WriteCompleteMsecs = 0
                .BetweenRequestsMsecs = 0
            End With

            ' Gives the between-requests timer an initial run of 1, which the first NetRequest
            ' waits out.
            _tmrBetweenRequests.Start(1)

        End Sub

        ''' <summary>
        ''' Disconnects first, then detaches DataReceived only when the port type is COM, while
        ''' IsAlsoServerSetChange attaches it for every port type except I_NETSCAN1.
        ''' </summary>
        Protected Overrides Sub Terminate()
            Me.Disconnect()
            If _isAlsoServer Then
                If _config.Port.Type = PORT_TYPE.COM Then
                    RemoveHandler _serial.DataReceived, AddressOf DataReceived
                End If
            End If
        End Sub

        ''' <summary>
        ''' Handles unsolicited serial traffic on the SerialPort's event thread. It reads every byte
        ''' currently available and passes them to AppendDataReceived. For each device address
        ''' returned, it writes an acknowledgement, unless NetScan mode is on and the address is
        ''' neither _deviceWindowAddress nor 254. Exceptions are logged when Log is set and never
        ''' rethrown into the event thread.
        ''' </summary>
        Private Sub DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
            If _isAlsoServer Then

                If ReceiveAsynch Then
                    Dim stg As String = ""
                    Try


                        ' An event with no bytes still continues: Bytesreceived(-1) is an empty
                        ' array, the wrong-message event is raised, and AppendDataReceived then
                        ' receives zero new bytes.
                        Dim Receivedbytes As Integer = _serial.BytesToRead
                        Dim Bytesreceived(Receivedbytes - 1) As Byte

                        _serial.Read(Bytesreceived, 0, Receivedbytes)

                        If Log Then
                            stg = Now.ToString("dd/MM/yy HH:mm:ss.fff") & " DataReceived: "
                            For i1 As Integer = 0 To Receivedbytes - 1
                                stg &= "[" & Bytesreceived(i1).ToString("X") & "]"
                            Next
                            stg &= vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                        If Receivedbytes = 0 Then
                            RaiseServerWrongMessage(0, {}, WRONG_MESSAGE_TYPE.STCP, False, False)
                        End If
                        Dim addr As Integer = 0
                        Dim addrList As List(Of Integer) = AppendDataReceived(Bytesreceived, addr)
                        If addrList.Count > 0 Then

                            For j As Integer = 0 To addrList.Count - 1
                                addr = addrList(j)

                                Dim sendingAck As Boolean = True
                                ' With _deviceWindowAddress 254, or outside NetScan mode, every
                                ' returned address is acknowledged.
                                If _isNetScan AndAlso _deviceWindowAddress <> 254 AndAlso _deviceWindowAddress <> addr Then
                                    'Sull'indirizzo trovato non sto chiedendo informazioni, non mando ACk
                                    sendingAck = False
                                End If
                                If sendingAck = True Then


                                    ' Delimiters and the write timeout are refreshed on each
                                    ' acknowledgement because NetRequest may have changed the port
                                    ' type or the timeouts since the previous event.
                                    If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then  'Il timeout è rilevante solo per porte seriali fisiche e non TCP
                                        If _config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL Then
                                            STX = &HF
                                            ETX = &HF0
                                        Else
                                            STX = &H1D
                                            ETX = &H3
                                        End If
                                        _serial.WriteTimeout = _writeTimeout
                                    End If
                                    Dim AckMsg() As Byte
                                    ' EL acknowledgement: STX, length 0, the ACKPC pair, XOR of
                                    ' bytes 1..3, ETX, six bytes in all. Otherwise the inner block
                                    ' [0, ACKPC(0), ACKPC(1), XOR of 0..2] is wrapped as [STX, 4,
                                    ' addr, inner, XOR of bytes 1..6, ETX], nine bytes, carrying
                                    ' the address of the frame being acknowledged.
                                    If (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                                        'Mando 00CAFCSPONGA
                                        ReDim AckMsg(6 - 1)
                                        AckMsg(0) = STX
                                        AckMsg(1) = 0S
                                        AckMsg(2) = ACKPC(0)
                                        AckMsg(3) = ACKPC(1)
                                        AckMsg(4) = bcc(AckMsg, 1, 3)
                                        AckMsg(5) = ETX
                                    Else
                                        Dim resp() As Byte, trame() As Byte
                                        ReDim resp(5 - 2)
                                        resp(0) = 0S
                                        resp(1) = ACKPC(0)
                                        resp(2) = ACKPC(1)
                                        resp(3) = bcc(resp, 0, 2)

                                        ReDim AckMsg(resp.Length + 3 + 1)
                                        AckMsg(0) = STX
                                        AckMsg(1) = CByte(resp.Length)
                                        AckMsg(2) = CByte(addr)
                                        For i As Integer = 0 To resp.Length - 1
                                            AckMsg(3 + i) = resp(i)
                                        Next
                                        ' bcc - lunghezza da 1 a fine comando 
                                        AckMsg(resp.Length + 3) = bcc(AckMsg, 1, resp.Length + 2)
                                        AckMsg(resp.Length + 3 + 1) = ETX
                                    End If
                                    ' Discarding the input buffer here also drops any bytes that
                                    ' arrived after the read at the start of this handler, before
                                    ' they reach AppendDataReceived.
                                    If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then

                                        _serial.DiscardOutBuffer()
                                        Threading.Thread.Sleep(1)
                                        _serial.DiscardInBuffer()
                                        Threading.Thread.Sleep(1)
                                        _serial.Write(AckMsg, 0, AckMsg.Length)
                                    End If
                                    If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                                        If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                                            _serial.RtsEnable = False
                                        End If
                                    End If
                                    If Log Then
                                        stg = Now.ToString("dd/MM/yy HH:mm:ss.fff") & " TX: "
                                        For i1 As Integer = 0 To AckMsg.Length - 1
                                            stg &= "[" & AckMsg(i1).ToString("X") & "]"
                                        Next
                                        stg &= vbCrLf
                                        Dim nomefile As String = "Log.txt"
                                        If Not _parent Is Nothing Then
                                            nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                                        End If
                                        CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                                    End If

                                End If
                            Next

                        End If
                    Catch ex As CALRAVELException
                        ' CALRAVELException and every other exception are handled alike: logged
                        ' when Log is set and otherwise dropped.
                        If Log Then
                            stg = Now.ToString("dd/MM/yy HH:mm:ss.fff") & " Error: " & ex.Message
                            stg &= vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If

                    Catch ex As Exception
                        If Log Then
                            stg = Now.ToString("dd/MM/yy HH:mm:ss.fff") & " Error: " & ex.Message
                            stg &= vbCrLf
                            Dim nomefile As String = "Log.txt"
                            If Not _parent Is Nothing Then
                                nomefile = _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
                            End If
                            CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & nomefile, stg)
                        End If
                    End Try

                End If
            End If

        End Sub

        ''' <summary>
        ''' Attaches or detaches DataReceived as _isAlsoServer changes; I_NETSCAN1 has no serial
        ''' port to listen on. Each AddHandler adds another subscription, so the calls must
        ''' alternate or the handler would run more than once per event.
        ''' </summary>
        Protected Overrides Sub IsAlsoServerSetChange()

            If _isAlsoServer Then
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    AddHandler _serial.DataReceived, AddressOf DataReceived
                End If
            Else
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then  ''I_NETSCAN non è un termianle bensì una terminale virtuale
                    RemoveHandler _serial.DataReceived, AddressOf DataReceived
                End If
            End If

        End Sub
        ''' <summary>
        ''' Scans from index 2 for STX bytes that start a whole frame: the length byte at i+1 plus
        ''' iPacketlen gives its size, which must fit in the counted bytes and end on ETX. Both its
        ''' outer checksum (bytes i+1..i+length+2) and its inner checksum (bytes i+3..i+count+5,
        ''' stored at i+6+count) must match. With iAddress -1, each valid frame is returned and cut
        ''' out of the buffer; otherwise the first frame from iAddress is moved to the buffer start.
        ''' An index error on a candidate skips it.
        ''' </summary>
        Private Function ControllaMessaggiAnnidati(iAddress As Integer, ByRef iBufferDataReceivedCounter As Integer, ByRef iBufferDataReceived() As Byte, iPacketlen As Integer) As List(Of Byte())
            Dim lst As New List(Of Byte())
            If iBufferDataReceivedCounter > 2 Then
                For i As Integer = 2 To iBufferDataReceivedCounter - 1
                    If iBufferDataReceived(i) = STX Then
                        'HA INIZIATO A MANDARE messaggio con questo indirzz ret
                        Try
                            If i + 1 < iBufferDataReceivedCounter Then
                                Dim packetLen As Integer = 0 'Lunghezza dati + Packetlen
                                packetLen = iBufferDataReceived(i + 1) + iPacketlen
                                If Not (packetLen < iPacketlen OrElse i + packetLen - 1 >= iBufferDataReceivedCounter OrElse iBufferDataReceived(i + packetLen - 1) <> ETX) Then

                                    Dim RcvAddr As Byte = iBufferDataReceived(i + 2)
                                    Dim RcvEr() As Byte = {iBufferDataReceived(i + 5), iBufferDataReceived(i + 4)}
                                    Dim lrisp As Byte = 0
                                    lrisp = iBufferDataReceived(i + 1)
                                    Dim crc1 As Byte = bcc(iBufferDataReceived, i + 1, i + lrisp + 3 - 1)
                                    Dim crc2 As Byte = iBufferDataReceived(i + 3 + lrisp)
                                    If crc1 = crc2 Then
                                        Dim addr As Byte = iBufferDataReceived(i + 3)
                                        Dim crc3 As Byte = iBufferDataReceived(i + 6 + addr)
                                        Dim crc4 As Byte = bcc(iBufferDataReceived, i + 3, i + addr + 5)
                                        If crc4 = crc3 Then
                                            If Log Then
                                                Dim stg As String
                                                stg = "Rilevato messaggio sovrapposto dall'indirizzo " & RcvAddr & vbCrLf
                                                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
                                            End If
                                            ' Example with iPacketlen 5: a frame found at i = 9
                                            ' with length byte 6 spans 11 bytes, 9..19; the bytes
                                            ' from 20 onward move down by 11 and the counter drops
                                            ' by 11.
                                            If iAddress = -1 Then 'Torno tutti i messaggi annidati che trovo qui
                                                Dim buff(packetLen - 1) As Byte
                                                For k As Integer = i To (i + packetLen) - 1
                                                    buff(k - i) = iBufferDataReceived(k)
                                                Next
                                                lst.Add(buff)
                                                'Ho già copiato tutto il messaggio sovrapposto raccolto, ora rimuovo il messaggio annidato dal buffer
                                                If i + packetLen < iBufferDataReceivedCounter Then
                                                    For k As Integer = i + packetLen To iBufferDataReceivedCounter - 1
                                                        iBufferDataReceived(k - packetLen) = iBufferDataReceived(k)
                                                    Next
                                                End If
                                                iBufferDataReceivedCounter -= packetLen
                                            ElseIf RcvAddr = iAddress Then
                                                For k As Integer = i To i + packetLen - 1
                                                    iBufferDataReceived(k - i) = iBufferDataReceived(k)
                                                Next
                                                iBufferDataReceivedCounter = packetLen
                                                Exit For
                                            End If
                                        End If

                                    End If
                                End If
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Next
            End If
            Return lst
        End Function


        ''' <summary>
        ''' Adds one chunk to BufferDataReceived and returns the device addresses whose frames were
        ''' accepted. Held bytes are dropped first when the chunk would take the count past 999 (for
        ''' example 990 held plus 20 new) or when more than _readTimeout ms have passed since the
        ''' previous chunk. An empty buffer aligns on the chunk's first STX and drops a chunk
        ''' without one; a non-empty buffer appends the whole chunk.
        ''' </summary>
        Private Function AppendDataReceived(b() As Byte, ByRef addr As Integer) As List(Of Integer)
            Dim ListDeviceWindowAddress As New List(Of Integer)
            If BufferDataReceivedCounter > 0 Then
                If BufferDataReceivedCounter + b.Length > 999 Then
                    BufferDataReceivedCounter = 0
                End If
                If Now > LastDataReceivedDate.AddMilliseconds(_readTimeout) Then
                    BufferDataReceivedCounter = 0
                End If
            End If
            LastDataReceivedDate = Now

            Dim IndexSTX As Integer = -1
            If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                If _config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL Then
                    STX = &HF
                    ETX = &HF0
                Else
                    STX = &H1D
                    ETX = &H3
                End If
            End If
            If BufferDataReceivedCounter = 0 Then
                'Mi allineo all'inizio del messaggio
                For i As Integer = 0 To b.Length - 1
                    If b(i) = STX Then
                        IndexSTX = i
                        Exit For
                    End If
                Next
            Else
                IndexSTX = 0
            End If

            If IndexSTX <> -1 Then
                'COPIA QUALCOSAL'INIZIO Di bufferdata Received
                For i As Integer = IndexSTX To b.Length - 1
                    BufferDataReceived(BufferDataReceivedCounter + i - IndexSTX) = b(i)
                Next
                BufferDataReceivedCounter += b.Length - IndexSTX
                Dim packetlen As Short
                If _config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL Then
                    packetlen = 6
                Else
                    packetlen = 5
                End If
                ' Embedded frames are removed before the main frame is measured, so
                ' BufferDataReceived(1) below is the length byte of the frame at the start of the
                ' buffer.
                Dim lst As List(Of Byte()) = ControllaMessaggiAnnidati(-1, BufferDataReceivedCounter, BufferDataReceived, packetlen)
                If BufferDataReceivedCounter >= packetlen Then
                    Dim TotallenOfMsgToParse As Integer = packetlen + BufferDataReceived(1)
                    ' Each embedded frame goes to ProcessaMessaggi flagged as nested, and its
                    ' address is kept only when processing accepts it and the address is above 0.
                    ' A main frame that is still incomplete stays buffered for the next chunk.
                    If BufferDataReceivedCounter >= TotallenOfMsgToParse OrElse (SCARTA_MESSAGGI_ANNIDATI = False AndAlso lst.Count <> 0) Then 'Se non ho ancora scartato messaggi annidati ho comunque mandato messaggi annidati al richiedente e dovrò processare la risposte a questi messaggi
                        'lst sono i messaggi annidati che ho trovato e copiato negl ibuffer
                        If SCARTA_MESSAGGI_ANNIDATI = False AndAlso lst.Count > 0 Then
                            For c As Integer = 0 To lst.Count - 1
                                Dim temp() As Byte = lst(c)
                                Dim templen As Integer = temp.Length
                                Dim tempaddr As Integer = 0
                                If ProcessaMessaggi(temp, templen, tempaddr, packetlen, True) Then
                                    If tempaddr > 0 Then ListDeviceWindowAddress.Add(tempaddr)
                                End If


                            Next
                        End If
                        If BufferDataReceivedCounter >= TotallenOfMsgToParse Then  'Ho ritrovato almeno uno STX che incomincia un nuovo messaggio
                            ' Only one main frame is processed per chunk: ProcessaMessaggi
                            ' consumes it and shifts a following frame to the start, where it
                            ' waits for the next DataReceived.
                            If ProcessaMessaggi(BufferDataReceived, BufferDataReceivedCounter, addr, packetlen, False) Then
                                If addr > 0 Then ListDeviceWindowAddress.Add(addr)
                            End If
                        End If
                    End If

                End If

            End If
            Return ListDeviceWindowAddress
        End Function
        ''' <summary>
        ''' Checks the frame at the start of buffer: ETX at packetLen + length - 1, outer XOR over
        ''' 1..length+2 at 3 + length, inner XOR over 3..count+5 at 6 + count, with count =
        ''' buffer(3) and the data from index 6. addr is always set to byte 2, and the frame is
        ''' consumed; bytes after it are kept only if they begin with STX. A missing ETX raises the
        ''' wrong-message event. ACK or NAK statuses return False; other frames raise the
        ''' received-data event and return its CorrectResponse.
        ''' </summary>
        Private Function ProcessaMessaggi(ByRef buffer() As Byte, ByRef bufferLen As Integer, ByRef addr As Integer, packetLen As Integer, Annidato As Boolean) As Boolean
            Dim RcvAddr As Byte = buffer(2)
            Dim lenFull As Integer = packetLen + buffer(1)
            addr = RcvAddr 'My address of device window
            ' The status pair is read as (buffer(5), buffer(4)), which is the reversed order used
            ' in the ACK and NAK comparison below.
            Dim RcvEr() As Byte = {buffer(5), buffer(4)}

            Dim stg As String = ""
            If Not buffer(lenFull - 1) = ETX Then
                If Log Then
                    stg = "Il messaggio non finisce con ETX" & vbCrLf
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
                End If
                Dim CorrectResponse As Boolean = False
                RaiseServerWrongMessage(RcvAddr, RcvEr, WRONG_MESSAGE_TYPE.ETX, CorrectResponse, Annidato)
                bufferLen = 0
                Return CorrectResponse
            End If
            Dim lrisp As Byte = 0
            lrisp = buffer(1)
            Dim crc1 As Byte = bcc(buffer, 1, lrisp + 2)
            Dim crc2 As Byte = buffer(3 + lrisp)
            If Not crc1 = crc2 Then
                If Log Then
                    stg = "Errore CRC485" & vbCrLf
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
                End If
                bufferLen = 0
                Return False
            End If
            Dim numdati As Byte = buffer(3)
            Dim crcdati As Byte = buffer(6 + numdati)
            Dim crcdati1 As Byte = bcc(buffer, 3, numdati + 5)
            If Not crcdati1 = crcdati Then
                If Log Then
                    stg = "Errore CRC232" & vbCrLf
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
                End If

                bufferLen = 0
                Return False
            End If
            Dim Dati() As Byte = {}
            If numdati > 0 Then
                ReDim Dati(numdati - 1)
                For i3 As Integer = 0 To numdati - 1
                    Dati(i3) = buffer(6 + i3)
                Next
            End If
            If Log Then
                stg = "Risposta OK" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If

            'Shifto i dati nel buffer
            If bufferLen > lenFull Then 'Ho ricevuto altri dati oltre il messaggio completo che sto processando
                'Copiao all'inizio del buffer i dati dopo il messaggio che posso quindi interpretare nel giro dopo
                If buffer(lenFull) = STX Then
                    ' Example: bufferLen 20 holding a 9-byte frame with STX at index 9 moves bytes
                    ' 9..19 down to 0..10 and leaves bufferLen 11. Any other byte at index 9
                    ' discards the remainder.
                    For i As Integer = lenFull To bufferLen - 1
                        buffer(i - lenFull) = buffer(i)
                    Next
                    bufferLen -= lenFull
                Else
                    bufferLen = 0

                End If
            Else
                bufferLen = 0
            End If


            ' A frame with an ACK or NAK status raises no event and returns False, so
            ' AppendDataReceived lists no address for it and DataReceived sends no
            ' acknowledgement.
            If (RcvEr(0) = ACK(1) And RcvEr(1) = ACK(0)) Or (RcvEr(0) = NAK(1) And RcvEr(1) = NAK(0)) Then
                Return False
            Else
                Dim CorrectResponse As Boolean = False
                RaiseServerReceivedData(RcvAddr, RcvEr, Dati, CorrectResponse, Annidato)
                Return CorrectResponse
            End If
        End Function
        ''' <summary>
        ''' Reconnects the serial port, then runs a two-step byte exchange with a 5 s read timeout.
        ''' It writes 76 (logged as H4C), waits 100 ms and reads one byte, throwing unless it is 65
        ''' (logged as H41). It then writes 69 (logged as H45) and waits 1 s. On the non-EL serial
        ''' types, RTS is raised around each write. The 5000 ms read timeout stays until NetRequest
        ''' sets the port's timeout again.
        ''' </summary>
        Private Sub ResetD9040()
            If Log Then
                Dim stg As String
                stg = "Inizio procedura reset D9040" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If
            ' The result of Connect is not checked; if the port stays closed, the SerialPort calls
            ' below throw InvalidOperationException, which reaches NetRequest's caller.
            Disconnect()
            Connect()
            Dim resp(0) As Byte

            If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    _serial.RtsEnable = True
                End If
            End If

            _serial.ReadTimeout = 5000

            resp(0) = 76
            If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then

                _serial.DiscardOutBuffer()
                Threading.Thread.Sleep(1)
                _serial.DiscardInBuffer()
                Threading.Thread.Sleep(1)
                _serial.Write(resp, 0, resp.Length)
                Threading.Thread.Sleep(100)
            End If
            If Log Then
                Dim stg As String = "Writing H4C" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If
            If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    _serial.RtsEnable = False
                End If
            End If
            ' ReadByte throws TimeoutException after 5 s without a byte; that exception, like the
            ' wrong-byte exception, leaves through NetRequest.
            If CByte(_serial.ReadByte) <> 65 Then
                If Log Then
                    Dim stg As String
                    stg = "Reading H41: incorrect response" & vbCrLf
                    CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
                End If
                Throw New Exception("Incorrect Response")
            End If

            If Log Then
                Dim stg As String
                stg = "Reading H41: OK" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If
            If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    _serial.RtsEnable = True
                End If
            End If
            resp(0) = 69
            If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then


                _serial.DiscardOutBuffer()
                Threading.Thread.Sleep(1)
                _serial.DiscardInBuffer()
                Threading.Thread.Sleep(1)
                _serial.Write(resp, 0, resp.Length)
                Threading.Thread.Sleep(100)

            End If
            If Not (_config.Port.Type = PORT_TYPE.COM_EL Or _config.Port.Type = PORT_TYPE.COM_USBEL) Then
                If Not _config.Port.Type = PORT_TYPE.I_NETSCAN1 Then
                    _serial.RtsEnable = False
                End If
            End If


            If Log Then
                Dim stg As String = "Writing H45" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If

            System.Threading.Thread.Sleep(1000)

            If Log Then
                Dim stg As String
                stg = "Fine procedura reset" & vbCrLf
                CALRAVEL.Globals.GlobalFunctions.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory & "\" & _parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", stg)
            End If

        End Sub


    End Class
End Namespace
