''' <summary>
''' Demo mode through the start's window: with Demo mode ticked, the scan of each driver lists a
''' simulated device, and opening it shows its window over values that the simulation made.
''' </summary>
Public Class StartDemoTests

    ''' <summary>Scans address 1 of the serial port in demo mode and returns the window once done.</summary>
    Private Shared Function DemoScan(deviceType As String, portType As String, port As String, simulating As String) As CALRAVEL.Start.fMain
        Dim f As New CALRAVEL.Start.fMain()
        f.Show()
        f.cmbDeviceType.SelectedItem = deviceType
        f.cmbPortType.SelectedItem = portType
        f.txtAddress.Text = port
        f.nudFrom.Value = 1
        f.nudTo.Value = 1
        f.chkDemo.Checked = True
        f.txtSimulating.Text = simulating
        f.btnScan.PerformClick()
        Assert.True(StartTests.PumpUntil(Function() f.btnScan.Text = "Scan" AndAlso f.btnScan.Enabled, 60), "scan did not complete")
        Return f
    End Function

    ''' <summary>
    ''' Opens the first device found as a user does and waits for the simulated var's value to
    ''' change: the node's simulator samples a sine every 10 s (the var's interval).
    ''' </summary>
    Private Shared Sub OpenAndSeeValuesChange(f As CALRAVEL.Start.fMain, varId As String)
        Dim device = f.OpenDevice(CType(f.lvDevices.Items(0).Tag, CALRAVEL.NetScanLibrary.ScanResults))
        Assert.True(device IsNot Nothing, f.txtInfo.Text)
        Assert.True(CType(device.DeviceWindow, Form).Visible)
        Dim v = device.Vars.ItemFromID(varId)
        Assert.IsAssignableFrom(Of CALRAVEL.Simulate.Vars.SimVar)(v)
        Dim first = CSng(v.Value)
        Assert.True(StartTests.PumpUntil(Function() CSng(v.Value) <> first, 30), varId & " did not change from " & first)
        ' A read, as the window makes one, succeeds and leaves the simulated value.
        Dim simulated = CSng(v.Value)
        Dim r = device.ExecuteVarRead(varId)
        Assert.True(r.WaitForComplete(20000) AndAlso r.Success, varId & " read failed")
        Assert.Equal(simulated, CSng(v.Value))
    End Sub

    ''' <summary>Smart1 Wired: the probe the settings name; Smart1 Modbus: no serial port is opened (the link named does not exist).</summary>
    <Theory>
    <InlineData("SMART1_WIRED", "ASYMETRIC_SERIAL_PORT", "COM21", "DM_URT_232", "Smart1 URT Probe@1", "VAR_URT_TEMPERATURE")>
    <InlineData("SMART1_WIRED", "ASYMETRIC_SERIAL_PORT", "COM21", "", "Smart1 C116 Pressure Transmitter@1", "VAR_PRESSURE")>
    <InlineData("SMART1_MODBUS", "RS485_PORT", "/tmp/ttyCALRAVEL_demo_none", "", "RTD-BB-A@1", "VAR_PT100_OUT")>
    Public Sub Demo_ADeviceIsListedAndItsValuesChange(deviceType As String, portType As String, port As String, simulating As String, listed As String, varId As String)
        Dim f = DemoScan(deviceType, portType, port, simulating)
        Try
            Assert.Equal({listed}, StartTests.Found(f))
            OpenAndSeeValuesChange(f, varId)
            If deviceType = "SMART1_MODBUS" Then SeeTheRealTimePageChange()
        Finally
            f.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Smart1 Modbus: the simulated RTD-BB-A's window shows its model, and its Real Time page reads the
    ''' simulated temperature, read again until the simulator has moved it.
    ''' </summary>
    Private Shared Sub SeeTheRealTimePageChange()
        Dim w As Object = Application.OpenForms.Cast(Of Form)().Single(Function(x) x.GetType().Name = "fURTBB")
        ' The installer's menu, as the Login page opens it after the installer's password; it reads the Overview.
        w.GetType().GetMethod("LoginInstaller", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(w, Nothing)
        Assert.True(StartTests.PumpUntil(Function() w.ucOverView.lModuloNameValue.Text = "RTD-BB-A" AndAlso Not CStr(w.ucOverView.lDeviceID_Value.Text).StartsWith("-"), 20), CStr(w.ucOverView.lModuloNameValue.Text))
        Dim tree = CType(CType(w, Form).Controls.Find("tvMenu", True)(0), TreeView)
        tree.SelectedNode = tree.Nodes.Cast(Of TreeNode)().First(Function(n) n.Text = "Data Acquisition").Nodes(0)
        Dim page = Function(name As String) CType(w.ucRealTime, Control).Controls.Find(name, True)(0)
        Assert.Equal("PT100", page("lSensorTypeValue").Text)
        Dim read = Function() As String
                       CType(page("bReadRealTime"), Button).PerformClick()
                       Dim value As Single
                       Assert.True(StartTests.PumpUntil(Function() Single.TryParse(page("lTempValue").Text, value) AndAlso CType(w, Form).Enabled, 20), page("lTempValue").Text)
                       Return page("lTempValue").Text
                   End Function
        Dim first = read()
        Assert.True(StartTests.PumpUntil(Function() read() <> first, 40), "the Real Time temperature stayed " & first)
    End Sub

    <Fact>
    Public Sub Demo_C308_TheButtonOfTheSavedFileIsListedAndItsWindowShowsTheFile()
        ' A .308 file as the C308 window saves it: the button's serial, status and log.
        Dim bin = AppDomain.CurrentDomain.BaseDirectory
        Dim c308 = Reflection.Assembly.LoadFrom(IO.Path.Combine(bin, "CALRAVEL.C308.WrapperLib.dll"))
        Dim saved = Activator.CreateInstance(c308.GetTypes().First(Function(t) t.Name = "ButtonContainer22New"))
        saved.SerialNumber = "00000000C3082241"
        saved.Description = "demo cold room"
        saved.s22.Mission.Rate = 600
        saved.s22.Mission.MissionSamples = 4
        saved.LogData = New List(Of Single) From {3.5F, 4.0F, 4.5F, 4.25F}
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllBytes(file, ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(saved))
        Dim f = DemoScan("C308", "ASYMETRIC_SERIAL_PORT", "COM21", file)
        Try
            Assert.Equal({"C308 Temp 1F Datalogger@00000000C3082241"}, StartTests.Found(f))
            Dim device = f.OpenDevice(CType(f.lvDevices.Items(0).Tag, CALRAVEL.NetScanLibrary.ScanResults))
            Assert.True(device IsNot Nothing, f.txtInfo.Text)
            Dim window = CType(device.DeviceWindow, Form)
            Assert.True(window.Visible)
            Assert.True(CBool(device.GetLogVar("FromFile")))
            Assert.Equal(saved.LogData, CType(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(device.GetLogVar("TempLog")), List(Of Single)))
            Assert.Equal("demo cold room", window.Controls.Find("tbDescription", True)(0).Text)
        Finally
            f.Close()
            IO.File.Delete(file)
        End Try
    End Sub
End Class
