Imports System.Net
Imports System.Net.Sockets
Imports CALRAVEL.Nodes
Imports CALRAVEL.Exceptions

''' <summary>
''' The frame rules of DriverSM1W.PicCommand, checked against a responder that answers every
''' request with a reply built or spoiled on purpose: request layout, the XOR checks, ACK/NAK, the
''' reply address, and bytes before STX being skipped.
''' </summary>
Public Class FramingTests
    ''' <summary>
    ''' Checks how the Smart1 Wired driver frames a serial-number read and vets the reply, using a
    ''' loopback TCP responder in place of a device. Frame builds the nested frame with its two XOR
    ''' checks. Responder reads each request, using the length byte to know how much to read, keeps
    ''' it, and writes back whatever the test's reply function builds. ReadSerial runs one real read
    ''' through Nodes against the responder's port and returns the value, or Nothing plus the
    ''' driver's error. Each test pairs a built or spoiled reply with the result the driver must
    ''' give.
    ''' </summary>
    Private Shared Function Xor8(b As IEnumerable(Of Byte)) As Byte
        Dim r As Byte = 0
        For Each x In b
            r = r Xor x
        Next
        Return r
    End Function

    ''' <summary>1D LEN ADDR | n s1 s0 data bcc_in | bcc_out 03</summary>
    Private Shared Function Frame(addr As Byte, s1 As Byte, s0 As Byte, data As Byte()) As List(Of Byte)
        ' The inner part is n, s1, s0, data and its XOR, and the outer part is LEN, ADDR and the
        ' inner part. For example, Frame(5, 0, 7, {}) gives inner {0,0,7,7}, outer {4,5,0,0,7,7}
        ' with XOR 1, so the frame is {1D,4,5,0,0,7,7,1,3}. CByte overflows once data passes 251
        ' bytes.
        Dim inner As New List(Of Byte)({CByte(data.Length), s1, s0})
        inner.AddRange(data)
        inner.Add(Xor8(inner))
        Dim outer As New List(Of Byte)({CByte(inner.Count), addr})
        outer.AddRange(inner)
        Dim f As New List(Of Byte)({&H1D})
        f.AddRange(outer)
        f.Add(Xor8(outer))
        f.Add(&H3)
        Return f
    End Function

    ''' <summary>Answers each request on a loopback port with reply(request); keeps the last request.</summary>
    Private NotInheritable Class Responder
        Implements IDisposable
        Private ReadOnly _listener As New TcpListener(IPAddress.Loopback, 0)
        Public LastRequest As Byte()

        ''' <param name="pause">When above 0, the reply goes out in pieces of 4, 4, 4 and the rest bytes, this many ms apart.</param>
        Public Sub New(reply As Func(Of Byte(), List(Of Byte)), Optional pause As Integer = 0)
            _listener.Start()
            Dim t As New Threading.Thread(
                Sub()
                    ' Stopping the listener makes AcceptTcpClient throw, which ends this loop and
                    ' the thread.
                    Try
                        Do
                            Using c = _listener.AcceptTcpClient(), s = c.GetStream()
                                ' head holds STX and LEN; a connection that yields fewer than two
                                ' bytes is dropped and the next one accepted.
                                Dim head(1) As Byte
                                If s.Read(head, 0, 2) < 2 Then Continue Do
                                ' VB sizes the array by its upper bound, so this reads LEN+3
                                ' bytes: ADDR, the LEN inner bytes, bcc_out and ETX. For the
                                ' 9-byte request above, LEN 4 gives the remaining 7.
                                Dim rest(head(1) + 2) As Byte
                                Dim got = 0
                                While got < rest.Length
                                    Dim n = s.Read(rest, got, rest.Length - got)
                                    If n = 0 Then Exit While
                                    got += n
                                End While
                                LastRequest = head.Concat(rest).ToArray()
                                Dim answer = reply(LastRequest).ToArray()
                                Dim sent = 0
                                ' Split sends need the answer to be at least 12 bytes. The 19-byte
                                ' serial reply goes out as 4, 4, 4 and 7, with a pause before
                                ' every piece but the first.
                                For Each size In If(pause = 0, {answer.Length}, {4, 4, 4, answer.Length - 12})
                                    If sent > 0 Then Threading.Thread.Sleep(pause)
                                    s.Write(answer, sent, size)
                                    sent += size
                                Next
                                Threading.Thread.Sleep(200)
                            End Using
                        Loop
                    Catch ex As SocketException
                    Catch ex As ObjectDisposedException
                    Catch ex As InvalidOperationException
                    End Try
                End Sub)
            ' A background thread does not keep the test process alive if Dispose is never
            ' reached.
            t.IsBackground = True
            t.Start()
        End Sub

        Public ReadOnly Property Port As Integer
            Get
                Return CType(_listener.LocalEndpoint, IPEndPoint).Port
            End Get
        End Property

        Public Sub Dispose() Implements IDisposable.Dispose
            _listener.Stop()
        End Sub
    End Class

    Private Shared Function ReadSerial(port As Integer, ByRef err As CALRAVELException) As String
        Dim nc As NetConfig
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "CALRAVEL.Smart1.Wired.WrapperLib.dll"
        nc.Port.Type = PORT_TYPE.I_NETSCAN1
        nc.Port.Address = "127.0.0.1:" & port
        Dim va As New VarAddress With {.DeviceModel = "DM_C825", .DeviceAddress = "5", .ID = "VAR_SERIAL_NUMBER", .NetConfig = nc}
        Using nodes As New Nodes
            Dim v = nodes.Add(va)
            ' With no retries, the outcome is that of the single exchange the responder answered
            ' and recorded.
            v.ProtocolConfig.Timeouts.Retry = 0
            nodes.Online = True
            Dim r = v.Read(New ArrayList)
            Assert.True(r.WaitForComplete(20000))
            nodes.Online = False
            ' err is Nothing when the read succeeded or failed with some other exception type.
            err = TryCast(r.Error, CALRAVELException)
            Return If(r.Success, CStr(v.Value), Nothing)
        End Using
    End Function

    <Fact>
    Public Sub TheRequestCarriesLengthAddressCommandAndBothChecksums()
        ' The reply echoes the request's address byte req(2). These tests treat C8 as the accepted
        ' reply code and C9 as the NAK.
        Using dev As New Responder(Function(req) Frame(req(2), 0, &HC8, Text.Encoding.ASCII.GetBytes("SN00000005")))
            Dim err As CALRAVELException = Nothing
            Assert.Equal("SN00000005", ReadSerial(dev.Port, err))
            ' serial number read: no data, command 00 07
            Assert.Equal(Frame(5, 0, 7, New Byte() {}).ToArray(), dev.LastRequest)
        End Using
    End Sub

    <Fact>
    Public Sub ASlowReplyIsTakenWhileItsBytesKeepComing()
        ' 600 ms between pieces, 1800 ms in all, against a read timeout of 1000 ms
        Using dev As New Responder(Function(req) Frame(req(2), 0, &HC8, Text.Encoding.ASCII.GetBytes("SN00000005")), 600)
            Dim err As CALRAVELException = Nothing
            Assert.Equal("SN00000005", ReadSerial(dev.Port, err))
        End Using
    End Sub

    <Theory>
    <InlineData("noise before STX", True)>
    <InlineData("NAK", False)>
    <InlineData("inner checksum", False)>
    <InlineData("outer checksum", False)>
    <InlineData("other address", False)>
    Public Sub RepliesAreCheckedBeforeTheirDataIsUsed(spoil As String, accepted As Boolean)
        Dim reply = Function(req As Byte()) As List(Of Byte)
                        Dim f = Frame(If(spoil = "other address", CByte(req(2) + 1), req(2)), 0, If(spoil = "NAK", CByte(&HC9), CByte(&HC8)), Text.Encoding.ASCII.GetBytes("SN00000005"))
                        ' f.Count-3 is bcc_in and f.Count-2 is bcc_out. Because the outer XOR
                        ' covers bcc_in and is not recomputed, spoiling bcc_in leaves both checks
                        ' wrong.
                        If spoil = "inner checksum" Then f(f.Count - 3) = f(f.Count - 3) Xor CByte(1)
                        If spoil = "outer checksum" Then f(f.Count - 2) = f(f.Count - 2) Xor CByte(1)
                        ' The driver must skip these two bytes and start the frame at the 1D that
                        ' follows.
                        If spoil = "noise before STX" Then f.InsertRange(0, {&H55, &HAA})
                        Return f
                    End Function
        Using dev As New Responder(reply)
            Dim err As CALRAVELException = Nothing
            Dim serial = ReadSerial(dev.Port, err)
            If accepted Then
                Assert.Equal("SN00000005", serial)
            Else
                Assert.Null(serial)
                ' Every rejected reply, whatever the spoil, must surface as the same receive
                ' error.
                Assert.Equal(CALRAVEL_ERR.ERR_DRIVER_RECEIVE, err.ErrCode)
            End If
        End Using
    End Sub
End Class
