Imports CALRAVEL.Nodes.Devices
Imports ZabutLegacy.Calcara

''' <summary>
''' Each device's jobs, driven as the program drives them: Nodes.Add loads the driver library by
''' file name, the window's calls go through the device (ExecuteVarRead/Write), the node's worker
''' runs the tasks through the driver's socket against the device stand-in.
''' </summary>
Public Module Driver
    ''' <summary>
    ''' Points at the Smart1 TCP wrapper library and takes the device address from the host part of
    ''' "host:port": "host:1001" gives device address "host". Simulating is left unset.
    ''' </summary>
    Public Function Address(hostPort As String, model As String, id As String) As VarAddress
        Dim nc As NetConfig
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "CALRAVEL.Smart1.TCP.WrapperLib.dll"
        nc.Port.Type = PORT_TYPE.PT_TCP
        nc.Port.Address = hostPort
        Dim va As New VarAddress
        va.DeviceModel = model
        va.DeviceAddress = hostPort.Split(":"c)(0)
        va.ID = id
        va.NetConfig = nc
        Return va
    End Function

    ''' <summary>The device of that model at ip, its node online.</summary>
    Public Function Open(nodes As Nodes, ip As String, model As String, Optional port As Integer = 1001, Optional id As String = "VAR_SERIAL_NUMBER") As Device
        Dim v = nodes.Add(Address(ip & ":" & port, model, id))
        nodes.Online = True
        Return v.Parent
    End Function

    ''' <summary>
    ''' Waits up to 20 s. When the task fails, the assert message carries the task's own error
    ''' message if it has one. Returning ar lets callers chain on it.
    ''' </summary>
    Public Function Done(ar As TaskAsyncResult) As TaskAsyncResult
        Assert.NotNull(ar)
        Assert.True(ar.WaitForComplete(20000), "task did not complete")
        Assert.True(ar.Success, If(ar.Error Is Nothing, "task failed", ar.Error.Message))
        Return ar
    End Function

    ''' <summary>
    ''' Goes through the device's ExecuteVarRead as the window does, then returns the cached Value
    ''' of the var with that ID. That value is whatever the driver decoded, so callers cast it
    ''' (CDate, RealTimeEP, SetupTable, Byte()).
    ''' </summary>
    Public Function Read(dev As Device, name As String) As Object
        Done(dev.ExecuteVarRead(name))
        Return dev.Vars.ItemFromID(name).Value
    End Function

    Public Sub Write(dev As Device, name As String, value As Object)
        Done(dev.ExecuteVarWrite(name, value))
    End Sub

    ''' <summary>Polls a var as the node does when a window monitors it, until its datalogger holds blocks.</summary>
    Public Function Download(v As Var, Optional msecs As Integer = 40000) As List(Of StruttureDati.Datalogger.DLEntry)
        ' Enables the datalogger, sets download and poll intervals to 1, and switches on
        ' continuous monitoring, so the node keeps polling the var on its own.
        v.Datalogger.Enabled = True
        v.Datalogger.DownloadInterval = 1
        v.Interval = 1
        v.VarMon = VAR_MON.VAR_CONT_MON
        Dim entries As New List(Of StruttureDati.Datalogger.DLEntry)
        ' The lambda drains every queued block and every entry in each block. It returns True once
        ' any entry has arrived, and entries accumulate across calls because the list lives
        ' outside it. The lambda is handed to WaitFor with the time limit.
        DeviceStandIn.WaitFor(Function()
                                  Do While v.Datalogger.Blocks.Read()
                                      Dim b = v.Datalogger.Blocks.Dequeue()
                                      Do While b.Read()
                                          entries.Add(b.Dequeue())
                                      Loop
                                  Loop
                                  Return entries.Count > 0
                              End Function, msecs)
        ' Monitoring is set back to VM_NONE before returning. The list comes back even if empty,
        ' leaving the count assertion to the caller.
        v.VarMon = VAR_MON.VM_NONE
        Return entries
    End Function
End Module

