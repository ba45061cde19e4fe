' Implements a TCP driver for a remote logger that exchanges framed binary commands over a socket
' held in a cSM1TCP object. Every request and reply frame has the same layout: a command byte, a
' subcommand byte, a two-byte little-endian payload length and then the payload. Connect must
' succeed before the file, directory, clock, delete and reset methods run, because they all use
' the myTCP instance that Connect creates; MessageSendAndWait is the only method that opens and
' closes its own connection. Failures are reported by returning False after storing an exception
' in mMyEx, which callers read through MyEx. The shared DecodeChannles overloads turn channel
' configuration, in text or in 128-byte records, into an array of D9019Channel.
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Drivers
Imports System.Net.Sockets
Imports CALRAVEL.Globals

Namespace Nodes.Drivers

    Public Class RalravikTCPD9019
        Implements IExtDriver

        ''' <summary>
        ''' Initial value of mPort, used until a caller sets Port.
        ''' </summary>
        Private Const mDefaultPort As Integer = 7945

        Private mAddress As System.Net.IPAddress
        Private mPort As Integer = mDefaultPort
        ''' <summary>
        ''' Passed unchanged to cSM1TCP in Connect; its unit depends on that class.
        ''' </summary>
        Private mTimeoutConn As Integer = 500
        ''' <summary>
        ''' Milliseconds. It is passed to cSM1TCP and also bounds the polling loop in
        ''' MessageSendAndWait.
        ''' </summary>
        Private mTimeoutRisp As Integer = 500
        Private mNumRetry As Integer = 1

        ''' <summary>
        ''' Recreated by every Connect and set to Nothing by Disconnect. All other methods except
        ''' the shared ones and MessageSendAndWait expect it to hold an open connection.
        ''' </summary>
        Private myTCP As cSM1TCP
        ''' <summary>
        ''' The last failure. Each method overwrites it before returning False, so it only describes
        ''' the most recent failed call.
        ''' </summary>
        Private mMyEx As Exception

        ' -------------------------------------------------
        ' Used by all protocols
        ' -------------------------------------------------
        Public ReadOnly Property MyEx As Exception Implements IBaseDriver.MyEx
            Get
                ' The getter never returns Nothing. Before any failure it creates a generic
                ' placeholder exception and keeps it.
                If mMyEx Is Nothing Then
                    mMyEx = New Exception("Unknown Exception")
                End If
                Return mMyEx
            End Get
        End Property

        ' -------------------------------------------------
        ' Used by tcp-based protocols
        ' -------------------------------------------------
        Public Property Address As Net.IPAddress Implements IExtDriver.Address
            Get
                Return mAddress
            End Get
            Set(value As Net.IPAddress)
                mAddress = value
            End Set
        End Property

        Public Property Port As Integer Implements IExtDriver.Port
            Get
                Return mPort
            End Get
            Set(ByVal value As Integer)
                mPort = value
            End Set
        End Property

        Public Property TimeoutConn As Integer Implements IExtDriver.TimeoutConn
            Get
                Return mTimeoutConn
            End Get
            Set(ByVal value As Integer)
                mTimeoutConn = value
            End Set
        End Property

        Public Property TimeoutRisp As Integer Implements IExtDriver.TimeoutRisp
            Get
                Return mTimeoutRisp
            End Get
            Set(ByVal value As Integer)
                mTimeoutRisp = value
            End Set
        End Property

        Public Property NumRetry As Integer Implements IExtDriver.NumRetry
            Get
                Return mNumRetry
            End Get
            Set(ByVal value As Integer)
                mNumRetry = value
            End Set
        End Property

        ' -------------------------------------------------
        ' Used by tcp-based protocols with remote logger
        ' -------------------------------------------------

        Private Const CMD_GENERAL As Byte = Asc("0"c)
        ''' <summary>
        ''' Command and subcommand codes are the ASCII codes of digit characters, so "1"c is sent as
        ''' the byte 49, not 1.
        ''' </summary>
        Private Const CMD_DOWNLOAD As Byte = Asc("1"c)
        Private Const CMD_UPLOAD As Byte = Asc("2"c)
        Private Const CMD_SENDSMART1 As Byte = Asc("3"c)
        Private Const CMD_SENDMODBUS As Byte = Asc("4"c)
        Private Const CMD_EXPLDIR As Byte = Asc("5"c)
        Private Const CMD_DELETE As Byte = Asc("6"c)
        Private Const CMD_DIMSD As Byte = Asc("7"c)

        ''' <summary>
        ''' Subcommand values overlap between commands: "1" means open file under CMD_DOWNLOAD, send
        ''' command under CMD_SENDSMART1, start list under CMD_EXPLDIR, and so on. A subcommand
        ''' therefore only has meaning together with the command byte sent before it.
        ''' </summary>
        Private Const SUBCMD_REBOOT As Byte = Asc("0"c)
        Private Const SUBCMD_OPENFILE As Byte = Asc("1"c)
        Private Const SUBCMD_CLOSEFILE As Byte = Asc("2"c)
        Private Const SUBCMD_READFILE As Byte = Asc("3"c)
        Private Const SUBCMD_READRECORD As Byte = Asc("4"c)
        Private Const SUBCMD_UPPTR_READREC As Byte = Asc("5"c)
        Private Const SUBCMD_RESETPTR As Byte = Asc("6"c)

        Private Const SUBCMD_SENDFILE As Byte = Asc("3"c)
        Private Const SUBCMD_SENDCOMM As Byte = Asc("1"c)
        Private Const SUBCMD_READRESP As Byte = Asc("2"c)

        Private Const SUBCMD_STARTLIST As Byte = Asc("1"c)
        Private Const SUBCMD_REQNAME As Byte = Asc("2"c)

        Private Const SUBCMD_STARTDEL As Byte = Asc("1"c)
        Private Const SUBCMD_ENDDEL As Byte = Asc("2"c)

        Private Const SUBCMD_REQDIM As Byte = Asc("1"c)

        Private Const SUBCMD_READRTC As Byte = Asc("1"c)
        Private Const SUBCMD_WRITERTC As Byte = Asc("2"c)

        ''' <summary>
        ''' Reset to 0 by DownloadFile, DownloadLastRecords and UploadFile. Only DownloadFile
        ''' updates it while chunks arrive, so it stays 0 during the other two transfers.
        ''' </summary>
        Private _DownloadProgress As Single = 0

        ''' <summary>
        ''' Called only when the Log property is True. The line is prefixed with a millisecond
        ''' timestamp, ends with CRLF and is handed to LogWithSizeControl together with the FileLog
        ''' path.
        ''' </summary>
        Private Sub LogMsg(s As String)
            Dim toLog As String = Now.ToString("dd/MM/yy HH:mm:ss:fff") & " " & s
            toLog &= vbCrLf
            LogWithSizeControl(FileLog, toLog)
        End Sub

        ''' <summary>
        ''' Handshake: the device must first send exactly "Welcome" (7 bytes), then receive "RALRAVIK
        ''' TCP" and answer exactly "Connected" (9 bytes). Any other reply closes the socket, stores
        ''' the reason in mMyEx and returns False.
        ''' </summary>
        Public Function Connect() As Boolean Implements IExtDriver.Connect
            ' A new cSM1TCP is built on every call and takes a copy of the current settings, so
            ' changes to Address, Port or the timeouts only take effect on the next Connect.
            myTCP = New cSM1TCP
            myTCP.Address = mAddress
            myTCP.Port = mPort
            myTCP.TimeoutConn = mTimeoutConn
            myTCP.TimeoutRisp = mTimeoutRisp
            myTCP.NumRetry = mNumRetry
            myTCP.FileLog = FileLog

            ' Every failure path closes the socket before returning, so a failed Connect does not
            ' leave the connection open. myTCP itself keeps the closed instance.
            If Not myTCP.OpenSocket Then
                mMyEx = myTCP.MyEx
                myTCP.CloseSocket()
                Return False
            End If

            If Not myTCP.Connect Then
                mMyEx = myTCP.MyEx
                myTCP.CloseSocket()
                Return False
            End If

            'clear socket buffer
            myTCP.Sock.Blocking = True
            ' 101 bytes, which is enough for the 7- and 9-byte handshake replies read into it.
            Dim rec As Byte() = New Byte(100) {}
            Dim dataRec As Integer = 0
            If Not myTCP.RecieveMessage(7, rec, dataRec) Then
                'wrong response
                mMyEx = myTCP.MyEx
                myTCP.CloseSocket()
                Return False
            End If

            If dataRec <> 7 Then
                'wrong response
                mMyEx = New Exception("Wrong response")
                myTCP.CloseSocket()
                Return False
            End If
            Dim ae As New Text.ASCIIEncoding
            ' The greeting is compared as ASCII, and only after the length check has confirmed
            ' that exactly 7 bytes arrived.
            If ae.GetString(rec, 0, 7) <> "Welcome" Then
                'wrong response
                mMyEx = New Exception("Wrong response")
                myTCP.CloseSocket()
                Return False
            End If

            ' Sent without the command frame header; the handshake uses bare ASCII strings.
            Dim b() As Byte = ae.GetBytes("RALRAVIK TCP")
            If Not myTCP.SendMessage(b) Then
                mMyEx = myTCP.MyEx
                myTCP.CloseSocket()
                Return False
            End If

            If Not myTCP.RecieveMessage(9, rec, dataRec) Then
                'wrong response
                mMyEx = myTCP.MyEx
                myTCP.CloseSocket()
                Return False
            End If
            If dataRec <> 9 Then
                'wrong response
                mMyEx = New Exception("Wrong response")
                myTCP.CloseSocket()
                Return False
            End If
            If ae.GetString(rec, 0, 9) <> "Connected" Then
                'wrong response
                mMyEx = New Exception("Wrong response")
                myTCP.CloseSocket()
                Return False
            End If
            Return True
        End Function

        Public Sub Disconnect() Implements IExtDriver.Disconnect
            ' Disconnect may be called repeatedly or before Connect. Once myTCP is Nothing, later
            ' calls return immediately.
            If myTCP Is Nothing Then Exit Sub

            Try
                ' Any exception raised while closing is swallowed, so Disconnect never throws.
                ' When closing throws, myTCP is not cleared.
                myTCP.CloseSocket()
                myTCP = Nothing
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Appends one request frame to b. For example, a 300-byte payload gives the length bytes
        ''' 44 and 1, because 300 = 44 + 1 * 256.
        ''' </summary>
        Private Sub ComposeBuffer(ByRef b As List(Of Byte), cmd As Byte, subCmd As Byte, payload As Byte())
            'comando
            b.Add(cmd)
            'sotto comando
            b.Add(subCmd)

            ' A Nothing payload and an empty one produce the same frame: only a zero length and no
            ' payload bytes.
            If payload Is Nothing OrElse payload.Length = 0 Then
                'payload lenght
                b.Add(0)
                b.Add(0)
            Else
                'payload lenght
                b.Add(payload.Length Mod 256)
                b.Add(payload.Length \ 256)
                'payload
                b.AddRange(payload)
            End If
        End Sub

        ''' <summary>
        ''' Convenience overload that downloads into stream without writing a copy to disk.
        ''' </summary>
        Public Function DownloadFile(filename As String, ByRef stream As String) As Boolean Implements IExtDriver.DownloadFile
            Return DownloadFile(filename, False, stream)
        End Function

        ''' <summary>
        ''' Protocol sequence: open the file by name and get an id and size, repeat the read request
        ''' until the device answers with an empty payload, then close the id. Each read reply
        ''' carries the next chunk of content.
        ''' </summary>
        Public Function DownloadFile(filename As String, saveOnDisk As Boolean, ByRef stream As String) As Boolean Implements IExtDriver.DownloadFile
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_DOWNLOAD)
            'sotto comando
            cmd.Add(SUBCMD_OPENFILE)
            'payload lenght
            cmd.Add(filename.Length Mod 256)
            ' The length is the character count, and ASCII encoding yields one byte per character,
            ' so the header matches the number of filename bytes that follow.
            cmd.Add(filename.Length \ 256)
            'payload
            cmd.AddRange(ae.GetBytes(filename))

            ' A 1101-byte receive buffer, which RecieveMessage enlarges for a longer chunk.
            Dim rec(1100) As Byte
            Dim dataRec As Integer = 0

            If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_OPENFILE) Then
                Return False
            End If
            ' The first payload byte of the open reply is the file handle, and 0 means the device
            ' refused to open the file.
            If rec(4) = 0 Then
                mMyEx = New Exception("Server cannot open file")
                Return False
            End If
            Dim openFileId As Byte = rec(4)
            ' The rest of the open reply payload is the file size as ASCII digits. For a payload
            ' length of 6 with the bytes 7,"12345", the handle is 7 and the size is 12345. CLng
            ' throws if that text is not numeric.
            Dim size As Long = CLng(ae.GetString(rec, 5, rec(2) - 1))

            _DownloadProgress = 0

            cmd = New List(Of Byte)
            ComposeBuffer(cmd, CMD_DOWNLOAD, SUBCMD_READFILE, Nothing)
            ' This single request frame is reused for every chunk. The device works out the next
            ' chunk from its own position in the open file.
            Dim b() As Byte = cmd.ToArray
            'first download
            If Not myTCP.SendMessage(b) Then
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            Dim intfilecontent As String = ""
            Dim bLast As Boolean = False
            While Not bLast

                dataRec = 0
                ' Reads one reply of any length into rec. The frame check on the next line decides
                ' whether the read produced a usable frame.
                myTCP.RecieveMessage(0, rec, dataRec)
                If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_READFILE) Then
                    Return False
                End If

                ' A read reply with an empty payload marks the end of the file. stream is only
                ' assigned here, so an earlier failure leaves the caller's stream untouched.
                If rec(2) = 0 And rec(3) = 0 Then
                    'last response
                    bLast = True
                    stream = intfilecontent
                    If saveOnDisk Then
                        Try
                            ' The False argument overwrites, so an existing file with this name in the
                            ' assembly directory is replaced.
                            My.Computer.FileSystem.WriteAllText(GlobalFunctions.GetAssemblyDirectory & "\" & filename, intfilecontent, False)
                        Catch ex As Exception
                            mMyEx = ex
                            Return False
                        End Try
                    End If
                Else
                    'normal response
                    Dim payloadLength As Integer = rec(2) + (rec(3) * 256)

                    ' Chunks are added to the string one at a time. The last chunk arrives before
                    ' the empty end reply, and the file is only written once that end reply has
                    ' come.
                    intfilecontent &= Text.Encoding.GetEncoding(28591).GetString(rec, 4, payloadLength)

                    ' Percentage of the announced size received so far. For example, 2500
                    ' characters of a 10000-byte file gives 25. Code page 28591 decodes one
                    ' character per byte, so the string length counts bytes.
                    _DownloadProgress = (intfilecontent.Length * 100L) / size


                    ' Asks for the next chunk only after the current one has been checked and
                    ' stored, so at most one read reply is ever outstanding.
                    If Not myTCP.SendMessage(b) Then
                        'error
                        mMyEx = myTCP.MyEx
                        Return False
                    End If

                End If

            End While

            ' CLOSE FILE --------------------------------

            cmd = New List(Of Byte)
            ' Closing takes the handle from the open reply as its one payload byte. The device
            ' must answer with a one-byte payload, and a nonzero value means success.
            ComposeBuffer(cmd, CMD_DOWNLOAD, SUBCMD_CLOSEFILE, New Byte() {openFileId})

            If Log Then
                LogMsg("CloseFile")
            End If
            If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Log Then
                LogMsg("CloseFile sent")
            End If
            ' A failed close returns False even though stream already holds the full content and
            ' any disk copy has been written.
            If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_CLOSEFILE, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("Server cannot close file")
                Return False
            End If
            If Log Then
                LogMsg("CloseFile OK")
            End If

            Return True

        End Function

        ''' <summary>
        ''' Reads records from the device's record pointer in chunks. When ResetPTR is True, the
        ''' pointer is reset first and the reset must be acknowledged. The first request uses
        ''' SUBCMD_READRECORD and each later one uses SUBCMD_UPPTR_READREC, ending on an empty
        ''' payload.
        ''' </summary>
        Public Function DownloadLastRecords(ResetPTR As Boolean, ByRef stream As String) As Boolean Implements IExtDriver.DownloadLastRecords
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)
            Dim rec(1100) As Byte
            Dim dataRec As Integer = 0

            _DownloadProgress = 0

            cmd = New List(Of Byte)
            ' When ResetPTR is False, reading starts from wherever the device's pointer already
            ' stands.
            If ResetPTR Then
                'RESETPTR READ--------------------------------
                ComposeBuffer(cmd, CMD_DOWNLOAD, SUBCMD_RESETPTR, Nothing)

                If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                    'error
                    mMyEx = myTCP.MyEx
                    Return False
                End If
                If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_RESETPTR, 1) Then
                    Return False
                End If
                If rec(4) = 0 Then
                    mMyEx = New Exception("ResetPTR Fail")
                    Return False
                End If
            End If


            ' PART READ--------------------------------
            cmd.Clear()
            ' cmd still holds the reset frame when ResetPTR was True, so it is cleared before the
            ' read frame is built.
            ComposeBuffer(cmd, CMD_DOWNLOAD, SUBCMD_READRECORD, Nothing)
            Dim b() As Byte = cmd.ToArray
            'first download
            If Not myTCP.SendMessage(b) Then
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If

            Dim intfilecontent As String = ""
            Dim bLast As Boolean = False
            While Not bLast

                dataRec = 0
                If Not myTCP.RecieveMessage(0, rec, dataRec) Then
                    'wrong response
                    mMyEx = myTCP.MyEx
                    Return False
                End If


                If Not ControlResponse(rec, dataRec) Then
                    Return False
                End If

                ' The subcommand is checked by hand because the reply may carry either read
                ' subcommand, while the four-argument ControlResponse accepts only one.
                If Not ((rec(0) = CMD_DOWNLOAD) And ((rec(1) = SUBCMD_READRECORD) Or (rec(1) = SUBCMD_UPPTR_READREC))) Then
                    'wrong response
                    mMyEx = New Exception("Wrong response")
                    Return False
                End If

                ' An empty payload ends the transfer. Records received before it are already in
                ' stream.
                If rec(2) = 0 And rec(3) = 0 Then
                    'last response
                    bLast = True
                    stream = intfilecontent
                Else
                    'normal response
                    Dim payloadLength As Integer = rec(2) + (rec(3) * 256)

                    intfilecontent &= Text.Encoding.GetEncoding(28591).GetString(rec, 4, payloadLength)

                    ' stream is updated after each chunk, so a failure partway through still
                    ' leaves the records received so far in the caller's variable.
                    stream = intfilecontent

                    ' Changing the subcommand byte in place turns the first read request into the
                    ' advancing read used for every following chunk.
                    b(1) = SUBCMD_UPPTR_READREC
                    If Not myTCP.SendMessage(b) Then
                        'error
                        mMyEx = myTCP.MyEx
                        Return False
                    End If

                End If
            End While
            Return True
        End Function

        ''' <summary>
        ''' Uploads stream under filename: open and get a handle, send the content in chunks of up
        ''' to 256 characters with each one acknowledged, then close the handle.
        ''' </summary>
        Public Function UploadFile(filename As String, stream As String) As Boolean Implements IExtDriver.UploadFile
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_UPLOAD)
            'sotto comando
            cmd.Add(SUBCMD_OPENFILE)
            'payload lenght
            cmd.Add(filename.Length Mod 256)
            cmd.Add(filename.Length \ 256)
            'payload
            cmd.AddRange(ae.GetBytes(filename))

            ' 301 bytes. Every reply this method checks has a one-byte payload, or 5 bytes with
            ' the header.
            Dim rec(300) As Byte
            Dim dataRec As Integer = 0

            If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_UPLOAD, SUBCMD_OPENFILE, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("Server cannot open file")
                Return False
            End If
            Dim openFileId As Byte = rec(4)

            _DownloadProgress = 0
            Dim offset As Integer = 0
            Dim size As Integer = 0
            Dim payload As Byte() = Nothing

            cmd = New List(Of Byte)
            ' Example: a 600-character stream is sent as chunks of 256, 256 and 88. An empty
            ' stream still sends one chunk with a zero-length payload.
            If (stream.Length - offset) > 256 Then
                size = 256
            Else
                size = (stream.Length - offset)
            End If
            ' ASCII encoding turns each character outside the 0-127 range into a substitute byte,
            ' so the uploaded bytes can differ from the string's content.
            payload = ae.GetBytes(stream.Substring(offset, size))

            ComposeBuffer(cmd, CMD_UPLOAD, SUBCMD_SENDFILE, payload)

            offset += size

            'first download
            If myTCP.SendMessage(cmd.ToArray) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If

            ' Each pass waits for the acknowledgment of the previous chunk before sending the
            ' next. The loop only ends after the last chunk is acknowledged and no characters
            ' remain.
            Dim bLast As Boolean = False
            While Not bLast
                dataRec = 0
                If Not myTCP.RecieveMessage(0, rec, dataRec) Then
                    'error
                    mMyEx = myTCP.MyEx
                    Return False
                End If
                If Not ControlResponse(rec, dataRec, CMD_UPLOAD, SUBCMD_SENDFILE, 1) Then
                    Return False
                End If
                ' A zero status byte means the device rejected the chunk. No close command is sent
                ' in that case.
                If rec(4) = 0 Then
                    mMyEx = New Exception("Fail in upload")
                    Return False
                End If

                cmd = New List(Of Byte)
                If (stream.Length - offset) > 256 Then
                    size = 256
                Else
                    size = (stream.Length - offset)
                End If

                ' size becomes 0 once offset reaches the end of the stream; that is the normal
                ' exit.
                If size <= 0 Then
                    bLast = True
                    Exit While
                End If

                payload = ae.GetBytes(stream.Substring(offset, size))
                ComposeBuffer(cmd, CMD_UPLOAD, SUBCMD_SENDFILE, payload)

                offset += size

                'first download
                If myTCP.SendMessage(cmd.ToArray) Then
                Else
                    'error
                    mMyEx = myTCP.MyEx
                    Return False
                End If

            End While

            ' CLOSE FILE --------------------------------
            cmd = New List(Of Byte)
            ' Closing sends the handle from the open reply, the same way DownloadFile does.
            ComposeBuffer(cmd, CMD_UPLOAD, SUBCMD_CLOSEFILE, New Byte() {openFileId})

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_UPLOAD, SUBCMD_CLOSEFILE, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("Server cannot close file")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Checks the frame length: at least the 4-byte header must be present, and the byte count
        ''' must equal header plus declared payload. For example, a payload length of 1 needs
        ''' exactly 5 received bytes.
        ''' </summary>
        Private Function ControlResponse(rec As Byte(), DataRec As Integer) As Boolean
            If DataRec < 4 Then
                mMyEx = New Exception("Wrong response, data received < 4")
                Return False
            End If
            ' This catches truncated or concatenated frames, since the declared length and the
            ' bytes actually read must agree.
            If DataRec <> ((rec(2) + (rec(3) * 256))) + 4 Then
                mMyEx = New Exception("Wrong response, invalid length")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Adds checks that the reply echoes the expected command and subcommand, after the length
        ''' check has passed.
        ''' </summary>
        Private Function ControlResponse(rec As Byte(), DataRec As Integer, cmd As Byte, subCmd As Byte) As Boolean
            If Not ControlResponse(rec, DataRec) Then
                Return False
            End If
            If rec(0) <> cmd Then
                mMyEx = New Exception("Wrong response, wrong command")
                Return False
            End If
            If rec(1) <> subCmd Then
                mMyEx = New Exception("Wrong response, wrong subcommand")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Also requires a specific payload length. Only the low length byte rec(2) is compared, so
        ''' it serves for expected lengths below 256.
        ''' </summary>
        Private Function ControlResponse(rec As Byte(), DataRec As Integer, cmd As Byte, subCmd As Byte, ExpectedPayloadLength As Integer) As Boolean
            If Not ControlResponse(rec, DataRec, cmd, subCmd) Then
                Return False
            End If
            If rec(2) <> ExpectedPayloadLength Then
                mMyEx = New Exception("Wrong response, wrong expected payload length")
                Return False
            End If
            Return True
        End Function

        ''' <summary>
        ''' Forwards strInv to a downstream device through the logger. A send request is made and
        ''' acknowledged, then a read-response request is repeated until the reply carries data or
        ''' TimeoutRisp runs out. Each call opens its own connection and closes it on every exit
        ''' path after Connect.
        ''' </summary>
        Public Function MessageSendAndWait(strInv As Byte(), ByRef strRec As Byte(), ByRef DR As Integer) As Boolean Implements IExtDriver.MessageSendAndWait
            If Not Connect() Then
                If Log Then LogMsg("Connection Failed")
                Return False
            End If

            Dim cmd As New List(Of Byte)

            ' The same subcommands are used for both forwarding modes. Only the command byte
            ' changes with UseModbus.
            Dim baseCmd = CMD_SENDSMART1
            If _UseModbus Then baseCmd = CMD_SENDMODBUS

            ComposeBuffer(cmd, baseCmd, SUBCMD_SENDCOMM, strInv)

            ' 211 bytes, enough for a 4-byte header plus a response whose payload length fits in
            ' one byte.
            Dim rec(210) As Byte
            Dim dataRec As Integer

            ' prima send and read
            If Log Then LogMsg("Sending CMD_SENDSMART1 SUBCMD_SENDCOMM")
            If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                'error
                mMyEx = myTCP.MyEx
                If Log Then LogMsg("Error: " & mMyEx.Message)
                Disconnect()
                Return False
            End If
            If Not ControlResponse(rec, dataRec, baseCmd, SUBCMD_SENDCOMM, 1) Then
                If Log Then LogMsg("Control Response failed")
                Disconnect()
                Return False
            End If
            ' A zero status byte in the acknowledgment means the logger did not accept the command
            ' for forwarding.
            If rec(4) = 0 Then
                Disconnect()
                mMyEx = New Exception("Server cannot send command")
                If Log Then LogMsg("Error: " & mMyEx.Message)
                Return False
            End If
            If Log Then LogMsg("OK")

            ' second send (only read)
            cmd = New List(Of Byte)
            If Log Then LogMsg("Sending CMD_SENDSMART1 SUBCMD_READRESP")
            ComposeBuffer(cmd, baseCmd, SUBCMD_READRESP, Nothing)
            ' The deadline is measured from here, after the send was acknowledged. Example: with
            ' TimeoutRisp 500 and 200 ms pauses, roughly three polls fit before giving up,
            ' depending on round-trip time.
            Dim startTime As DateTime = Now
            Dim bSmart1Response As Boolean = False

            ' Each poll is a full request and reply. If a poll takes longer than the remaining
            ' time, the loop ends after that poll.
            While startTime.AddMilliseconds(mTimeoutRisp) > Now
                If Not myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                    'error
                    mMyEx = myTCP.MyEx
                    If Log Then LogMsg("Error: " & mMyEx.Message)
                    Disconnect()
                    Return False
                End If
                If Not ControlResponse(rec, dataRec, baseCmd, SUBCMD_READRESP) Then
                    If Log Then LogMsg("Control Response failed")
                    Disconnect()
                    Return False
                End If
                ' An empty payload means the downstream device has not answered yet.
                If rec(2) = 0 Then
                    'response not present
                    Threading.Thread.Sleep(200)
                    Continue While
                End If
                'found
                bSmart1Response = True
                Exit While
            End While
            ' Disconnect happens here for both outcomes, before the result is built from rec,
            ' which stays valid after the socket closes.
            Disconnect()
            If Not bSmart1Response Then
                If _UseModbus Then
                    mMyEx = New Exception("No response from modbus device")
                Else
                    mMyEx = New Exception("No response from smart1 device")
                End If
                Return False
            Else
                ' Only the low length byte is used as the response length. The payload starts
                ' after the 4-byte header.
                DR = rec(2)
                If _UseModbus Then
                    ' In Modbus mode strRec is resized to exactly the response length. Otherwise
                    ' the caller's array must already hold at least DR bytes.
                    ReDim strRec(DR - 1)
                End If
                Array.Copy(rec, 4, strRec, 0, DR)
                Return True
            End If
        End Function

        ''' <summary>
        ''' Parses the text configuration. The section after the "[Channels]" marker, up to the next
        ''' "[", is split into lines of the form KEY_N = value. Each recognised key fills the
        ''' matching field of channel N, creating the channel the first time N appears.
        ''' </summary>
        Public Shared Function DecodeChannles(s As String) As D9019Channel()
            '[Channels]
            '[SAMP_TIME_2   = 2
            '[CHANNEL_NAME_2= C 02

            ' prendo la parte canali
            Dim output1 As String() = s.Split(New String() {"[Channels]"}, StringSplitOptions.RemoveEmptyEntries)
            ' prendo quello che c'è prima di [
            Dim output2 As String = output1(1).Split("[".ToCharArray)(0)

            ' prendo quello che c'è prima di CRLF per andare a capo
            Dim output3 As String() = output2.Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)

            '1) creo la lista
            Dim dicChan As New SortedList(Of Integer, D9019Channel)
            'per ogni riga
            If output3.Count > 0 Then
                For i As Integer = 0 To output3.Count - 1
                    Dim valString As String = ""

                    Dim channelNumber As Integer = 0
                    ' Keys are matched after trimming and upper-casing, so case and leading spaces
                    ' do not matter. Lines that match none of the prefixes are ignored.
                    If output3(i).Trim.ToUpper.StartsWith("SAMP_TIME") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        ' CInt throws if the value text is not numeric, and the whole decode
                        ' stops.
                        GetChannel(dicChan, channelNumber).SAMP_TIME = CInt(valString)
                    ElseIf output3(i).Trim.ToUpper.StartsWith("CHANNEL_NAME") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        GetChannel(dicChan, channelNumber).CHANNEL_NAME = valString.Trim()
                    ElseIf output3(i).Trim.ToUpper.StartsWith("TYPE_SENSOR") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        GetChannel(dicChan, channelNumber).TYPE_SENSOR = valString.Trim()
                    ElseIf output3(i).Trim.ToUpper.StartsWith("ADDRESS") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        GetChannel(dicChan, channelNumber).ADDRESS = CInt(valString)
                    ElseIf output3(i).Trim.ToUpper.StartsWith("DESCRIPTION") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        GetChannel(dicChan, channelNumber).Description = valString.Trim()
                    ElseIf output3(i).Trim.ToUpper.StartsWith("UNITMIS") Then
                        channelNumber = GetChNumAndValue(output3(i), valString)
                        GetChannel(dicChan, channelNumber).UnitMis = valString.Trim()
                    End If

                Next
            End If
            ' una volta che ho la lista dei canali creati, li butto ad una lista ed aggiungo solo quelli abilitati
            Dim CL As New List(Of D9019Channel)
            ' SortedList keeps channels in ascending channel-number order. Channels with a sample
            ' time of 0 or less, or with no SAMP_TIME line at all, are left out.
            For Each ch As D9019Channel In dicChan.Values
                If ch.SAMP_TIME > 0 Then
                    CL.Add(ch)
                End If
            Next

            'ritorno l'array di canali
            Return CL.ToArray
        End Function

        ''' <summary>
        ''' Parses binary configuration made of consecutive 128-byte records, one per channel,
        ''' numbered from 1 in order. Bytes after the last full record are ignored: 300 bytes give 2
        ''' channels, and the last 44 bytes are dropped.
        ''' </summary>
        Public Shared Function DecodeChannles(b As Byte()) As D9019Channel()
            'creo un dizionario di D9019Channel
            Dim intSI As New SortedList(Of Integer, D9019Channel)

            Dim enc As New Text.ASCIIEncoding()
            Dim Offset As Integer

            Offset = 0
            ' Offset is always 0 here, so records start at the first byte.
            Dim numEl = (b.Length - Offset) \ 128

            If numEl > 0 Then
                For i As Integer = 0 To numEl - 1
                    Dim ch As New D9019Channel
                    ' Record layout: byte 0 sample time, 1-30 name, 31-60 sensor type, 61-62
                    ' address, 63-112 description, 113-127 unit.
                    ch.SAMP_TIME = b(Offset + (i * 128))
                    ch.CHANNEL_NAME = enc.GetString(b, 1 + Offset + (i * 128), 30).Trim()
                    ' Text fields are padded with nulls. After trimming, everything from the first
                    ' null onward is dropped.
                    If ch.CHANNEL_NAME.Contains(vbNullChar) Then ch.CHANNEL_NAME = ch.CHANNEL_NAME.Substring(0, ch.CHANNEL_NAME.IndexOf(vbNullChar))
                    ch.TYPE_SENSOR = enc.GetString(b, 31 + Offset + (i * 128), 30).Trim()
                    If ch.TYPE_SENSOR.Contains(vbNullChar) Then ch.TYPE_SENSOR = ch.TYPE_SENSOR.Substring(0, ch.TYPE_SENSOR.IndexOf(vbNullChar))
                    ' The address is little-endian: low byte first, then high byte times 256.
                    ch.ADDRESS = b(61 + Offset + (i * 128)) + (b(62 + Offset + (i * 128)) * 256)
                    ch.Description = enc.GetString(b, 63 + Offset + (i * 128), 50).Trim()
                    If ch.Description.Contains(vbNullChar) Then ch.Description = ch.Description.Substring(0, ch.Description.IndexOf(vbNullChar))
                    ch.UnitMis = enc.GetString(b, 113 + Offset + (i * 128), 15).Trim()
                    If ch.UnitMis.Contains(vbNullChar) Then ch.UnitMis = ch.UnitMis.Substring(0, ch.UnitMis.IndexOf(vbNullChar))
                    ' Keys run from 1 to numEl and never repeat, so Add cannot fail here.
                    intSI.Add(i + 1, ch)
                Next
            End If

            ' una volta che ho la lista dei canali creati, li butto ad una lista ed aggiungo solo quelli abilitati
            Dim intLS As New List(Of D9019Channel)
            For Each ch3 As D9019Channel In intSI.Values
                If ch3.SAMP_TIME > 0 Then
                    intLS.Add(ch3)
                End If
            Next

            'ritorno l'array di canali
            Return intLS.ToArray
        End Function

        ''' <summary>
        ''' Splits one configuration line into channel number and value. "CHANNEL_NAME_2= C 02"
        ''' gives 2 and sets val to " C 02"; callers trim where they need to.
        ''' </summary>
        Public Shared Function GetChNumAndValue(s As String, ByRef val As String) As Integer
            '[SAMP_TIME_2   = 2
            '[CHANNEL_NAME_2= C 02
            'OUT 2
            Dim output3 As String() = s.Split(New String() {"="}, StringSplitOptions.None)
            ' Only the text between the first and second "=" is kept. A line without "=" makes
            ' output3(1) throw.
            val = output3(1)

            Dim channelNumber As Integer

            ' The channel number is whatever follows the last underscore of the key, so keys that
            ' contain underscores themselves, such as SAMP_TIME, still work.
            Dim output4 As String() = output3(0).Split(New String() {"_"}, StringSplitOptions.None)
            Dim ss As String = output4(output4.Length - 1)
            ' CInt accepts surrounding spaces, so "2   " from padded keys converts to 2.
            channelNumber = CInt(ss)

            Return channelNumber
        End Function

        ''' <summary>
        ''' Returns the channel stored under num, adding a new empty one first if needed, so
        ''' repeated keys for one channel all update the same object.
        ''' </summary>
        Public Shared Function GetChannel(cl As SortedList(Of Integer, D9019Channel), num As Integer) As D9019Channel
            If cl.ContainsKey(num) Then
                Return cl.Item(num)
            End If

            Dim newCh As New D9019Channel
            cl.Add(num, newCh)
            Return newCh
        End Function

        ''' <summary>
        ''' Fills l with the logger's data files: a start-list request is acknowledged, then names
        ''' are requested one at a time until a reply comes back with an empty payload. The method
        ''' returns True only from inside the loop.
        ''' </summary>
        Public Function ListFileDati(l As SortedList(Of String, FileDati)) As Boolean
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_EXPLDIR)
            'sotto comando
            cmd.Add(SUBCMD_STARTLIST)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            ' Requires a one-byte payload. The status check below treats 0 as failure.
            If Not ControlResponse(rec, dataRec, CMD_EXPLDIR, SUBCMD_STARTLIST, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("Start list fail")
                Return False
            End If

            cmd = New List(Of Byte)
            'comando
            cmd.Add(CMD_EXPLDIR)
            'sotto comando
            cmd.Add(SUBCMD_REQNAME)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim bLast As Boolean = False
            While Not bLast
                ' A 50 ms pause separates each name request from the one before.
                Threading.Thread.Sleep(50)
                If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                Else
                    'error
                    mMyEx = myTCP.MyEx
                    Return False
                End If
                If Not ControlResponse(rec, dataRec, CMD_EXPLDIR, SUBCMD_REQNAME) Then
                    Return False
                End If

                ' An empty payload means no more files, and that is the only successful exit.
                If rec(2) = 0 Then
                    'end
                    Return True
                End If

                ' Only the low length byte is read, so entries are taken as shorter than 256
                ' bytes.
                Dim payloadLength As Byte = rec(2)

                ' Each entry needs the 4-byte size plus at least one name character.
                If payloadLength < 5 Then
                    mMyEx = New Exception("Too few data")
                    Return False
                End If

                Dim f As New FileDati
                ' The first four payload bytes are the file size, read with the machine's byte
                ' order by BitConverter.
                f.Size = BitConverter.ToUInt32(rec, 4)
                ' The name fills the rest of the payload: payloadLength - 4 bytes starting after
                ' the size.
                f.Nome = ae.GetString(rec, 8, payloadLength - 4)
                Try
                    ' Characters 5-8 of the name are read as year, 9-10 as month and 11-12 as day.
                    ' A name that is too short or not numeric there leaves Data at its default
                    ' value and is still listed.
                    f.Data = New DateTime(f.Nome.Substring(5, 4), f.Nome.Substring(9, 2), f.Nome.Substring(11, 2))
                Catch ex As Exception
                End Try
                ' SortedList.Add throws on a key that is already present, so a name already in l,
                ' including one from an earlier call, raises an exception instead of returning
                ' False.
                l.Add(f.Nome, f)
            End While
            'unreachable
        End Function

        ''' <summary>
        ''' The reply must carry exactly 8 payload bytes: total size, then available size, each a
        ''' 4-byte unsigned integer.
        ''' </summary>
        Public Function SDSize(ByRef TotalSize As UInteger, ByRef AvalSize As UInteger) As Boolean
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_DIMSD)
            'sotto comando
            cmd.Add(SUBCMD_REQDIM)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_DIMSD, SUBCMD_REQDIM, 8) Then
                Return False
            End If

            ' The values start right after the 4-byte header, at offsets 4 and 8.
            TotalSize = BitConverter.ToUInt32(rec, 4)
            AvalSize = BitConverter.ToUInt32(rec, 8)

            Return True
        End Function

        ''' <summary>
        ''' Resets the device's record pointer, sending the same frame and checks as ResetPTR and
        ''' the optional first step of DownloadLastRecords.
        ''' </summary>
        Public Function ResetPointer() As Boolean
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_DOWNLOAD)
            'sotto comando
            cmd.Add(SUBCMD_RESETPTR)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_RESETPTR, 1) Then
                Return False
            End If

            If rec(4) = 0 Then
                mMyEx = New Exception("ResetPointer fail")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Asks the device to delete files in a date range, then polls until it reports the
        ''' deletion finished or 60 seconds pass.
        ''' </summary>
        Public Function DeleteFiles(from As DateTime, [to] As DateTime) As Boolean
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_DELETE)
            'sotto comando
            cmd.Add(SUBCMD_STARTDEL)
            'payload lenght
            cmd.Add(6)
            ' The payload is six bytes: day, month and two-digit year for from, then the same for
            ' to.
            cmd.Add(0)
            'payload
            cmd.Add(from.Day)
            cmd.Add(from.Month)
            ' Year Mod 100 keeps only the last two digits, so the century is not sent.
            cmd.Add(from.Year Mod 100)
            cmd.Add([to].Day)
            cmd.Add([to].Month)
            cmd.Add([to].Year Mod 100)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_DELETE, SUBCMD_STARTDEL, 1) Then
                Return False
            End If

            If rec(4) = 0 Then
                mMyEx = New Exception("Start delete fail")
                Return False
            End If

            cmd = New List(Of Byte)
            'comando
            cmd.Add(CMD_DELETE)
            'sotto comando
            cmd.Add(SUBCMD_ENDDEL)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)
            ' dtStart is taken before the first poll, so the 60-second limit covers the whole
            ' wait, including the request times.
            Dim bDeleted As Boolean = False
            Dim dtStart As DateTime = Now
            While Not bDeleted
                Threading.Thread.Sleep(100)
                If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
                Else
                    'error
                    mMyEx = myTCP.MyEx
                    Return False
                End If
                If Not ControlResponse(rec, dataRec, CMD_DELETE, SUBCMD_ENDDEL, 1) Then
                    Return False
                End If

                ' A zero status means the deletion is still running; any nonzero value means it is
                ' done.
                If rec(4) > 0 Then
                    bDeleted = True
                    Exit While
                End If

                ' The deadline is checked after each poll, so the last poll may finish a little
                ' past 60 seconds.
                If Now > dtStart.AddSeconds(60) Then
                    mMyEx = New Exception("Too long procedure")
                    Return False
                End If

            End While
            Return True
        End Function

        ''' <summary>
        ''' Reads the device clock. IsValid is only set once a reply of the right shape has arrived;
        ''' on a transport or frame failure it and d keep their previous values.
        ''' </summary>
        Public Function ReadRTC(ByRef d As DateTime, ByRef IsValid As Boolean) As Boolean
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_GENERAL)
            'sotto comando
            cmd.Add(SUBCMD_READRTC)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            ' The clock reply must be 17 characters, in the same "dd/MM/yy-HH:mm:ss" layout
            ' WriteRTC sends.
            If Not ControlResponse(rec, dataRec, CMD_GENERAL, SUBCMD_READRTC, 17) Then
                Return False
            End If

            Dim enc As New Text.ASCIIEncoding
            ' dataRec - 4 equals the 17 payload bytes, because ControlResponse has already checked
            ' the total length.
            Dim ds As String = enc.GetString(rec, 4, dataRec - 4)
            Try
                ' Fixed positions: day 0-1, month 3-4, year 6-7 plus 2000, hour 9-10, minute
                ' 12-13, second 15-16. The separator characters are never checked.
                d = New Date(2000 + CInt(ds.Substring(6, 2)), CInt(ds.Substring(3, 2)), CInt(ds.Substring(0, 2)), CInt(ds.Substring(9, 2)), CInt(ds.Substring(12, 2)), CInt(ds.Substring(15, 2)))
            Catch ex As Exception
                ' Non-digit text or an impossible date, such as a 13th month, ends up here with
                ' IsValid False.
                IsValid = False
                Me.mMyEx = ex
                Return False
            End Try
            IsValid = True
            Return True
        End Function

        ''' <summary>
        ''' Sets the device clock to the PC's current local time and expects a nonzero one-byte
        ''' acknowledgment.
        ''' </summary>
        Public Function WriteRTC() As Boolean
            Dim ae As New Text.ASCIIEncoding
            Dim cmd As New List(Of Byte)

            ' Sends the PC's local time as 17 characters, matching the positions ReadRTC expects.
            ' The invariant culture keeps '/' and ':' as separators whatever the PC's culture.
            ComposeBuffer(cmd, CMD_GENERAL, SUBCMD_WRITERTC, ae.GetBytes(Now.ToString("dd/MM/yy-HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)))

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_GENERAL, SUBCMD_WRITERTC, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("WriteRTC Fail")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Asks the device to reboot. Success is a reply with an empty payload. No status byte is
        ''' read, and the connection is not closed here.
        ''' </summary>
        Public Function Reboot() As Boolean
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_GENERAL)
            'sotto comando
            cmd.Add(SUBCMD_REBOOT)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_GENERAL, SUBCMD_REBOOT, 0) Then
                Return False
            End If

            Return True
        End Function


        ''' <summary>
        ''' Sends the same frame and does the same checks as ResetPointer, with a different failure
        ''' message.
        ''' </summary>
        Public Function ResetPTR() As Boolean
            Dim cmd As New List(Of Byte)

            'comando
            cmd.Add(CMD_DOWNLOAD)
            'sotto comando
            cmd.Add(SUBCMD_RESETPTR)
            'payload lenght
            cmd.Add(0)
            cmd.Add(0)

            Dim rec(210) As Byte
            Dim dataRec As Integer = 0

            If myTCP.MessageSendAndWaitTCP(cmd.ToArray, rec, dataRec) Then
            Else
                'error
                mMyEx = myTCP.MyEx
                Return False
            End If
            If Not ControlResponse(rec, dataRec, CMD_DOWNLOAD, SUBCMD_RESETPTR, 1) Then
                Return False
            End If
            If rec(4) = 0 Then
                mMyEx = New Exception("ResetPTR Fail")
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Percentage of the current DownloadFile transfer, readable while the download runs.
        ''' Setting it from outside is overwritten by the next transfer.
        ''' </summary>
        Public Property DownloadProgress As Single Implements IExtDriver.DownloadProgress
            Get
                Return _DownloadProgress
            End Get
            Set(ByVal value As Single)
                _DownloadProgress = value
            End Set
        End Property

        Public Property WriteCompleteMsecs As Integer Implements IBaseDriver.WriteCompleteMsecs

        ''' <summary>
        ''' When True, MessageSendAndWait sends CMD_SENDMODBUS instead of CMD_SENDSMART1 and resizes
        ''' the caller's buffer to the response length.
        ''' </summary>
        Public Property UseModbus() As Boolean = False Implements IExtDriver.UseModbus

        ''' <summary>
        ''' Connect copies this path into the cSM1TCP instance. LogMsg writes to it only when Log is
        ''' True.
        ''' </summary>
        Public Property FileLog As String = "D9019Test.txt" Implements IBaseDriver.FileLog
        Public Property Log As Boolean = False Implements IBaseDriver.Log
    End Class

End Namespace
