Imports CALRAVEL.Nodes
Imports CALRAVEL.Smart1.Wired.Commands
Imports ZabutLegacy.Calcara

''' <summary>
''' One job per device family, run as the program runs it: Nodes.Add loads the Smart1 Wired driver
''' by file name, the node's worker sends the frames to the device stand-in over loopback TCP.
''' </summary>
Public Class DeviceJobsTests
    ''' <summary>
    ''' Every job in this class goes through Done. A Nothing result, no completion within 20 s, or a
    ''' failure each fails the test, the last with the job's error text; the result is returned for
    ''' chaining.
    ''' </summary>
    Private Shared Function Done(r As TaskAsyncResult) As TaskAsyncResult
        Assert.NotNull(r)
        Assert.True(r.WaitForComplete(20000), "task did not complete")
        Assert.True(r.Success, If(r.Error Is Nothing, "failed", r.Error.ToString()))
        Return r
    End Function

    Private Shared Function Hex(ParamArray parts As Byte()()) As String
        Return String.Concat(parts.Select(Function(p) BitConverter.ToString(p).Replace("-", "")))
    End Function

    Private Shared Function PicFloat(value As Single) As Byte()
        ' SinglePCtoPicFloat fills the array through its ByRef argument, so starting from Nothing
        ' is enough.
        Dim b As Byte() = Nothing
        CommonSM1W.SinglePCtoPicFloat(value, b)
        Return b
    End Function

    <Fact>
    Public Sub AnUnknownDeviceReportsItsModelAsTheScanReadsIt()
        ' Each address gets its own var on one Nodes. The second Add comes while the nodes are
        ' already online.
        Using dev As New DeviceStandIn("--device 3:C309:SN00000003:1.00", "--device 4:C202-MOVE:SN00000004:02.00"), nodes As New Nodes
            Dim models As New List(Of String)
            For Each address In {3, 4}
                Dim v = nodes.Add(dev.Address(address, "DM_UNKNOWN", "VAR_MODEL"))
                nodes.Online = True
                Done(v.Read(New ArrayList))
                models.Add(CStr(v.Value))
            Next
            ' The models are the ones the --device options name, in address order.
            Assert.Equal({"C309", "C202-MOVE"}, models)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C825SerialNumberIsReadAndWritten()
        Using dev As New DeviceStandIn("--device 5:C825:SN00000005:1.02"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(5, "DM_C825", "VAR_SERIAL_NUMBER"))
            nodes.Online = True
            Done(v.Read(New ArrayList))
            Assert.Equal("SN00000005", CStr(v.Value))
            Done(v.Write(New ArrayList({"SN12345678"})))
            Done(v.Read(New ArrayList))
            Assert.Equal("SN12345678", CStr(v.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C825RealTimeIsDecodedFromTheDeviceFloats()
        ' Setup (0A 01): input type 3 = thermocouple K; real time (0A 00): status, mV, °C, Ω,
        ' output current (counts over 4 mA, 4096 a mA), CJ.
        Dim setup = Hex({3, 0, 0}, New Byte(39) {})
        ' Status 1, then five floats: 1 + 5 × 4 = 21 bytes.
        Dim realTime = Hex({1}, PicFloat(1.25F), PicFloat(21.5F), PicFloat(108.4F), PicFloat(8192.0F), PicFloat(19.0F))
        Using dev As New DeviceStandIn("--device 6:C825:SN00000006:1.02", "--reg 6:0A01:" & setup, "--reg 6:0A00:" & realTime), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(6, "DM_C825", "VAR_REALTIME_PARAMS"))
            nodes.Online = True
            Done(v.Read(New ArrayList))
            Dim rt = CType(v.Value, DeviceSM1WC825.RealTime)
            Assert.Equal(21.5F, rt.Temperature, 3)
            Assert.Equal(1.25F, rt.millivolt, 3)
            Assert.Equal(19.0F, rt.CJ_Temperature, 3)
            Assert.False(rt.isSBD)
            ' The current belongs to the same device but is read in its own job.
            Dim current = v.Parent.Vars.ItemFromID(VARS_SM1W.VAR_CURRENT)
            Done(current.Read(New ArrayList))
            ' 8192 counts on top of 4 mA, at 4096 a mA: 4 + 8192 / 4096 = 6 mA.
            Assert.Equal(6.0F, CSng(current.Value), 3)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C825AnalogInputFollowsAWrittenSetup()
        ' no input type at first (00), so no analog value; then the setup names thermocouple K
        Dim realTime = Hex({1}, PicFloat(1.25F), PicFloat(21.5F), PicFloat(108.4F), PicFloat(0F), PicFloat(19.0F))
        ' New Byte(42) {} holds 43 zero bytes, a setup with no input type.
        Using dev As New DeviceStandIn("--device 6:C825:SN00000006:1.02", "--reg 6:0A01:" & Hex(New Byte(42) {}), "--reg 6:0A00:" & realTime), nodes As New Nodes
            Dim analog = nodes.Add(dev.Address(6, "DM_C825", "VAR_ANALOG_INPUT"))
            Dim setup = analog.Parent.Vars.ItemFromID(VARS_SM1W.VAR_SETUP_PARAMS)
            nodes.Online = True
            ' This first read, with no input type set, only has to complete; its value is not
            ' checked.
            Done(analog.Read(New ArrayList))
            ' Only Input_Type is set. The next analog read then yields the thermocouple
            ' temperature, 21.5, from the same real-time reply.
            Done(setup.Write(New ArrayList({New DeviceSM1WC825.SetupParams With {.Input_Type = DeviceSM1WC825.eInputType.INPUT_TC_K}})))
            Done(analog.Read(New ArrayList))
            Assert.Equal(21.5F, CSng(analog.Value), 3)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C202MoveRelaysAndAlarmDelaysReachTheDevice()
        Using dev As New DeviceStandIn("--device 7:C202-MOVE:SN00000007:02.00"), nodes As New Nodes
            Dim rele2 = nodes.Add(dev.Address(7, "DM_C202MOVE", "VAR_RELE_2"))
            Dim rele1 = rele2.Parent.Vars.ItemFromID(VARS_SM1W.VAR_RELE_1)
            Dim alarms = rele2.Parent.Vars.ItemFromID(VARS_SM1W.VAR_ALARMS)
            nodes.Online = True
            ' Switches relay 2 on, with False and 0 where the pulse test below passes True and
            ' 30000.
            Done(rele2.Write(New ArrayList({True, False, CUShort(0)})))
            Done(rele1.Read(New ArrayList))
            ' Relay 1 reads off, so the write switched relay 2 only.
            Assert.False(CBool(rele1.Value))
            Assert.True(CBool(rele2.Value))

            Dim written As New C202Move_Delay With {.Delay1 = 300, .Delay2 = 5}
            Done(alarms.Write(New ArrayList({written})))
            Done(alarms.Read(New ArrayList))
            Dim delays = CType(alarms.Value, C202Move_Delay)
            ' The read builds its own C202Move_Delay from the device's reply, so equal delays
            ' prove a round trip and not the written object.
            Assert.NotSame(written, delays)
            Assert.Equal(300, delays.Delay1)
            Assert.Equal(5, delays.Delay2)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C118PasswordsAreWrittenAndReadBack()
        Using dev As New DeviceStandIn("--device 8:C118:SN00000008:1.00"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(8, "DM_C118", "VAR_PASSWORD"))
            nodes.Online = True
            Done(v.Write(New ArrayList({New C118Passwords With {.PwdUser = "alfa", .PwdService = "beta12"}})))
            Done(v.Read(New ArrayList))
            Dim pwd = CType(v.Value, C118Passwords)
            ' The fields come back padded, so trailing spaces are trimmed before comparing.
            Assert.Equal("alfa", pwd.PwdUser.TrimEnd())
            Assert.Equal("beta12", pwd.PwdService.TrimEnd())
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C116OutputRangeWrittenTwiceIsReadBackInMilliamperes()
        Using dev As New DeviceStandIn("--device 21:C116:SN00000021:1.00"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(21, "DM_C116_232", "VAR_OUT_PARAMS"))
            nodes.Online = True
            Dim range As New DeviceSM1WC116.OutParams With {.MinPressure = 0, .MaxPressure = 10, .MinCurrent = 4, .MaxCurrent = 20, .SensorBreakdown = 3.6F, .FilterOrder = 2}
            Done(v.Write(New ArrayList({range})))
            ' The same range written a second time must still read back as written once.
            Done(v.Write(New ArrayList({range})))
            Done(v.Read(New ArrayList))
            Dim read = CType(v.Value, DeviceSM1WC116.OutParams)
            ' The Single fields are widened and rounded to 2 places: CDbl(3.6F) is 3.5999999046…,
            ' which rounds to 3.6.
            Assert.Equal({4.0, 20.0, 3.6, 10.0}, {read.MinCurrent, read.MaxCurrent, read.SensorBreakdown, read.MaxPressure}.Select(Function(x) Math.Round(CDbl(x), 2)))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C309DataloggerDownloadFillsTheChannelAndErasesTheMemory()
        ' The record carries day and month but no year. The start is today at 08:00, and both
        ' expected times derive from it.
        Dim start = Date.Now.Date.AddHours(8)
        ' day, month, hour, minute, second, minutes between samples, mission, data bytes; two floats
        Dim record = Hex({CByte(start.Day), CByte(start.Month), 8, 0, 0, 10, 1, 8}, PicFloat(12.5F), PicFloat(13.75F))
        Using dev As New DeviceStandIn("--device 9:C309:SN00000009:1.00", "--record 9:" & record), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(9, "DM_C309", "VAR_DL_CHANNEL1"))
            nodes.Online = True
            Done(v.Read(New ArrayList))
            ' The download yields one block, taken whole. Its samples follow the header's 10
            ' minutes: 08:00, then 08:10.
            Dim block = v.Datalogger.Blocks.Dequeue()
            Assert.NotNull(block)
            Dim first = block.Dequeue()
            Dim second = block.Dequeue()
            Assert.Equal(12.5, CDbl(first.Value), 3)
            Assert.Equal(start, first.Time)
            Assert.Equal(13.75, CDbl(second.Value), 3)
            Assert.Equal(start.AddMinutes(10), second.Time)
            ' The memory was erased at the end: a second download finds nothing.
            Done(v.Read(New ArrayList))
            ' Blocks.Read() reports whether a block is waiting, and gives False after the second
            ' download.
            Assert.False(v.Datalogger.Blocks.Read())
            nodes.Online = False
        End Using
    End Sub

    <Theory>
    <InlineData("DM_C306", "C306")>
    <InlineData("DM_D125", "D125")>
    Public Sub AnalogInputIsRead(model As String, modelText As String)
        ' The 4 bytes of register 0500 come back unchanged as the value, for both models.
        Using dev As New DeviceStandIn("--device 10:" & modelText & ":SN00000010:1.00", "--reg 10:0500:0A1B2C3D"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(10, model, "VAR_ANALOG_INPUT"))
            nodes.Online = True
            Done(v.Read(New ArrayList))
            Assert.Equal(New Byte() {&HA, &H1B, &H2C, &H3D}, CType(v.Value, Byte()))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub D9050DataloggerDownloadEndsWithTheRecordsInTheirChannels()
        Dim start = Date.Now.Date.AddHours(9)
        ' day, month, hour, minute, second, minutes between samples, channel, data bytes; two floats
        Dim header = Function(channel As Byte) New Byte() {CByte(start.Day), CByte(start.Month), 9, 0, 0, 15, channel, 8}
        ' Two records, one for channel 1 and one for channel 2; each must end up in its own
        ' channel's var.
        Using dev As New DeviceStandIn("--device 10:D9050:SN00000010:1.00",
                                       "--record 10:" & Hex(header(1), PicFloat(20.5F), PicFloat(21.25F)),
                                       "--record 10:" & Hex(header(2), PicFloat(55.0F), PicFloat(56.5F))), nodes As New Nodes
            Dim ch1 = nodes.Add(dev.Address(10, "DM_D9050", "VAR_DL_CHANNEL1"))
            Dim ch2 = ch1.Parent.Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2)
            nodes.Online = True
            ' the first request only publishes the channels; a read queued before the node is done
            ' with the previous one takes its result, so reads repeat until the download has run
            Dim until = Date.Now.AddSeconds(20)
            Do
                Done(ch1.Read(New ArrayList))
            Loop Until ch1.Datalogger.Blocks.Read() OrElse Date.Now > until
            ' Each tuple holds a var and its two values as Item1 to Item3. The times are 09:00 and
            ' 09:15 on both channels.
            For Each expected In {(ch1, 20.5, 21.25), (ch2, 55.0, 56.5)}
                Dim block = expected.Item1.Datalogger.Blocks.Dequeue()
                Dim first = block.Dequeue()
                Dim second = block.Dequeue()
                Assert.Equal({expected.Item2, expected.Item3}, {CDbl(first.Value), CDbl(second.Value)})
                Assert.Equal({start, start.AddMinutes(15)}, {first.Time, second.Time})
            Next
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub D125DataloggerDownloadFillsTheHumidityChannel()
        Dim start = Date.Now.Date.AddHours(8)
        ' block bytes, day, month, hour, minute, second, minutes and hours between samples, then the
        ' block from its method byte (2: temperature and humidity): two samples of two floats each,
        ' the first float taking the method byte for its first byte
        Dim record = Hex({16, CByte(start.Day), CByte(start.Month), 8, 0, 0, 10, 0, &H22}, PicFloat(20.0F).Skip(1).ToArray(), PicFloat(55.0F), PicFloat(21.5F), PicFloat(56.5F))
        Using dev As New DeviceStandIn("--device 21:D125:SN00000021:1.00", "--record 21:" & record), nodes As New Nodes
            Dim ch1 = nodes.Add(dev.Address(21, "DM_D125", "VAR_DL_CHANNEL1"))
            nodes.Online = True
            Done(ch1.Read(New ArrayList))
            ' The humidity samples land in channel 2's var, although the read was on channel 1.
            Dim block = ch1.Parent.Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2).Datalogger.Blocks.Dequeue()
            Dim first = block.Dequeue()
            Dim second = block.Dequeue()
            Assert.Equal({55.0, 56.5}, {CDbl(first.Value), CDbl(second.Value)})
            Assert.Equal({start, start.AddMinutes(10)}, {first.Time, second.Time})
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub PT100DataloggerDownloadTimesTheSamplesFromTheStartDateUnderAMonthFirstCulture()
        ' EEPROM: the start date 15/12/2026 08:30:00 (seconds, minutes, hours, day, month, years
        ' since 2000), then three samples in tenths offset by 32768, low byte first: 23.2, -10.0, 25.0
        Dim start As New Date(2026, 12, 15, 8, 30, 0)
        ' The samples decode as follows: &H80E8 is 33000, and 33000 - 32768 = 232 tenths, or 23.2;
        ' &H7F9C is 32668, giving -100, or -10.0; &H80FA is 33018, giving 250, or 25.0.
        Dim eeprom = Hex({0, 30, 8, 15, 12, 26}, {&HE8, &H80, &H9C, &H7F, &HFA, &H80})
        ' clock (0A00): never set, all zero (day 0); trigger time (0A02): one minute;
        ' last address (0A05): 12
        Dim clock = Hex(New Byte(10) {})
        Dim culture = Globalization.CultureInfo.DefaultThreadCurrentCulture
        ' Threads started after this take DefaultThreadCurrentCulture, so the node's work runs
        ' under en-US, where day 15 cannot pass for a month. The Finally puts the old default back
        ' for other tests.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Using dev As New DeviceStandIn("--device 20:PWPT100:SN00000020:1.00", "--eeprom 20:" & eeprom,
                                           "--reg 20:0A00:" & clock, "--reg 20:0A02:000100", "--reg 20:0A05:0C0000"), nodes As New Nodes
                Dim v = nodes.Add(dev.Address(20, "DM_PT100DL", "VAR_TEMPERATURE"))
                v.Interval = 60
                ' the device clock is far from the PC's: each download ends by setting it (0A01),
                ' and the next download reads it again
                v.Datalogger.SyncDeviceWithPCAfterDownload = True
                v.Datalogger.Enabled = True
                nodes.Online = True
                ' Polling with PolledValueIsOld set starts the downloads in the background; the
                ' loop below only collects the blocks they queue.
                v.VarMon = VAR_MON.VM_POLL
                v.PolledValueIsOld = True
                Dim entries As New List(Of StruttureDati.Datalogger.DLEntry)
                Dim until = Date.Now.AddSeconds(30)
                ' Two downloads of three samples each are expected within 30 s, and blocks are
                ' drained as they arrive.
                Do While entries.Count < 6 AndAlso Date.Now < until
                    Do While v.Datalogger.Blocks.Read()
                        Dim block = v.Datalogger.Blocks.Dequeue()
                        Do While block.Read()
                            entries.Add(block.Dequeue())
                        Loop
                    Loop
                    Threading.Thread.Sleep(50)
                Loop
                v.VarMon = VAR_MON.VM_NONE
                Assert.Equal(6, entries.Count)
                For Each i In {0, 3}
                    ' Both batches are timed from the EEPROM start date in one-minute steps,
                    ' 08:30, 08:31 and 08:32, although the clock was set between the downloads.
                    Assert.Equal({start, start.AddMinutes(1), start.AddMinutes(2)}, entries.Skip(i).Take(3).Select(Function(e) e.Time))
                    Assert.Equal({23.2, -10.0, 25.0}, entries.Skip(i).Take(3).Select(Function(e) Math.Round(CDbl(e.Value), 3)))
                Next
                nodes.Online = False
            End Using
        Finally
            Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
        End Try
    End Sub

    <Fact>
    Public Sub PT100ClockReadsAnUnsetClockAsTheFirstOfJanuary2000()
        ' clock (0A00) all zero: the logger's clock was never set, its day byte is 0
        Using dev As New DeviceStandIn("--device 20:PWPT100:SN00000020:1.00", "--reg 20:0A00:" & Hex(New Byte(10) {})), nodes As New Nodes
            Dim clock = nodes.Add(dev.Address(20, "DM_PT100DL", "VAR_DL_TIME"))
            nodes.Online = True
            Done(clock.Read(New ArrayList))
            ' A day byte of 0 is no valid day; the read gives 1 January 2000 instead of failing.
            Assert.Equal(New Date(2000, 1, 1), CDate(clock.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub D9050SetupTableIsWrittenAndReadBack()
        Using dev As New DeviceStandIn("--device 11:D9050:SN00000011:1.00"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(11, "DM_D9050", "VAR_SETUP_PARAMS"))
            nodes.Online = True
            ' ChannelNumber matches the two channels added below.
            Dim table As New SetupTable With {.ChannelNumber = 2, .SamplingTimeMin = 15}
            table.Channels.Add(New TableItem With {.Channel = 1, .DeviceType = 2, .Address = 21, .ProbeType = 2})
            table.Channels.Add(New TableItem With {.Channel = 2, .DeviceType = 2, .Address = 22, .ProbeType = 1})
            Done(v.Write(New ArrayList({table})))
            ' the read fills the var's current table in place: empty it first
            table.SamplingTimeMin = 0
            table.Channels.Clear()
            Done(v.Read(New ArrayList))
            Dim read = CType(v.Value, SetupTable)
            Assert.Equal(15, CInt(read.SamplingTimeMin))
            ' Probe types 2 and 1 read back as "Temperature" and "Millivolt".
            Assert.Equal({"1/21/Temperature", "2/22/Millivolt"}, read.Channels.Select(Function(c) c.Channel & "/" & c.Address & "/" & c.ProbeTypeStr))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub URT485TemperatureHumidityDewPointAndHeaterComeFromOneRead()
        ' Two floats and a heater byte of 1, nine bytes in one register.
        Dim reading = Hex(PicFloat(20.0F), PicFloat(50.0F), {1})
        Using dev As New DeviceStandIn("--device 12:URT485:SN00000012:1.00", "--reg 12:0100:" & reading), nodes As New Nodes
            Dim t = nodes.Add(dev.Address(12, "DM_URT485", "VAR_URT_TEMPERATURE"))
            nodes.Online = True
            ' One temperature read also fills humidity, dew point and heater; none of them is read
            ' on its own.
            Done(t.Read(New ArrayList))
            Dim vars = t.Parent.Vars
            Assert.Equal(20.0F, CSng(t.Value), 3)
            Assert.Equal(50.0F, CSng(vars.ItemFromID(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY).Value), 3)
            Assert.Equal(9.3F, CSng(vars.ItemFromID(VARS_SM1W.VAR_URT_DEWPOINT).Value), 1)
            Assert.True(CBool(vars.ItemFromID(VARS_SM1W.VAR_URT_HEATHER_STATUS).Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C202URTOldFirmwareReadsTemperatureAndHumidityFromEightBytes()
        ' Eight bytes only, with no heater byte after the two floats.
        Dim reading = Hex(PicFloat(20.0F), PicFloat(50.0F))
        Using dev As New DeviceStandIn("--device 13:C202URT:SN00000013:1.00", "--reg 13:0100:" & reading), nodes As New Nodes
            Dim t = nodes.Add(dev.Address(13, "DM_C202URT", "VAR_URT_TEMPERATURE"))
            nodes.Online = True
            Done(t.Read(New ArrayList))
            Assert.Equal(20.0F, CSng(t.Value), 3)
            Assert.Equal(50.0F, CSng(t.Parent.Vars.ItemFromID(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY).Value), 3)
            Assert.Equal(9.3F, CSng(t.Parent.Vars.ItemFromID(VARS_SM1W.VAR_URT_DEWPOINT).Value), 1)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub MeteoDailyRainCountsFromTheRainCounterOfTheFirstReading()
        ' one reply (0B 01): pressure, temperature, humidity, wind speed, wind temperature and rain
        ' counter floats, then the wind direction
        Dim reading = Hex(PicFloat(1013.0F), PicFloat(20.0F), PicFloat(50.0F), PicFloat(3.0F), PicFloat(19.0F), PicFloat(120.0F), {90})
        Using dev As New DeviceStandIn("--device 22:METEO:SN00000022:1.00", "--reg 22:0B01:" & reading), nodes As New Nodes
            Dim rain = nodes.Add(dev.Address(22, "DM_METEODL", "VAR_METEO_LAST_RAIN_FALLEN"))
            nodes.Online = True
            ' the counter does not move after the first reading of the day: no rain today, once a
            ' read has run after it (a read queued while the first one ends takes its result)
            Dim until = Date.Now.AddSeconds(10)
            Do
                Done(rain.Read(New ArrayList))
            Loop Until CSng(rain.Value) = 0 OrElse Date.Now > until
            Assert.Equal(0.0F, CSng(rain.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub WDDataloggerClockAndTriggerTimeAreWrittenAndReadBack()
        Using dev As New DeviceStandIn("--device 14:WATCHDOG:SN00000014:1.00"), nodes As New Nodes
            Dim trigger = nodes.Add(dev.Address(14, "DM_WD", "VAR_DL_TRIGGERTIME"))
            Dim clock = trigger.Parent.Vars.ItemFromID(VARS_SM1W.VAR_DL_TIME)
            nodes.Online = True
            ' The trigger is in seconds, as the windows show 5400 as 90 minutes. 3930 is 65 min 30
            ' s, so the seconds must survive the round trip.
            Done(trigger.Write(New ArrayList({3930.0})))
            Dim time As New Date(2026, 3, 14, 15, 9, 26)
            Done(clock.Write(New ArrayList({time})))
            Done(trigger.Read(New ArrayList))
            Done(clock.Read(New ArrayList))
            Assert.Equal(3930.0, CDbl(trigger.Value))
            ' The clock comes back to the second as written, read after the trigger so each var is
            ' read in its own job.
            Assert.Equal(time, CDate(clock.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C2024OFourRelaysAreSwitchedOneByOne()
        Using dev As New DeviceStandIn("--device 15:C202-4OUT:SN00000015:1.00"), nodes As New Nodes
            Dim rele3 = nodes.Add(dev.Address(15, "DM_C2024O", "VAR_RELE_3"))
            Dim vars = rele3.Parent.Vars
            nodes.Online = True
            Done(rele3.Write(New ArrayList({True, False, CUShort(0)})))
            Done(vars.ItemFromID(VARS_SM1W.VAR_RELE_1).Write(New ArrayList({True, False, CUShort(0)})))
            Done(vars.ItemFromID(VARS_SM1W.VAR_RELE_4).Read(New ArrayList))
            ' Relays 3 and 1 were switched on and 2 and 4 never touched, so each write must show
            ' on its own relay only.
            Assert.Equal({True, False, True, False}, {VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4}.Select(Function(id) CBool(vars.ItemFromID(id).Value)))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C2022I2ORelayTakesAThirtySecondPulse()
        Using dev As New DeviceStandIn("--device 22:C202-2I2O:SN00000022:1.00"), nodes As New Nodes
            Dim rele1 = nodes.Add(dev.Address(22, "DM_C2022I2O", "VAR_RELE_1"))
            nodes.Online = True
            ' On as a pulse of 30000 ms, the thirty seconds in the test's name; the relay reads on
            ' while the pulse lasts.
            Done(rele1.Write(New ArrayList({True, True, CUShort(30000)})))
            Done(rele1.Read(New ArrayList))
            Assert.True(CBool(rele1.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C202DAMWRadioAndSChannelsAreWrittenAndReadBack()
        Using dev As New DeviceStandIn("--device 16:C202-DAMW:SN00000016:1.00"), nodes As New Nodes
            Dim rf = nodes.Add(dev.Address(16, "DM_C202DAMW", "VAR_RF_CHANNEL"))
            nodes.Online = True
            Done(rf.Write(New ArrayList({7})))
            Done(rf.Read(New ArrayList))
            ' The radio channel and the S channel are written and read in separate jobs, each with
            ' its own value, 7 and 14.
            Assert.Equal(7, CInt(rf.Value))
            Dim channel = rf.Parent.Vars.ItemFromID(VARS_SM1W.VAR_SCHANNEL)
            Done(channel.Write(New ArrayList({14})))
            Done(channel.Read(New ArrayList))
            Assert.Equal(14, CInt(channel.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C312ProbeSerialAndFirmwareAreRead()
        Using dev As New DeviceStandIn("--device 17:C312:SN00000017:2.10"), nodes As New Nodes
            Dim sn = nodes.Add(dev.Address(17, "DM_C312", "VAR_SERIAL_NUMBER"))
            Dim fw = sn.Parent.Vars.ItemFromID(VARS_SM1W.VAR_FIRMWARE_VERSION)
            nodes.Online = True
            Done(sn.Read(New ArrayList))
            Done(fw.Read(New ArrayList))
            Assert.Equal("SN00000017", CStr(sn.Value))
            ' Firmware "2.10" rather than the usual "1.00" shows the version text is taken from
            ' the device.
            Assert.Equal("2.10", CStr(fw.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub C312AlarmsWrittenAreKeptAsTheAlarmsValue()
        Using dev As New DeviceStandIn("--device 17:C312:SN00000017:1.00"), nodes As New Nodes
            Dim alarms = nodes.Add(dev.Address(17, "DM_C312", "VAR_ALARMS"))
            ' Ten enabled entries with thresholds 20 to 29.
            Dim written = Enumerable.Range(0, 10).Select(Function(i) New Pritavik_Alarm_Data_Inout With {.enabled = 1, .threshold_value = 20 + i}).ToArray()
            nodes.Online = True
            Done(alarms.Write(New ArrayList({written})))
            ' After the write, the var's value is the written array itself, unlike the C202-MOVE
            ' delays, which a read replaces.
            Assert.Same(written, alarms.Value)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub D9020FirmwareLoadFailsWithoutTheBootloaderTool()
        Using dev As New DeviceStandIn("--device 23:D9020:SN00000023:1.00"), nodes As New Nodes
            Dim load = nodes.Add(dev.Address(23, "DM_D9020", "VAR_LOAD_FIRMWARE"))
            nodes.Online = True
            ' The file name and False travel in one Object array inside the job's list.
            Dim r = load.Write(New ArrayList({New Object() {"fw.hex", False}}))
            Assert.True(r.WaitForComplete(20000), "task did not complete")
            ' The job must end within 20 s and report failure rather than hang.
            Assert.False(r.Success)
            ' the driver has the port back
            Done(load.Parent.Vars.ItemFromID(VARS_SM1W.VAR_SERIAL_NUMBER).Read(New ArrayList))
            nodes.Online = False
        End Using
    End Sub

    ''' <summary>Every device's window, and its load job: firmware and serial number from the device.</summary>
    <Theory>
    <InlineData("DM_EASYLINK", "EASYLINK")>
    <InlineData("DM_C310", "C310")>
    <InlineData("DM_CLF485", "CLF485")>
    <InlineData("DM_C306", "C306")>
    <InlineData("DM_C309P", "C309P")>
    <InlineData("DM_CRF", "CRF-01")>
    <InlineData("DM_D9020", "D9020")>
    <InlineData("DM_D9040", "D9040")>
    <InlineData("DM_D125", "D125")>
    <InlineData("DM_C202R2", "C202R2")>
    <InlineData("DM_C202L2", "C202L2")>
    <InlineData("DM_C202DAM", "C202-DAM")>
    <InlineData("DM_C2022I2O", "C202-2I2O")>
    <InlineData("DM_C2024I", "C202-4I")>
    <InlineData("DM_C312_RADIO_TEST", "C312RT")>
    Public Sub EachDeviceReadsFirmwareAndSerialNumber(model As String, modelText As String)
        ' Address 18, serial SN00000018 and firmware "1.23" come from the --device option and are
        ' checked for each model below.
        Using dev As New DeviceStandIn("--device 18:" & modelText & ":SN00000018:1.23"), nodes As New Nodes
            Dim sn = nodes.Add(dev.Address(18, model, "VAR_SERIAL_NUMBER"))
            Dim fw = sn.Parent.Vars.ItemFromID(VARS_SM1W.VAR_FIRMWARE_VERSION)
            nodes.Online = True
            Done(sn.Read(New ArrayList))
            Done(fw.Read(New ArrayList))
            Assert.Equal("SN00000018", CStr(sn.Value))
            Assert.Equal("1.23", CStr(fw.Value))
            DeviceStandIn.LetTheCoreFindTheWindows()
            ' For every model listed, the window's type name begins with fSM1W; Using closes the
            ' window.
            Using window = CType(sn.Parent.DeviceWindow, Form)
                Assert.StartsWith("fSM1W", window.GetType().Name)
            End Using
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub CLF485AlarmThresholdsAreWrittenAndReadBack()
        Using dev As New DeviceStandIn("--device 19:CLF485:SN00000019:1.00"), nodes As New Nodes
            Dim alarms = nodes.Add(dev.Address(19, "DM_CLF485", "VAR_URT232_OUT1"))
            nodes.Online = True
            ' Eight fields carry distinct values, so a swapped or shifted field shows in the
            ' comparison.
            Dim written As New CLFAlarm With {.DB1 = 300, .DB2 = 2, .A1L1 = 1200, .A1L1type = 1, .A2L1 = 65535, .A2L1type = 0, .A1L2 = 7, .A1L2type = 2}
            Done(alarms.Write(New ArrayList({written})))
            ' the read fills the var's current object in place: empty it first
            written.DB1 = 0 : written.A1L1 = 0 : written.A1L2type = 0
            Done(alarms.Read(New ArrayList))
            Dim read = CType(alarms.Value, CLFAlarm)
            ' DB1, A1L1 and A1L2type were cleared above, so 300, 1200 and 2 can only have come
            ' from the device.
            Assert.Equal({300, 2, 1200, 1, 65535, 0, 7, 2}, {CInt(read.DB1), read.DB2, read.A1L1, read.A1L1type, read.A2L1, read.A2L1type, read.A1L2, read.A1L2type})
            nodes.Online = False
        End Using
    End Sub
End Class