''' <summary>
''' xUnit builds a new instance for each test. Each test in this and the following fixtures
''' therefore gets its own device and Nodes, torn down in Dispose.
''' </summary>
Public Class WatchdogTests
    Implements IDisposable
    ''' <summary>
    ''' Ip(i) is the address serving the i-th model in the comma list. With only "WD" listed, Ip(0)
    ''' is the watchdog.
    ''' </summary>
    Private ReadOnly _device As New DeviceStandIn(11, "WD")
    Private ReadOnly _nodes As New Nodes

    <Fact>
    Public Sub FirmwareAndSerialAreRead()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        Assert.Equal("1.2.0", Read(dev, "VAR_FIRMWARE_VERSION"))
        Assert.Equal("SN00000011", Read(dev, "VAR_SERIAL_NUMBER"))
    End Sub

    <Fact>
    Public Sub TheClockIsShownAndSyncedToThePc()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        Dim before = CDate(Read(dev, "VAR_DL_TIME"))
        ' The clock must start more than two hours off the PC's, so the check after the write
        ' proves the write rather than a coincidence.
        Assert.True(Math.Abs((before - Date.Now).TotalHours) > 2, "the device clock starts hours off")
        Write(dev, "VAR_DL_TIME", Date.Now)
        Dim after = CDate(Read(dev, "VAR_DL_TIME"))
        Assert.True(Math.Abs((after - Date.Now).TotalSeconds) < 5)
    End Sub

    <Fact>
    Public Sub TheTriggerTimeIsSentAsSeconds()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        ' 1 h 5 min 30 s is 3600 + 300 + 30 = 3930 s. Reading back 3930.0 shows the value is kept
        ' as seconds.
        Write(dev, "VAR_DL_TRIGGERTIME", CDbl(1 * 3600 + 5 * 60 + 30))
        Assert.Equal(3930.0, CDbl(Read(dev, "VAR_DL_TRIGGERTIME")))
    End Sub

    <Fact>
    Public Sub TheSerialNumberIsWrittenAndATestStartSent()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        Write(dev, "VAR_SERIAL_NUMBER", "WD00000042")
        Assert.Equal("WD00000042", Read(dev, "VAR_SERIAL_NUMBER"))
        Write(dev, "VAR_AVVIO", 7)
        ' Checked on the var's cached Value rather than by a read: the write alone leaves 7 there.
        Assert.Equal(7, CInt(dev.Vars.ItemFromID("VAR_AVVIO").Value))
    End Sub

    ''' <summary>
    ''' Takes the nodes offline, disposes them, then disposes the device. Every fixture here keeps
    ''' this order.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class ProbeTests
    Implements IDisposable
    ''' <summary>
    ''' Two models: Ip(0) serves the probe and Ip(1) the weather station.
    ''' </summary>
    Private ReadOnly _device As New DeviceStandIn(21, "PROBEETH,METEO")
    Private ReadOnly _nodes As New Nodes

    <Fact>
    Public Sub RealTimeValuesAreDecoded()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
        Dim rt = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeEP)
        ' The readings vary between reads, so ranges are checked. Only the sensor count is exact.
        Assert.InRange(rt.Temperature, 16.9F, 23.1F)
        Assert.InRange(rt.Humidity, 51.9F, 58.1F)
        Assert.Equal(3, CInt(rt.Sensornum))
        Assert.InRange(rt.Temperature2, 26.9F, 33.1F)
    End Sub

    <Fact>
    Public Sub TheFirstStartFlagIsSetAndCleared()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
        ' Writing True then False to VAR_AVVIO sets and clears the First field of the real-time
        ' block, which is re-read after each write.
        Write(dev, "VAR_AVVIO", True)
        Assert.Equal(1, CInt(CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeEP).First))
        Write(dev, "VAR_AVVIO", False)
        Assert.Equal(0, CInt(CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeEP).First))
    End Sub

    <Fact>
    Public Sub TheSerialNumberIsWritten()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
        Write(dev, "VAR_SERIAL_NUMBER", "PE00000077")
        Assert.Equal("PE00000077", Read(dev, "VAR_SERIAL_NUMBER"))
    End Sub

    <Fact>
    Public Sub ThePolledChannelDownloadsTheEeprom()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
        Dim entries = Download(dev.Vars.ItemFromID("VAR_DL_CHANNEL1"))
        Assert.Equal(6, entries.Count)
        Assert.All(entries, Sub(e) Assert.InRange(CSng(e.Value), 16.9F, 23.1F))
        ' Six records are expected, and consecutive ones are 600 s (10 minutes) apart.
        Assert.Equal(600.0, (entries(1).Time - entries(0).Time).TotalSeconds)
    End Sub

    <Fact>
    Public Sub WeatherRealTimeValuesAreDecoded()
        Dim dev = Open(_nodes, _device.Ip(1), "DM_METEO")
        Dim rt = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeMeteo)
        Assert.Equal(1013.25F, rt.Pressure)
        Assert.Equal(1.2F, rt.Rain)
        Assert.InRange(CInt(rt.WindDir), 0, 15)
        Assert.InRange(rt.Temperature, 16.9F, 23.1F)
    End Sub

    <Fact>
    Public Sub WeatherReadFlashDownloadsTheDatalogger()
        Dim dev = Open(_nodes, _device.Ip(1), "DM_METEO")
        ' Channel 5's datalogger is enabled before the reads, yet only channel 3 is read. The four
        ' values must still land on channel 5, exactly and in order.
        Dim ch5 = dev.Vars.ItemFromID("VAR_DL_CHANNEL5")
        ch5.Datalogger.Enabled = True
        Done(dev.ExecuteVarRead("VAR_DL_CHANNEL3"))  ' the first download only marks the start
        Done(dev.ExecuteVarRead("VAR_DL_CHANNEL3"))
        Dim values As New List(Of Single)
        Do While ch5.Datalogger.Blocks.Read()
            Dim b = ch5.Datalogger.Blocks.Dequeue()
            Do While b.Read()
                values.Add(CSng(b.Dequeue().Value))
            Loop
        Loop
        Assert.Equal({1010.0F, 1011.0F, 1012.0F, 1013.0F}, values.ToArray())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class DataloggerTests
    Implements IDisposable
    Private ReadOnly _device As New DeviceStandIn(31, "D9050,D9018")
    Private ReadOnly _nodes As New Nodes

    <Fact>
    Public Sub TheChannelTableIsWrittenAndReadBack()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_D9050")
        ' The table is serialised with ObjectToBytes for the write, and the read returns a decoded
        ' SetupTable, so both directions of the encoding are checked.
        Dim table As New SetupTable With {.ChannelNumber = 2, .SamplingTimeMin = 5, .SamplingTimeSec = 0, .DlEnabled = 1}
        table.Channels = New List(Of TableItem) From {
            New TableItem With {.Channel = 1, .DeviceType = 2, .Address = 17, .ProbeType = 1},
            New TableItem With {.Channel = 2, .DeviceType = 3, .Address = 18, .ProbeType = 2}}
        Write(dev, "VAR_SETUP_PARAMS", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(table))
        Dim back = CType(Read(dev, "VAR_SETUP_PARAMS"), SetupTable)
        Assert.Equal(2, CInt(back.ChannelNumber))
        Assert.Equal(5, CInt(back.SamplingTimeMin))
        Assert.Equal(18, CInt(back.Channels(1).Address))
        Assert.Equal(2, CInt(back.Channels(1).ProbeType))
    End Sub

    <Fact>
    Public Sub TheAttachedProbesAreScanned()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_D9050")
        Dim tab = CType(Read(dev, "VAR_PROBE_TAB"), Byte())
        Assert.Equal(New Byte() {1, 1, 1, 1, 2, 1, 2, 1}, tab)
    End Sub

    <Fact>
    Public Sub ThePolledChannelsDownloadTheEeprom()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_D9050")
        Dim ch2 = dev.Vars.ItemFromID("VAR_DL_CHANNEL2")
        ' Only channel 1 is polled, but channel 2 has its datalogger enabled. It must also receive
        ' a block within 5 s, with a value in its own range.
        ch2.Datalogger.Enabled = True
        Dim entries = Download(dev.Vars.ItemFromID("VAR_DL_CHANNEL1"))
        Assert.Equal(6, entries.Count)
        Assert.True(DeviceStandIn.WaitFor(Function() ch2.Datalogger.Blocks.Read(), 5000), "channel 2 got its block too")
        Assert.InRange(CSng(ch2.Datalogger.Blocks.Dequeue().Dequeue().Value), 26.9F, 33.1F)
    End Sub

    <Fact>
    Public Sub TheGatewayCountersAreReadAndReset()
        Dim dev = Open(_nodes, _device.Ip(1), "DM_D9018")
        Assert.Equal(3, CInt(Read(dev, "VAR_MICRO_RESET_COUNT")))
        Assert.Equal(5, CInt(Read(dev, "VAR_TIMEOUT_RESET_COUNT")))
        ' Writing Nothing to each counter resets it, so the 3 and 5 read earlier become 0.
        Write(dev, "VAR_MICRO_RESET_COUNT", Nothing)
        Write(dev, "VAR_TIMEOUT_RESET_COUNT", Nothing)
        Assert.Equal(0, CInt(Read(dev, "VAR_MICRO_RESET_COUNT")))
        Assert.Equal(0, CInt(Read(dev, "VAR_TIMEOUT_RESET_COUNT")))
    End Sub

    <Fact>
    Public Sub TheGatewayResetTimeoutIsSet()
        Dim dev = Open(_nodes, _device.Ip(1), "DM_D9018")
        Assert.Equal(30, CInt(Read(dev, "VAR_TIMEOUT_RESET_MIN")))
        ' Starts at 30, is written as a UShort 45, and reads back as 45.
        Write(dev, "VAR_TIMEOUT_RESET_MIN", CUShort(45))
        Assert.Equal(45, CInt(Read(dev, "VAR_TIMEOUT_RESET_MIN")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class PulseCounterTests
    Implements IDisposable
    Private ReadOnly _device As New DeviceStandIn(41, "IMPCOUNT")
    Private ReadOnly _nodes As New Nodes

    <Fact>
    Public Sub RealTimeCountersAreReadAndCleared()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        Dim first = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeCountStruct)
        Assert.Equal(2.5F, first.Counters(1).Medio)
        Assert.Equal(1, CInt(first.DigIn(0)))
        Threading.Thread.Sleep(300) ' a read queued while the last one finishes takes its result
        Dim second = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeCountStruct)
        ' Totale must grow between two reads, showing the device keeps counting. After VAR_RESET
        ' it must fall below the second reading.
        Assert.True(second.Counters(3).Totale > first.Counters(3).Totale)
        Write(dev, "VAR_RESET", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(New Offsets With {.choice = 15}))
        Threading.Thread.Sleep(300)
        Dim cleared = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeCountStruct)
        Assert.True(cleared.Counters(3).Totale < second.Counters(3).Totale)
    End Sub

    <Fact>
    Public Sub TheKFactorsAndCounterTypesAreWrittenAndReadBack()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        ' The read struct is edited in three fields and written back whole, so the fields left
        ' alone travel unchanged.
        Dim setup = CType(Read(dev, "VAR_SETUP_PARAMS"), KfactorStruct)
        Assert.Equal(1.0F, setup.K(0).K)
        setup.K(2).K = 0.125F
        setup.K(2).Type = 3
        setup.K(1).TimeH = 6
        Write(dev, "VAR_SETUP_PARAMS", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(setup))
        Dim back = CType(Read(dev, "VAR_SETUP_PARAMS"), KfactorStruct)
        Assert.Equal(0.125F, back.K(2).K)
        Assert.Equal(3, CInt(back.K(2).Type))
        Assert.Equal(6, CInt(back.K(1).TimeH))
    End Sub

    ''' <summary>A device that reports the old firmware 0.0.2 takes the setup as 21 bytes.</summary>
    <Fact>
    Public Sub AnOldFirmwareTakesTheShortSetup()
        ' A raw cSM1TCP client talks to the device directly, outside the node, before the driver
        ' opens it. The driver must then read firmware "0.0.2".
        Dim tcp As New cSM1TCP With {.Address = Net.IPAddress.Parse(_device.Ip(0))}
        Dim reply As Byte() = Nothing
        Assert.True(tcp.SendCommand(New Byte() {&H14, 0, 2}, Text.Encoding.ASCII.GetBytes("0.0.2"), reply))
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        Assert.Equal("0.0.2", Read(dev, "VAR_FIRMWARE_VERSION"))
        Dim setup = CType(Read(dev, "VAR_SETUP_PARAMS"), KfactorStruct)
        setup.K(2).K = 0.125F
        Write(dev, "VAR_SETUP_PARAMS", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(setup))
        ' The device is queried on the same raw connection after the driver's write. The reply
        ' must be 21 bytes, with bytes 8 to 11 decoding through PicFloattoPC to the written 0.125.
        Assert.True(tcp.SendCommand(New Byte() {10, 0, &H2E}, Nothing, reply))
        Assert.Equal(21, reply.Length)
        Assert.Equal(0.125F, CommonSM1TCP.Value.PicFloattoPC(reply.Skip(8).Take(4).ToArray()))
    End Sub

    <Fact>
    Public Sub ThePrinterSettingsAreWrittenAndReadBack()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        ' Read through the var itself instead of ExecuteVarRead. The unit strings are four
        ' characters padded with spaces, as "m3  " and "kWh " show.
        Done(dev.Vars.ItemFromID("VAR_PRINTER_SETTINGS").Read(New ArrayList))
        Dim ps = CType(dev.Vars.ItemFromID("VAR_PRINTER_SETTINGS").Value, PrintSettings)
        Assert.Equal("m3  ", ps.Counters(0).UM)
        ps.Counters(2).UM = "kWh "
        ps.Counters(2).EnTotale = False
        ps.Intestazione_1 = "PLANT 7"
        Write(dev, "VAR_PRINTER_SETTINGS", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(ps))
        Done(dev.Vars.ItemFromID("VAR_PRINTER_SETTINGS").Read(New ArrayList))
        Dim back = CType(dev.Vars.ItemFromID("VAR_PRINTER_SETTINGS").Value, PrintSettings)
        Assert.Equal("kWh ", back.Counters(2).UM)
        Assert.False(back.Counters(2).EnTotale)
        ' Only the start of the heading is compared, so whatever follows "PLANT 7" in the
        ' read-back field does not matter.
        Assert.StartsWith("PLANT 7", back.Intestazione_1)
    End Sub

    <Fact>
    Public Sub ThePolledChannelDownloadsTheCounterRecords()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        ' The var is looked up by the number 260 instead of a name. Polling channel 1 must also
        ' put a block holding 0.5 on it within 10 s.
        Dim media1 = dev.Vars.ItemFromID(260)
        Download(dev.Vars.ItemFromID("VAR_DL_CHANNEL1"))
        Assert.True(DeviceStandIn.WaitFor(Function() media1.Datalogger.Blocks.Read(), 10000), "the record reached the first mean")
        Assert.Equal(0.5F, CSng(media1.Datalogger.Blocks.Dequeue().Dequeue().Value))
    End Sub

    <Fact>
    Public Sub TheMeansAndTheLastChannelsAreRead()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_IMPCOUNT")
        Done(dev.Vars.ItemFromID("VAR_VALUE").Read(New ArrayList))
        Assert.IsType(Of MediaCount)(dev.Vars.ItemFromID("VAR_VALUE").Value)
        ' A read of channel 29 must also complete successfully.
        Done(dev.ExecuteVarRead("VAR_DL_CHANNEL29"))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class SdDataloggerTests
    Implements IDisposable
    Private ReadOnly _device As DeviceStandIn
    Private ReadOnly _nodes As Nodes

    Public Sub New()
        ' Deletes the XML files in the output folder that match this device's pattern before the
        ' device exists, so files left by earlier runs cannot affect these tests.
        For Each f In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*127.0.0.5*.xml")
            IO.File.Delete(f)
        Next
        ' The size option here is large. SdCardFullTests passes 4 so that its card fills up.
        _device = New DeviceStandIn(51, "D9019", "--sd-kb 1000000")
        _nodes = New Nodes
    End Sub

    <Fact>
    Public Sub TheChannelListIsReadFromTheCard()
        ' The second channel gets a sampling time and an address above 127.
        Dim file = IO.Path.Combine(DeviceStandIn.SdFolder(_device.First), "FileChSMART1.dat")
        ' The file is edited before the device is opened, so the driver's read sees the changed
        ' record. The test then expects SAMP_TIME 180 and ADDRESS 200 on the second channel.
        Dim records = IO.File.ReadAllBytes(file)
        records(128) = 180
        records(128 + 61) = 200
        IO.File.WriteAllBytes(file, records)
        Dim dev = Open(_nodes, _device.Ip(0), "DM_D9019", 7945, "VAR_SETUP_PARAMS")
        Dim channels = CType(Read(dev, "VAR_SETUP_PARAMS"), D9019Channel())
        Assert.Equal({"Temperature", "Humidity"}, channels.Select(Function(c) c.CHANNEL_NAME).ToArray())
        Assert.Equal(180, channels(1).SAMP_TIME)
        Assert.Equal(200, channels(1).ADDRESS)
        Assert.Equal("%", channels(1).UnitMis)
    End Sub

    <Fact>
    Public Sub TheRecordsAreDownloadedAndTheClockRewritten()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_D9019", 7945, "VAR_SETUP_PARAMS")
        Dim entries = Download(dev.Vars.ItemFromID("VAR_DL_CHANNEL1"))
        Assert.True(entries.Count > 24, "yesterday's file and today's records")
        Assert.All(entries, Sub(e) Assert.InRange(CDbl(e.Value), 21.9, 28.1))
        ' A separate RalravikTCPD9019 connection reads the clock after the download. Being within
        ' 2 minutes of the PC shows the download rewrote it.
        Dim sd As New RalravikTCPD9019 With {.Address = Net.IPAddress.Parse(_device.Ip(0)), .Port = 7945}
        Assert.True(sd.Connect())
        Dim t As Date, valid As Boolean
        Assert.True(sd.ReadRTC(t, valid))
        sd.Disconnect()
        Assert.True(Math.Abs((t - Date.Now).TotalMinutes) < 2, "the drifting clock was rewritten")
    End Sub

    <Fact>
    Public Sub TheClockIsWrittenWhateverThePcsCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' German culture formats dates differently. The clock write and read must still land
        ' within 2 minutes, and the Finally restores the thread's culture for later tests.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim sd As New RalravikTCPD9019 With {.Address = Net.IPAddress.Parse(_device.Ip(0)), .Port = 7945}
            Assert.True(sd.Connect())
            Assert.True(sd.WriteRTC())
            Dim t As Date, valid As Boolean
            Assert.True(sd.ReadRTC(t, valid))
            sd.Disconnect()
            Assert.True(Math.Abs((t - Date.Now).TotalMinutes) < 2)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class SdCardFullTests
    <Fact>
    Public Sub TheOldestDaysAreDeletedWhenTheCardFillsUp()
        ' Same cleanup as the SD fixture, for this device's files.
        For Each f In IO.Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*127.0.0.56*.xml")
            IO.File.Delete(f)
        Next
        Using device As New DeviceStandIn(56, "D9019", "--sd-kb 4"), nodes As New Nodes
            Dim dev = Open(nodes, device.Ip(0), "DM_D9019", 7945, "VAR_SETUP_PARAMS")
            Download(dev.Vars.ItemFromID("VAR_DL_CHANNEL1"))
            ' Waits up to 10 s for the device to log a line starting "DELETED Data_" followed by
            ' yesterday's date as yyyyMMdd.
            Assert.True(DeviceStandIn.WaitFor(Function() device.Lines.Any(Function(l) l.StartsWith("DELETED Data_" & Date.Now.AddDays(-1).ToString("yyyyMMdd"))), 10000))
            nodes.Online = False
        End Using
    End Sub
End Class

Public Class ScanTests
    <Fact>
    Public Sub AnUnknownDeviceReadsEachModel()
        ' Seven models, so Ip(0) to Ip(6) each serve one of them in list order.
        Using device As New DeviceStandIn(61, "WD,D9050,PROBEETH,IMPCOUNT,METEO,D9018,D9019"), nodes As New Nodes
            Dim models As New List(Of String)
            For i = 0 To 6
                ' A DM_UNKNOWN var reads VAR_MODEL at each address, and Online is set after each
                ' Add. The names must follow the list order: WD reports "WATCHDOG" and METEO
                ' "METEODL".
                Dim v = nodes.Add(Address(device.Ip(i) & ":1001", "DM_UNKNOWN", "VAR_MODEL"))
                nodes.Online = True
                Done(v.Read(New ArrayList))
                models.Add(CStr(v.Value))
            Next
            Assert.Equal({"WATCHDOG", "D9050", "PROBEETH", "IMPCOUNT", "METEODL", "D9018", "D9019"}, models.ToArray())
            nodes.Online = False
        End Using
    End Sub
End Class
