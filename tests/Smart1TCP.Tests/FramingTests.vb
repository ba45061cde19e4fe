''' <summary>
''' The rules the device jobs rest on: the device float, the frame read back after stray bytes, a
''' frame of more than 255 bytes, the retries of an unanswered request, the UDP reset after repeated
''' failures, and no log file while logging is off.
''' </summary>
Public Class FramingTests

    ''' <summary>
    ''' Port 1001, 500 ms to connect and 300 ms for a reply, so a lost reply fails quickly; retries
    ''' default to 1.
    ''' </summary>
    Private Shared Function Tcp(ip As String, Optional retries As Integer = 1) As cSM1TCP
        Return New cSM1TCP With {.Address = Net.IPAddress.Parse(ip), .Port = 1001, .TimeoutConn = 500, .TimeoutRisp = 300, .NumRetry = retries}
    End Function

    ''' <summary>
    ''' Returns Nothing when SendCommand fails, which the retry test checks with Assert.Null;
    ''' otherwise the reply bytes are read as ASCII text.
    ''' </summary>
    Private Shared Function ReadModel(tcp As cSM1TCP) As String
        Dim reply As Byte() = Nothing
        If Not tcp.SendCommand(New Byte() {10, 0, 3}, Nothing, reply) Then Return Nothing
        Return Text.Encoding.ASCII.GetString(reply)
    End Function

    <Fact>
    Public Sub DeviceFloatsDecodeAndEncode()
        ' The exponent byte comes first. &H80 is 2^1 and &H40 sets the top fraction bit, so 1.5 ×
        ' 2 = 3. For -1.0, &H7F is 2^0 and &H80 in the second byte is the sign.
        Assert.Equal(3.0F, CommonSM1TCP.PicFloattoPC(New Byte() {&H80, &H40, 0, 0}))
        Assert.Equal(-1.0F, CommonSM1TCP.PicFloattoPC(New Byte() {&H7F, &H80, 0, 0}))
        Assert.Equal(0.0F, CommonSM1TCP.PicFloattoPC(New Byte() {0, 0, 0, 0}))
        Dim b As Byte() = Nothing
        CommonSM1TCP.Value.SinglePCtoPicFloat(-1013.25F, b)
        ' 1013.25 is 1.979 × 2^9, so the exponent is 127 + 9 = &H88. The fraction bits &H7D5000
        ' with the sign bit on give &HFD, &H50, 0.
        Assert.Equal(New Byte() {&H88, &HFD, &H50, 0}, b)
        Assert.Equal(-1013.25F, CommonSM1TCP.Value.PicFloattoPC(b))
        CommonSM1TCP.Value.SinglePCtoPicFloat(0, b)
        ' Zero is all four bytes 0 in both directions.
        Assert.Equal(New Byte() {0, 0, 0, 0}, b)
    End Sub

    <Fact>
    Public Sub StrayBytesBeforeTheReplyAreSkipped()
        Using device As New DeviceStandIn(81, "WD", "--noise 3")
            Assert.Equal("WATCHDOG", ReadModel(Tcp(device.Ip(0))))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnansweredRequestIsSentAgainWhileRetriesLast()
        Using device As New DeviceStandIn(82, "WD", "--drop 1")
            Assert.Null(ReadModel(Tcp(device.Ip(0), 0)))
            Assert.Equal("WATCHDOG", ReadModel(Tcp(device.Ip(0), 0)))
        End Using
        Using device As New DeviceStandIn(83, "WD", "--drop 1")
            Assert.Equal("WATCHDOG", ReadModel(Tcp(device.Ip(0), 3)))
        End Using
    End Sub

    <Fact>
    Public Sub TheSixthFailureInARowSendsTheUdpReset()
        ' The muted device answers nothing. Retry 0 means one attempt per read, so each failure
        ' costs about 200 ms.
        Using device As New DeviceStandIn(84, "WD", "--mute"), nodes As New Nodes
            Dim v = nodes.Add(Address(device.Ip(0) & ":1001", "DM_WD", "VAR_FIRMWARE_VERSION"))
            v.ProtocolConfig.Timeouts.ReadTimeoutMsecs = 200
            v.ProtocolConfig.Timeouts.Retry = 0
            nodes.Online = True
            Dim failures = 0
            Dim ar As ZabutLegacy.Calcara.TaskAsyncResult
            Do
                ar = v.Parent.ExecuteVarRead("VAR_FIRMWARE_VERSION")
                Assert.True(ar.WaitForComplete(30000))
                If Not ar.Success Then failures += 1
                Threading.Thread.Sleep(300) ' a read queued while the last one finishes takes its result
            Loop Until ar.Success OrElse failures > 12
            Assert.True(failures >= 6 AndAlso failures <= 12, failures & " failures; " & String.Join("; ", device.Lines))
            Assert.Contains(device.Lines, Function(l) l.StartsWith("UDP-RESET"))
            Assert.Equal("1.2.0", CStr(v.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AFrameOfMoreThan255BytesIsSentAndReadBack()
        Using device As New DeviceStandIn(86, "WD")
            ' This is qualified because VB names are case-insensitive, and a plain Tcp here would
            ' name the local tcp being declared.
            Dim tcp = Smart1TCPTests.FramingTests.Tcp(device.Ip(0))
            ' 600 bytes cannot be counted in one byte. i Mod 256 gives 0 to 255, 0 to 255, then 0
            ' to 87, so a shifted or cut frame shows in the comparison.
            Dim data = Enumerable.Range(0, 600).Select(Function(i) CByte(i Mod 256)).ToArray()
            Dim reply As Byte() = Nothing
            ' 20 with the data, then 10 without it, both on 0, &H2E, write the 600 bytes and read
            ' them back; MyEx's message, if any, becomes the assert text.
            Assert.True(tcp.SendCommand(New Byte() {20, 0, &H2E}, data, reply), tcp.MyEx?.Message)
            Assert.True(tcp.SendCommand(New Byte() {10, 0, &H2E}, Nothing, reply), tcp.MyEx?.Message)
            Assert.Equal(data, reply)
        End Using
    End Sub

    <Fact>
    Public Sub NothingIsLoggedWhileLoggingIsOff()
        ' The Guid keeps the name unique, so a file left by another run cannot make the first
        ' check fail.
        Dim logFile = IO.Path.Combine(IO.Path.GetTempPath(), "smart1tcp-nolog-" & Guid.NewGuid().ToString("N") & ".txt")
        Using device As New DeviceStandIn(85, "WD")
            Dim tcp = Smart1TCPTests.FramingTests.Tcp(device.Ip(0))
            ' A log path alone writes nothing; the file only appears once Log is True.
            tcp.FileLog = logFile
            Assert.Equal("WATCHDOG", ReadModel(tcp))
            Assert.False(IO.File.Exists(logFile))
            tcp.Log = True
            Assert.Equal("WATCHDOG", ReadModel(tcp))
            Assert.True(IO.File.Exists(logFile))
            IO.File.Delete(logFile)
        End Using
    End Sub
End Class
