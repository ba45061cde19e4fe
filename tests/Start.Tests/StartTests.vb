''' <summary>
''' Drives the scan through the start's own window: its fields, its Scan button, the scan's events
''' as the window shows them, and the opening of a found device.
''' </summary>
Public Class StartTests

    Private Shared Function NewWindow(deviceType As String, portType As String) As CALRAVEL.Start.fMain
        Dim f As New CALRAVEL.Start.fMain()
        f.Show()
        f.cmbDeviceType.SelectedItem = deviceType
        f.cmbPortType.SelectedItem = portType
        Return f
    End Function

    ''' <summary>Pumps the window's messages until the condition holds or the time is up.</summary>
    Friend Shared Function PumpUntil(condition As Func(Of Boolean), secs As Integer) As Boolean
        Dim sw = Stopwatch.StartNew()
        Do Until condition()
            If sw.Elapsed.TotalSeconds > secs Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Application.DoEvents()
        Return True
    End Function

    Private Shared Function ScanDone(f As CALRAVEL.Start.fMain) As Boolean
        Return f.btnScan.Text = "Scan" AndAlso f.btnScan.Enabled
    End Function

    ''' <summary>The devices the window lists, as model@address.</summary>
    Friend Shared Function Found(f As CALRAVEL.Start.fMain) As String()
        Return f.lvDevices.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "@" & i.SubItems(1).Text).ToArray()
    End Function

    ''' <summary>Scans the address range as a user does and returns what the window lists.</summary>
    Private Shared Function ScanFound(f As CALRAVEL.Start.fMain, from As Integer, [to] As Integer) As String()
        f.nudFrom.Value = from
        f.nudTo.Value = [to]
        f.nudTimeout.Value = 1000
        ' The To box emptied in its text box, as select all and Delete leave it: the scan takes its value.
        f.nudTo.Controls.OfType(Of TextBox)().Single().Text = ""
        f.btnScan.PerformClick()
        Assert.True(PumpUntil(Function() ScanDone(f), 60), "scan did not complete")
        Return Found(f)
    End Function

    <Fact>
    Public Sub Scan_Smart1TCP_ListsTheStandInDevicesAndOpensOne()
        Using standIn As New DeviceStandIn(171, "WD,D9050")
            Dim f = NewWindow("SMART1_TCP", "TCPIP_PORT")
            Try
                Assert.Equal({"Smart1 WatchDog@127.0.0.171", "Smart1 D9050@127.0.0.172"}, ScanFound(f, 170, 172))

                Dim device = f.OpenDevice(CType(f.lvDevices.Items(0).Tag, CALRAVEL.NetScanLibrary.ScanResults))
                Assert.True(device IsNot Nothing, f.txtInfo.Text)
                Assert.Equal("127.0.0.171", device.Address)
                Assert.True(CType(device.DeviceWindow, Form).Visible)
                ' The window shows the device's clock, read live from the stand-in.
                Assert.True(PumpUntil(Function() device.Vars.Cast(Of CALRAVEL.Vars.Var)().Any(Function(v) v.Address.ID = "VAR_DL_TIME" AndAlso v.ValueIsValid), 20))
            Finally
                f.Close()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Open_Smart1HTTP_AddsTheAddressChosenInItsDialogs()
        ' The data source the Smart1 HTTP code reads from the registry: a closed port on this machine.
        Dim keyPath = If(IntPtr.Size = 8, "Software\Wow6432Node\Ralravik\Telecontrollo", "Software\Ralravik\Telecontrollo")
        Dim key = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(keyPath)
        Dim oldDataSource = key.GetValue("Data Source")
        key.SetValue("Data Source", "127.0.0.1,1")
        Dim shown As String = Nothing
        Dim f = NewWindow("SMART1_HTTP", "TCPIP_PORT")
        Try
            ' A device as the Smart1 HTTP scan reports it: gateway;;device, on the data source asked.
            Dim nc As New CALRAVEL.Nodes.Drivers.NetConfig()
            nc.Assembly.FilePath = f.txtFilePath.Text
            nc.Assembly.FileName = "CALRAVEL.Smart1.HTTP.WrapperLib.dll"
            nc.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.TCPIP_PORT
            nc.Port.Address = "127.0.0.1"
            Dim va As New CALRAVEL.Vars.VarAddress()
            va.NetConfigWOSFA = nc
            va.DeviceModelWOSFA = "DM_SM1H_GENERIC_SMART1_HTTP_DEVICE"
            va.DeviceAddress = "GW1;;DEV7"
            ' The dialogs are modal: a timer answers them (with no database the variable is typed). The
            ' clicks are posted, so that a box they open is shown after the tick has returned.
            Dim answer As New Timer With {.Interval = 200}
            AddHandler answer.Tick, Sub()
                                        Dim d = Application.OpenForms.Cast(Of Form)().LastOrDefault()
                                        ' After an unexpected box the dialogs are closed unanswered.
                                        If shown IsNot Nothing AndAlso d IsNot f Then d.Close() : Return
                                        Select Case d.GetType().Name
                                            Case "fDeviceAddressConfig"
                                                d.BeginInvoke(New Action(Sub() CObj(d).Button1.PerformClick()))
                                            Case "fVarAddressConfig"
                                                d.Controls.Find("cbVars", True)(0).Text = "temp"
                                                d.BeginInvoke(New Action(Sub() CObj(d).OK_Button.PerformClick()))
                                            Case "MessageBoxForm"
                                                ' An unexpected message box: noted and closed, the test fails with its text.
                                                shown = CStr(d.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d))
                                                d.Close()
                                        End Select
                                    End Sub
            answer.Start()
            Dim device = f.OpenDevice(New CALRAVEL.NetScanLibrary.ScanResults(va, 1, 1000))
            answer.Stop()
            Assert.True(shown Is Nothing, shown)
            Assert.True(device IsNot Nothing, f.txtInfo.Text)
            Assert.Equal("GW1;;DEV7", device.Address)
            Assert.Contains(device.Vars.Cast(Of CALRAVEL.Vars.Var)(), Function(v) v.Address.ID = "temp" AndAlso v.Address.NetConfig.Port.Address = "GW1;;DEV7;;127.0.0.1")
        Finally
            f.Close()
            If oldDataSource Is Nothing Then key.DeleteValue("Data Source", False) Else key.SetValue("Data Source", oldDataSource)
            key.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Scan_SecondClickStopsTheScan()
        Dim f = NewWindow("SMART1_TCP", "TCPIP_PORT")
        Try
            f.nudFrom.Value = 200
            f.nudTo.Value = 250
            f.nudTimeout.Value = 500
            f.btnScan.PerformClick()
            Assert.True(PumpUntil(Function() f.txtInfo.Text.Contains("Scanning at address 201"), 30))
            f.btnScan.PerformClick()
            Assert.True(PumpUntil(Function() ScanDone(f), 30), "scan did not stop")
            Assert.DoesNotContain("Scanning at address 250", f.txtInfo.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Scan_RefusesMissingDeviceTypeAndSerialPort()
        Dim f = NewWindow("NONE", "TCPIP_PORT")
        Try
            f.btnScan.PerformClick()
            Assert.Equal("Select a Device Type", f.lblStatus.Text)
            Assert.Equal("Scan", f.btnScan.Text)

            f.cmbDeviceType.SelectedItem = "SMART1_MODBUS"
            f.cmbPortType.SelectedItem = "ASYMETRIC_SERIAL_PORT"
            f.txtAddress.Text = " "
            f.btnScan.PerformClick()
            Assert.Equal("Please, select a serial port.", f.lblStatus.Text)
            Assert.Equal("Scan", f.btnScan.Text)
        Finally
            f.Close()
        End Try
    End Sub

    <Fact>
    Public Sub Scan_FromAboveTo_ProbesNothingAndCompletes()
        Dim f = NewWindow("SMART1_TCP", "TCPIP_PORT")
        Try
            f.nudFrom.Value = 5
            f.nudTo.Value = 1
            f.btnScan.PerformClick()
            Assert.True(PumpUntil(Function() ScanDone(f), 30))
            Assert.Empty(f.lvDevices.Items)
            Assert.DoesNotContain("Scanning at address", f.txtInfo.Text)
            Assert.Contains("Scan complete.", f.txtInfo.Text)
            Assert.Equal("Ready", f.lblStatus.Text)
        Finally
            f.Close()
        End Try
    End Sub
End Class
