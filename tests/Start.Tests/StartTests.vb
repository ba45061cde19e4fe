''' <summary>
''' Drives the scan through the start's own window: its fields, its Scan button and the scan's
''' events as the window shows them.
''' </summary>
Public Class StartTests

    ''' <summary>Clicks Scan and pumps the window's messages until the scan has completed.</summary>
    Private Shared Function ClickScanAndWait(f As CALRAVEL.Start.fMain, secs As Integer) As Boolean
        f.btnScan.PerformClick()
        Dim sw = Diagnostics.Stopwatch.StartNew()
        Do While (f.btnScan.Text <> "Scan" OrElse Not f.btnScan.Enabled) AndAlso sw.Elapsed.TotalSeconds < secs
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Application.DoEvents()
        Return f.btnScan.Text = "Scan"
    End Function

    <Fact>
    Public Sub Scan_RefusesMissingDeviceTypeAndSerialPort()
        Dim f As New CALRAVEL.Start.fMain()
        Try
            f.Show()
            f.cmbDeviceType.SelectedItem = "NONE"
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
        Dim f As New CALRAVEL.Start.fMain()
        Try
            f.Show()
            f.cmbDeviceType.SelectedItem = "SMART1_TCP"
            f.cmbPortType.SelectedItem = "TCPIP_PORT"
            f.nudFrom.Value = 5
            f.nudTo.Value = 1
            Assert.True(ClickScanAndWait(f, 30))
            Assert.Empty(f.lvDevices.Items)
            Assert.DoesNotContain("Scanning at address", f.txtInfo.Text)
            Assert.Contains("Scan complete.", f.txtInfo.Text)
            Assert.Equal("Ready", f.lblStatus.Text)
        Finally
            f.Close()
        End Try
    End Sub
End Class
