Imports CALRAVEL.Nodes.Devices
Imports ZabutLegacy.Calcara

''' <summary>
''' Each device's jobs, driven as the program drives them: Nodes.Add loads the driver library by
''' file name, the window's calls go through the device (ExecuteVarRead/Write), the node's worker
''' runs the tasks through the driver's socket against the device stand-in.
''' </summary>
Public Module Driver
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
    Public Function Open(nodes As Nodes, ip As String, model As String, Optional port As Integer = 1001) As Device
        Dim v = nodes.Add(Address(ip & ":" & port, model, "VAR_SERIAL_NUMBER"))
        nodes.Online = True
        Return v.Parent
    End Function

    Public Function Done(ar As TaskAsyncResult) As TaskAsyncResult
        Assert.NotNull(ar)
        Assert.True(ar.WaitForComplete(20000), "task did not complete")
        Assert.True(ar.Success, If(ar.Error Is Nothing, "task failed", ar.Error.Message))
        Return ar
    End Function

    Public Function Read(dev As Device, name As String) As Object
        Done(dev.ExecuteVarRead(name))
        Return dev.Vars.ItemFromID(name).Value
    End Function

    Public Sub Write(dev As Device, name As String, value As Object)
        Done(dev.ExecuteVarWrite(name, value))
    End Sub

    ''' <summary>Polls a var as the node does when a window monitors it, until its datalogger holds blocks.</summary>
    Public Function Download(v As Var, Optional msecs As Integer = 40000) As List(Of StruttureDati.Datalogger.DLEntry)
        v.Datalogger.Enabled = True
        v.Datalogger.DownloadInterval = 1
        v.Interval = 1
        v.VarMon = VAR_MON.VAR_CONT_MON
        Dim entries As New List(Of StruttureDati.Datalogger.DLEntry)
        DeviceStandIn.WaitFor(Function()
                                  Do While v.Datalogger.Blocks.Read()
                                      Dim b = v.Datalogger.Blocks.Dequeue()
                                      Do While b.Read()
                                          entries.Add(b.Dequeue())
                                      Loop
                                  Loop
                                  Return entries.Count > 0
                              End Function, msecs)
        v.VarMon = VAR_MON.VM_NONE
        Return entries
    End Function
End Module

Public Class WatchdogTests
    Implements IDisposable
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
        Assert.True(Math.Abs((before - Date.Now).TotalHours) > 2, "the device clock starts hours off")
        Write(dev, "VAR_DL_TIME", Date.Now)
        Dim after = CDate(Read(dev, "VAR_DL_TIME"))
        Assert.True(Math.Abs((after - Date.Now).TotalSeconds) < 5)
    End Sub

    <Fact>
    Public Sub TheTriggerTimeIsSentAsSeconds()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        Write(dev, "VAR_DL_TRIGGERTIME", CDbl(1 * 3600 + 5 * 60 + 30))
        Assert.Equal(3930.0, CDbl(Read(dev, "VAR_DL_TRIGGERTIME")))
    End Sub

    <Fact>
    Public Sub TheSerialNumberIsWrittenAndATestStartSent()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_WD")
        Write(dev, "VAR_SERIAL_NUMBER", "WD00000042")
        Assert.Equal("WD00000042", Read(dev, "VAR_SERIAL_NUMBER"))
        Write(dev, "VAR_AVVIO", 7)
        Assert.Equal(7, CInt(dev.Vars.ItemFromID("VAR_AVVIO").Value))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class

Public Class ProbeTests
    Implements IDisposable
    Private ReadOnly _device As New DeviceStandIn(21, "PROBEETH,METEO")
    Private ReadOnly _nodes As New Nodes

    <Fact>
    Public Sub RealTimeValuesAreDecoded()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
        Dim rt = CType(Read(dev, "VAR_REALTIME_PARAMS"), RealTimeEP)
        Assert.InRange(rt.Temperature, 16.9F, 23.1F)
        Assert.InRange(rt.Humidity, 51.9F, 58.1F)
        Assert.Equal(3, CInt(rt.Sensornum))
        Assert.InRange(rt.Temperature2, 26.9F, 33.1F)
    End Sub

    <Fact>
    Public Sub TheFirstStartFlagIsSetAndCleared()
        Dim dev = Open(_nodes, _device.Ip(0), "DM_PROBEETH")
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
        Write(dev, "VAR_MICRO_RESET_COUNT", Nothing)
        Write(dev, "VAR_TIMEOUT_RESET_COUNT", Nothing)
        Assert.Equal(0, CInt(Read(dev, "VAR_MICRO_RESET_COUNT")))
        Assert.Equal(0, CInt(Read(dev, "VAR_TIMEOUT_RESET_COUNT")))
    End Sub

    <Fact>
    Public Sub TheGatewayResetTimeoutIsSet()
        Dim dev = Open(_nodes, _device.Ip(1), "DM_D9018")
        Assert.Equal(30, CInt(Read(dev, "VAR_TIMEOUT_RESET_MIN")))
        Write(dev, "VAR_TIMEOUT_RESET_MIN", CUShort(45))
        Assert.Equal(45, CInt(Read(dev, "VAR_TIMEOUT_RESET_MIN")))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class
