Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices

''' <summary>
''' Opening a device as the start program does: the device loads its window from
''' CALRAVEL.Smart1.Wired.UI.WrapperLib.dll by form name, and the window reads firmware and serial
''' number from the device stand-in through the device service and shows model and address; a
''' serial number written through that service reaches the device.
''' </summary>
Public Class DeviceWindowTests
    Private Shared Function Label(form As Form, name As String) As String
        Return form.Controls.Find(name, True).Single().Text
    End Function

    ''' <summary>
    ''' Each device class, added on the var the scan hands the start, answers the window's model,
    ''' address, firmware and serial reads itself; the title and header name the model.
    ''' </summary>
    <Theory>
    <InlineData("CLF485", "DM_CLF485", "VAR_REALTIME_PARAMS", "SM1WCLF485")>
    <InlineData("RT", "DM_URT_232", "VAR_URT_TEMPERATURE", "SM1WURT232")>
    <InlineData("C116", "DM_C116_232", "VAR_PRESSURE", "SM1WC116")>
    <InlineData("PWPT100", "DM_PT100DL", "VAR_TEMPERATURE", "SM1WPT100DL")>
    Public Sub TheWindowShowsModelAddressFirmwareAndSerialReadFromTheDevice(standIn As String, model As String, scanned As String, shown As String)
        DeviceStandIn.LetTheCoreFindTheWindows()
        Using dev As New DeviceStandIn("--device 5:" & standIn & ":SN00000005:1.02"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(5, model, scanned))
            nodes.Online = True
            Dim window = v.Parent.DeviceWindow
            Dim form = CType(window, Form)
            Assert.Equal("f" & shown, form.GetType().Name)
            window.Show()
            Dim until = Date.Now.AddSeconds(30)
            Do While (Label(form, "lFirmwareVersion") <> "1.02" OrElse Label(form, "lSN") <> "SN00000005") AndAlso Date.Now < until
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.Equal(shown, Label(form, "lModel"))
            Assert.Equal("5", Label(form, "lAddress"))
            Assert.Equal("1.02", Label(form, "lFirmwareVersion"))
            Assert.Equal("SN00000005", Label(form, "lSN"))
            Assert.Equal("CALRAVEL Driver for Smart1 Wired " & shown, form.Text)
            Assert.Equal(shown, Label(form, "lblHeader"))
            window.Close()
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub TheC309WindowsSerialNumberWriteReachesTheDevice()
        Using dev As New DeviceStandIn("--device 3:C309:SN00000003:1.00"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(3, "DM_C309P", "VAR_SERIAL_NUMBER"))
            nodes.Online = True
            ' the window's serial number write: the device service with the window's address
            Dim service = CType(v.Parent, IDeviceService)
            Dim w = service.ExecuteVarWrite("", "VAR_SERIAL_NUMBER", "SN87654321")
            Assert.NotNull(w)
            Assert.True(w.WaitForComplete(20000) AndAlso w.Success)
            Dim r = service.ExecuteVarRead("", "VAR_SERIAL_NUMBER")
            Assert.True(r.WaitForComplete(20000) AndAlso r.Success)
            Assert.Equal("SN87654321", CStr(service.Var_GetValue("", "VAR_SERIAL_NUMBER")))
            nodes.Online = False
        End Using
    End Sub
End Class
