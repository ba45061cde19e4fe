Imports CALRAVEL.Nodes
Imports CALRAVEL.Exceptions
Imports ZabutLegacy.Calcara

''' <summary>
''' The C308 driver loaded as the program loads it (Nodes.Add with the library's file name) over the
''' 1-Wire stand-in: each test puts its own simulated buttons on its own port. The buttons' clocks
''' run 60 times faster, so a one-minute B21 sample period passes in a second.
''' </summary>
Public Class C308Tests
    ''' <summary>
    ''' ROM addresses of the two simulated buttons. The model test below shows the last two
    ''' characters deciding the model: 21 gives Temp and 41 gives Temp 1F.
    ''' </summary>
    Private Const B21 As String = "00000000C3082121"
    Private Const B22 As String = "00000000C3082241"

    ''' <summary>
    ''' A shared constructor runs before the class is first used, so the timescale variable is set
    ''' before any test loads the driver.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("ONEWIRE_TIMESCALE", "60")
    End Sub

    ''' <summary>
    ''' Puts the given buttons on COM&lt;port&gt; through an environment variable, then adds the var
    ''' through the C308 library and takes the nodes online. A savedFile turns Simulating on, with
    ''' the file path as its settings.
    ''' </summary>
    Private Shared Function Open(nodes As Nodes, port As Integer, buttons As String, model As String, device As String, id As String, Optional savedFile As String = Nothing) As Var
        ' Each port has its own variable, so tests on different ports never see each other's
        ' buttons.
        Environment.SetEnvironmentVariable("ONEWIRE_BUTTONS_COM" & port, buttons)
        Dim nc As NetConfig
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "CALRAVEL.C308.WrapperLib.dll"
        nc.Port.Type = PORT_TYPE.ASYMETRIC_SERIAL_PORT
        nc.Port.Address = "COM" & port
        nc.Port.Settings = "2400,8,None,One"
        ' Nothing means a live device. Any path makes the driver open that file as a saved
        ' mission.
        nc.Simulating = savedFile IsNot Nothing
        nc.SimulatingSettings = savedFile
        Dim va As New VarAddress
        va.DeviceModel = model
        va.DeviceAddress = device
        va.ID = id
        va.NetConfig = nc
        Dim v = nodes.Add(va)
        nodes.Online = True
        Return v
    End Function

    ''' <summary>
    ''' Fails with a timeout message after 20 s, or with the task's own error message when it
    ''' completes without success.
    ''' </summary>
    Private Shared Sub Done(r As TaskAsyncResult)
        Assert.True(r.WaitForComplete(20000), "task timed out")
        Assert.True(r.Success, If(r.Error Is Nothing, "failed", r.Error.Message))
    End Sub

    ''' <summary>
    ''' VAR_SETUP_PARAMS is read again on every call, and its value is cast to the B21 status type.
    ''' Status22 does the same for B22.
    ''' </summary>
    Private Shared Function Status21(dev As CALRAVEL.Nodes.Devices.Device) As Status21New
        Done(dev.ExecuteVarRead("VAR_SETUP_PARAMS"))
        Return CType(dev.Vars.ItemFromID("VAR_SETUP_PARAMS").Value, Status21New)
    End Function

    Private Shared Function Status22(dev As CALRAVEL.Nodes.Devices.Device) As Status22New
        Done(dev.ExecuteVarRead("VAR_SETUP_PARAMS"))
        Return CType(dev.Vars.ItemFromID("VAR_SETUP_PARAMS").Value, Status22New)
    End Function

    ''' <summary>
    ''' VAR_START takes a serialized ArrayList holding a flag and the status. True starts the
    ''' mission, and the B22 test stops it by writing False with the status.
    ''' </summary>
    Private Shared Function Start(dev As CALRAVEL.Nodes.Devices.Device, status As Object) As TaskAsyncResult
        Return dev.ExecuteVarWrite("VAR_START", BinSerializeEx.ObjectToBytes(New ArrayList From {True, status}))
    End Function

    <Fact>
    Public Sub TheStartsScanFindsTheButtonAndItsModel()
        ' Each button model is scanned on its own port, so every scan must find exactly one
        ' device.
        For Each b In {New With {.Port = 31, .Rom = B21, .Model = "C308 Temp Datalogger"}, New With {.Port = 32, .Rom = B22, .Model = "C308 Temp 1F Datalogger"}}
            Environment.SetEnvironmentVariable("ONEWIRE_BUTTONS_COM" & b.Port, b.Rom)
            Dim f As New CALRAVEL.Start.fMain()
            Try
                f.Show()
                f.cmbDeviceType.SelectedItem = "C308"
                f.cmbPortType.SelectedItem = "ASYMETRIC_SERIAL_PORT"
                f.txtAddress.Text = "COM" & b.Port
                f.txtFilePath.Text = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "/"
                f.btnScan.PerformClick()
                Dim until = Date.Now.AddSeconds(30)
                ' The scan is over when the button reads "Scan" again and is enabled, or after 30
                ' s. DoEvents keeps the form handling the scan's updates meanwhile.
                Do While (f.btnScan.Text <> "Scan" OrElse Not f.btnScan.Enabled) AndAlso Date.Now < until
                    Windows.Forms.Application.DoEvents()
                    Threading.Thread.Sleep(20)
                Loop
                ' One more pump so any update still queued from the end of the scan is applied
                ' before the list is checked.
                Windows.Forms.Application.DoEvents()
                Assert.Equal(1, f.lvDevices.Items.Count)
                Assert.Equal(b.Model, f.lvDevices.Items(0).Text)
                Assert.Equal(b.Rom, f.lvDevices.Items(0).SubItems(1).Text)
            Finally
                f.Close()
            End Try
        Next
    End Sub

    <Fact>
    Public Sub AnEmptyBusAnswersTheSerialReadWithATimeout()
        Using nodes As New Nodes
            ' A single space as the button list leaves the bus empty. The read must fail with
            ' CALRAVEL_ERR_TIMEOUT, not another error.
            Dim serial = Open(nodes, 33, " ", "DM_UNKNOWN", "0", "VAR_SERIAL_NUMBER")
            Dim r = serial.Read(New ArrayList)
            Assert.True(r.WaitForComplete(20000))
            Assert.False(r.Success)
            Assert.Equal(CALRAVEL_ERR.CALRAVEL_ERR_TIMEOUT, CType(r.Error, CALRAVELException).ErrCode)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub TheButtonModelComesFromTheFamilyCodeAtTheEndOfTheAddress()
        Assert.Equal("Temp", C308.ButtonModelFromAddressStr(B21))
        Assert.Equal("Temp 1F", C308.ButtonModelFromAddressStr(B22))
        Assert.Equal("Interface", C308.ButtonModelFromAddressStr("0000000000000009"))
        Assert.Equal("Unknown", C308.ButtonModelFromAddressStr("00000000000000A1"))
        ' A one-character address has no two-character ending, so it maps to Unknown like any
        ' unlisted code.
        Assert.Equal("Unknown", C308.ButtonModelFromAddressStr("1"))
    End Sub

    <Fact>
    Public Sub AB22StatusReadsTheClockInLocalTime()
        Using nodes As New Nodes
            Dim v = Open(nodes, 34, B22, "DM_C308_B22", B22, "VAR_SETUP_PARAMS")
            Dim s = Status22(v.Parent)
            Assert.True(s.IsClockEnabled)
            ' The clock is set from real time at 60 times speed, so a few seconds of test stay
            ' well inside ±5 minutes of local time. A clock read as UTC would fail whenever the
            ' local offset is not zero.
            Assert.InRange(s.RTCDate, Now.AddMinutes(-5), Now.AddMinutes(5))
            Assert.Equal(85, s.Config.HighTemp)
            Assert.Equal(-40, s.Config.LowTemp)
            Assert.False(s.Mission.InProgress)
            Assert.False(s.BatteryAlarm)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub TheB22BatteryFlagIsRead()
        Using nodes As New Nodes
            ' The "!" after the ROM in the button list makes the simulated button report a battery
            ' alarm. Both the separate var and the status must show it.
            Dim v = Open(nodes, 35, B22 & "!", "DM_C308_B22", B22, "VAR_BATTERY")
            Done(v.Parent.ExecuteVarRead("VAR_BATTERY"))
            Assert.True(CBool(v.Value))
            Assert.True(Status22(v.Parent).BatteryAlarm)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AB21MissionLogsOneSampleAMinuteUntilStopped()
        Using nodes As New Nodes
            Dim v = Open(nodes, 36, B21, "DM_C308_B21", B21, "VAR_TEMPLOG")
            Dim dev = v.Parent
            Dim s = Status21(dev)
            ' Rate 1 gives one sample a minute of button time, which is one second of real time at
            ' 60 times speed. The 2.5 s sleep therefore gives about two or three samples, and 2 to
            ' 10 are accepted.
            s.Mission.Rate = 1
            s.Mission.Delay = 0
            s.Mission.TimeSync = True
            s.Mission.HighTemp = 30
            s.Mission.LowTemp = 10
            Done(Start(dev, s))
            Threading.Thread.Sleep(2500)
            Done(dev.ExecuteVarRead("VAR_TEMPLOG"))

            Dim st = CType(dev.Vars.ItemFromID("VAR_SETUP_PARAMS").Value, Status21New)
            Assert.True(st.Mission.InProgress)
            Assert.Equal(1, st.Mission.Rate)
            Assert.Equal(30, st.Mission.HighTemp)
            Assert.InRange(st.Mission.FirstSampleDate, Now.AddMinutes(-5), Now.AddMinutes(5))
            ' TempLog holds the samples as a serialized List(Of Single), and its length must equal
            ' MissionSamples in the status.
            Dim log = CType(BinSerializeEx.BytesToObject(dev.GetLogVar("TempLog")), List(Of Single))
            Assert.InRange(log.Count, 2, 10)
            Assert.Equal(log.Count, st.Mission.MissionSamples)

            ' The datalogger's first block holds the samples with their times. The first time
            ' equals FirstSampleDate, and the next is 60 s later in button time.
            Dim block = v.Datalogger.Blocks.Dequeue()
            Dim first = block.Dequeue()
            Dim second = block.Dequeue()
            Assert.Equal(st.Mission.FirstSampleDate, first.Time)
            Assert.Equal(60.0, (second.Time - first.Time).TotalSeconds)
            Assert.Equal(log(0), CSng(first.Value))

            Done(dev.StopMission())
            Assert.False(Status21(dev).Mission.InProgress)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AB22MissionLogsOneSampleARateOfSecondsAtTheChosenResolution()
        Using nodes As New Nodes
            Dim v = Open(nodes, 37, B22, "DM_C308_B22", B22, "VAR_TEMPLOG")
            Dim dev = v.Parent
            Dim s = Status22(dev)
            ' Rate 10 is one sample every 10 s of button time. One real second is 60 s of button
            ' time, so about six samples, and the test asks for at least two.
            s.Mission.Rate = 10
            s.Mission.Delay = 0
            s.Mission.HighTempResolution = True
            s.Mission.HighTemp = 30
            s.Mission.LowTemp = 10
            Done(Start(dev, s))
            Threading.Thread.Sleep(1000)
            Done(dev.ExecuteVarRead("VAR_TEMPLOG"))

            Dim st = CType(dev.Vars.ItemFromID("VAR_SETUP_PARAMS").Value, Status22New)
            Assert.True(st.Mission.InProgress)
            Assert.True(st.Mission.HighTempResolution)
            Assert.Equal(10, st.Mission.Rate)
            Dim log = CType(BinSerializeEx.BytesToObject(dev.GetLogVar("TempLog")), List(Of Single))
            Assert.True(log.Count >= 2, "samples: " & log.Count)
            ' With HighTempResolution set, every logged value must be an exact multiple of 0.0625.
            Assert.All(log, Sub(t) Assert.Equal(0.0, t Mod 0.0625))
            Dim block = v.Datalogger.Blocks.Dequeue()
            Dim first = block.Dequeue()
            Assert.Equal(10.0, (block.Dequeue().Time - first.Time).TotalSeconds)

            ' Writing VAR_START with False and the current status stops the mission.
            Done(dev.ExecuteVarWrite("VAR_START", BinSerializeEx.ObjectToBytes(New ArrayList From {False, st})))
            Assert.False(Status22(dev).Mission.InProgress)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub DisablingTheClockStopsIt()
        Using nodes As New Nodes
            Dim v = Open(nodes, 38, B22, "DM_C308_B22", B22, "VAR_SETUP_PARAMS")
            Dim s = Status22(v.Parent)
            ' VAR_DISABLE_CLOCK takes the status just read, wrapped in a serialized ArrayList.
            Done(v.Parent.ExecuteVarWrite("VAR_DISABLE_CLOCK", BinSerializeEx.ObjectToBytes(New ArrayList From {s})))
            Assert.False(Status22(v.Parent).IsClockEnabled)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub ClearingAB21EndsTheMissionAndEmptiesTheLog()
        Using nodes As New Nodes
            Dim v = Open(nodes, 39, B21, "DM_C308_B21", B21, "VAR_SETUP_PARAMS")
            Dim dev = v.Parent
            Dim s = Status21(dev)
            s.Mission.Rate = 1
            Done(Start(dev, s))
            ' 1.5 s is 90 s of button time, so at least one sample exists before memory is
            ' cleared.
            Threading.Thread.Sleep(1500)
            Assert.True(Status21(dev).Mission.MissionSamples > 0)
            ' ClearMemory must both end the mission and reset the sample count to zero.
            Done(dev.ClearMemory())
            Dim st = Status21(dev)
            Assert.False(st.Mission.InProgress)
            Assert.Equal(0, st.Mission.MissionSamples)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub ThePolledSetupIsReadByTheNode()
        Using nodes As New Nodes
            Dim v = Open(nodes, 40, B21, "DM_C308_B21", B21, "VAR_SETUP_PARAMS")
            ' With Interval 0 and polled monitoring the node reads the var by itself. The loop
            ' waits up to 20 s for the value to become a Status21New.
            v.Interval = 0
            v.VarMon = VAR_MON.VM_POLLED
            Dim until = Date.Now.AddSeconds(20)
            Do Until TypeOf v.Value Is Status21New OrElse Date.Now > until
                Threading.Thread.Sleep(50)
            Loop
            Assert.IsType(Of Status21New)(v.Value)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub ASavedMissionFileOpensFromFile()
        ' The temp file is deleted in the Finally, whether or not the test passes.
        Dim file = IO.Path.GetTempFileName()
        Try
            Dim saved As New CALRAVEL.C308.Nodes.Devices.ButtonContainer21New
            saved.SerialNumber = B21
            saved.Description = "fridge"
            saved.StatusData.Mission.Rate = 5
            saved.StatusData.Mission.MissionSamples = 3
            saved.LogData = New List(Of Single) From {4.5F, 5.0F, 5.5F}
            ' The container is written with BinSerializeEx, the same serializer whose output the
            ' test reads back through the driver below.
            IO.File.WriteAllBytes(file, BinSerializeEx.ObjectToBytes(saved))
            Using nodes As New Nodes
                Dim v = Open(nodes, 41, B21, "DM_C308_B21", B21, "VAR_SETUP_PARAMS", file)
                Dim dev = v.Parent
                ' FromFile, Description, TempLog and FileStatus must all come from the saved
                ' container, even though a live B21 is also on the port.
                Assert.True(CBool(dev.GetLogVar("FromFile")))
                Assert.Equal("fridge", dev.GetLogVar("Description"))
                Assert.Equal(saved.LogData, CType(BinSerializeEx.BytesToObject(dev.GetLogVar("TempLog")), List(Of Single)))
                Assert.Equal(5, CType(BinSerializeEx.BytesToObject(dev.GetLogVar("FileStatus")), Status21New).Mission.Rate)
                nodes.Online = False
            End Using
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
