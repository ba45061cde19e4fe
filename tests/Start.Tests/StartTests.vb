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
    Private Shared Function PumpUntil(condition As Func(Of Boolean), secs As Integer) As Boolean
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

    <Fact>
    Public Sub Scan_Smart1TCP_ListsTheStandInDevices()
        Using standIn As New DeviceStandIn(41, "WD,D9050")
            Dim f = NewWindow("SMART1_TCP", "TCPIP_PORT")
            Try
                f.nudFrom.Value = 40
                f.nudTo.Value = 42
                f.nudTimeout.Value = 1000
                f.btnScan.PerformClick()
                Assert.True(PumpUntil(Function() ScanDone(f), 60), "scan did not complete")
                Dim found = f.lvDevices.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "@" & i.SubItems(1).Text).ToArray()
                Assert.Equal({"Smart1 WatchDog@127.0.0.41", "Smart1 D9050@127.0.0.42"}, found)
            Finally
                f.Close()
            End Try
        End Using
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
