Imports CALRAVEL.Nodes.Devices
Imports System.Windows.Forms
Imports CALRAVEL.Controls

''' <summary>
''' The device windows as the program opens them (Device.DeviceWindow loads them from the UI library
''' by name), on the X display, against the device stand-in. Message boxes the windows raise are
''' answered OK and their text kept.
''' </summary>
Public Class WindowTests
    Implements IDisposable
    Private ReadOnly _device As New DeviceStandIn(101, "WD,PROBEETH,METEO,D9050,D9018,IMPCOUNT,D9019,XYZ9")
    Private ReadOnly _nodes As New Nodes
    ''' <summary>
    ''' Holds the text of each message box the timer closes, in order. Tests compare its count
    ''' before and after an action.
    ''' </summary>
    Private ReadOnly _messages As New List(Of String)
    ''' <summary>
    ''' A test sets this just before the click that opens ChannelDlg. The timer runs it once on the
    ''' visible dialog and then clears it, so a second dialog is left alone.
    ''' </summary>
    Private _answer As Action(Of Form)
    ''' <summary>
    ''' A forms timer only ticks while messages are pumped: inside Pump's DoEvents and inside any
    ''' modal loop a window runs. Dialogs raised during a click are therefore handled before the
    ''' click returns.
    ''' </summary>
    Private WithEvents _dialogs As New Timer With {.Interval = 100, .Enabled = True}

    Private Sub _dialogs_Tick(sender As Object, e As EventArgs) Handles _dialogs.Tick
        ' The open forms are copied to an array first, since answering or closing one changes
        ' Application.OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
            If f.GetType().Name = "ChannelDlg" AndAlso _answer IsNot Nothing AndAlso f.Visible Then
                _answer(f)
                _answer = Nothing
            ElseIf f.GetType().Name.Contains("MessageBox") Then
                ' The box's text is taken from its private msgbox_text field by reflection before
                ' the box is closed.
                _messages.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Holds the device behind the last window shown, so a test can still read that device after
    ''' closing the window.
    ''' </summary>
    Private _dev As Device

    Private Function Show(index As Integer, model As String, Optional port As Integer = 1001, Optional id As String = "VAR_SERIAL_NUMBER") As Form
        _dev = Open(_nodes, _device.Ip(index), model, port, id)
        Dim w = _dev.DeviceWindow
        w.Show()
        Return CType(w, Form)
    End Function

    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        ' Searches all nested controls. First throws when no control has the name, which fails the
        ' test at once.
        Return CType(f.Controls.Find(name, True).First(), T)
    End Function

    Private Shared Function Rows(grid As DataGridView) As Integer
        ' The grid's new-row placeholder is left out of the count.
        Return grid.Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow)
    End Function

    ''' <summary>
    ''' Works like WaitFor but runs DoEvents every 20 ms, so timers, the dialog answerer and the
    ''' window's updates run while it waits; the default wait is 20 s.
    ''' </summary>
    Private Shared Function Pump(condition As Func(Of Boolean), Optional msecs As Integer = 20000) As Boolean
        Dim until = Date.Now.AddMilliseconds(msecs)
        Do Until condition()
            If Date.Now > until Then Return False
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return True
    End Function

    <Theory>
    <InlineData(0, "DM_WD")>
    <InlineData(1, "DM_PROBEETH")>
    <InlineData(2, "DM_METEO")>
    Public Sub TheWindowShowsTheTriggerTime(index As Integer, model As String)
        Dim f = Show(index, model)
        Assert.True(Pump(Function() Ctl(Of NumericUpDown)(f, "MIN").Value = 15), "trigger minutes")
        f.Close()
    End Sub

    ''' <summary>Windows with no hour field show an hour and a half as 90 minutes.</summary>
    <Theory>
    <InlineData(1, "DM_PROBEETH")>
    <InlineData(2, "DM_METEO")>
    Public Sub ATriggerTimeOfAnHourOrMoreIsShownInMinutes(index As Integer, model As String)
        ' 5400 s is an hour and a half. It is written through its own device before the window
        ' opens, so the window's first read finds it and shows 5400 / 60 = 90.
        Write(Open(_nodes, _device.Ip(index), model), "VAR_DL_TRIGGERTIME", CDbl(5400))
        Dim f = Show(index, model)
        Assert.True(Pump(Function() Ctl(Of NumericUpDown)(f, "MIN").Value = 90), "trigger minutes: " & Ctl(Of NumericUpDown)(f, "MIN").Value)
        f.Close()
    End Sub

    <Theory>
    <InlineData(3, "DM_D9050", "0.2.0")>
    <InlineData(4, "DM_D9018", "1.0.0")>
    <InlineData(5, "DM_IMPCOUNT", "5.0.0")>
    Public Sub TheWindowShowsFirmwareAndSerial(index As Integer, model As String, firmware As String)
        Dim f = Show(index, model)
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lFirmwareVersion").Text = firmware AndAlso Ctl(Of Label)(f, "lSN").Text = "SN" & (101 + index).ToString("00000000")), "firmware and serial")
        f.Close()
    End Sub

    ''' <summary>Clicks a button as a user does: its page brought to the front first.</summary>
    Private Shared Sub Click(f As Form, name As String)
        Dim b = Ctl(Of Button)(f, name)
        Dim p As Control = b.Parent
        ' Walks up to the nearest TabPage. A button outside any tab leaves p as Nothing, and no
        ' tab is selected.
        Do Until p Is Nothing OrElse TypeOf p Is TabPage
            p = p.Parent
        Loop
        If p IsNot Nothing Then CType(p.Parent, TabControl).SelectedTab = CType(p, TabPage)
        ' PerformClick only clicks a button that can be selected, so the button must be enabled
        ' and on the front page first.
        Assert.True(Pump(Function() b.Enabled AndAlso b.Visible), name & " usable")
        b.PerformClick()
    End Sub

    <Fact>
    Public Sub TheWatchdogClockIsSyncedFromTheWindow()
        Dim f = Show(0, "DM_WD")
        ' Waiting for the trigger time lets the window finish its opening reads before the sync.
        Assert.True(Pump(Function() Ctl(Of NumericUpDown)(f, "MIN").Value = 15))
        Dim shown = _messages.Count
        Click(f, "btnSync")
        ' The count is checked straight after the click with no Pump, because the box raised
        ' during the click is recorded and closed by the timer while the click runs.
        Assert.True(_messages.Count > shown, "the window reports the sync")
        f.Close()
        ' The sync set the device clock from the PC, so a read taken after the window closes is
        ' within 5 s of now.
        Assert.True(Math.Abs((CDate(Read(_dev, "VAR_DL_TIME")) - Date.Now).TotalSeconds) < 5)
    End Sub

    <Fact>
    Public Sub TheWeatherStationsRealTimeValuesAreShown()
        Dim f = Show(2, "DM_METEO")
        Assert.True(Pump(Function() Ctl(Of NumericUpDown)(f, "MIN").Value = 15))
        Click(f, "BtnReal")
        ' If the reading never ends in °C, the assert text shows the label and any messages.
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lblRealTime1").Text.EndsWith("°C")), Ctl(Of Label)(f, "lblRealTime1").Text & String.Join(";", _messages))
        f.Close()
    End Sub

    <Fact>
    Public Sub AWrongPasswordIsRefused()
        Dim f = Show(3, "DM_D9050")
        Dim panel = Ctl(Of ctlProtectedPanel)(f, "ctlPPSetup")
        ' A wrong password leaves the panel locked.
        panel.PPLogOn("not the password")
        Assert.False(panel.PPIsAuthenticated)
        f.Close()
    End Sub

    <Fact>
    Public Sub AChannelIsAddedThroughTheDialogAndTheTableSent()
        Dim f = Show(3, "DM_D9050")
        ' Waiting for the serial and for an enabled form lets the window's opening reads end
        ' before the setup tab is chosen.
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lSN").Text = "SN00000104" AndAlso f.Enabled))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpSetup")
        Dim panel = Ctl(Of ctlProtectedPanel)(f, "ctlPPSetup")
        ' The panel is unlocked with its own PPPassword.
        panel.PPLogOn(panel.PPPassword)
        Dim grid = Ctl(Of DataGridView)(f, "dgwChannels")
        Assert.True(Pump(Function() Rows(grid) = 1 AndAlso Ctl(Of Button)(f, "bAdd").Enabled), "the table read: " & Rows(grid) & " " & Ctl(Of Button)(f, "bAdd").Enabled & " " & String.Join(";", _messages))
        ' This is set before the click: ChannelDlg opens during the click and is answered here.
        ' Device type 3, address 9 and sensor index 1 are checked on the device below.
        _answer = Sub(d)
                      Ctl(Of NumericUpDown)(d, "CH").Value = 4
                      Ctl(Of ComboBox)(d, "DV").SelectedValue = CByte(3)
                      Ctl(Of NumericUpDown)(d, "AD").Value = 9
                      Ctl(Of ComboBox)(d, "Sensor").SelectedIndex = 1
                      Ctl(Of Button)(d, "bOK").PerformClick()
                  End Sub
        Ctl(Of Button)(f, "bAdd").PerformClick()
        ' The rows are counted with no Pump, since the dialog was answered and closed within the
        ' click.
        Assert.True(Rows(grid) = 2, String.Join(";", _messages))
        Ctl(Of Button)(f, "btnwritetab").PerformClick()
        Dim shown = _messages.Count
        Assert.True(Pump(Function() _messages.Count > shown), "the window reports the write")
        f.Close()
        ' The table is read from the device after the window closes. It has two channels with the
        ' new one second: the combo's value 3 as device type, and sensor index 1 as probe type 2.
        Dim table = CType(Read(_dev, "VAR_SETUP_PARAMS"), SetupTable)
        Assert.Equal(2, CInt(table.ChannelNumber))
        Assert.Equal(9, CInt(table.Channels(1).Address))
        Assert.Equal(3, CInt(table.Channels(1).DeviceType))
        Assert.Equal(2, CInt(table.Channels(1).ProbeType))
    End Sub

    <Fact>
    Public Sub TheGatewayCountersShowAndItsResetTimeoutIsSet()
        Dim f = Show(4, "DM_D9018")
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lSN").Text = "SN00000105" AndAlso f.Enabled))
        Dim panel = Ctl(Of ctlProtectedPanel)(f, "ctlPPManufacturer")
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpManufacturer")
        panel.PPLogOn(panel.PPPassword)
        ' The reset minutes, 30, are the last value the read chain fills, so the counters checked
        ' next are already shown.
        Assert.True(Pump(Function() Ctl(Of NumericUpDown)(f, "nusResTimMins").Value = 30), "the read chain ends with the reset minutes")
        Assert.Equal("3", Ctl(Of Label)(f, "lMicResCount").Text)
        Assert.Equal("5", Ctl(Of Label)(f, "lResTimCount").Text)
        ' 45 replaces the 30 that was read, and is checked on the device after the window closes.
        Ctl(Of NumericUpDown)(f, "nusResTimMins").Value = 45
        Click(f, "bSetTimeout")
        Assert.True(Pump(Function() _messages.Any(Function(m) m.Contains("Timeout set successfully."))), String.Join(";", _messages))
        ' The finished write leaves the window's update loop idle: no error is logged after it.
        Dim log As New IO.StringWriter
        Dim output = Console.Out
        ' Console output is captured while messages are pumped for 1.5 s after the write. Pump
        ' with a False condition always runs its full time, and the Finally restores the console
        ' even if it throws.
        Console.SetOut(log)
        Try
            Pump(Function() False, 1500)
        Finally
            Console.SetOut(output)
        End Try
        Assert.DoesNotContain("Object reference", log.ToString())
        f.Close()
        Assert.Equal(45, CInt(Read(_dev, "VAR_TIMEOUT_RESET_MIN")))
    End Sub

    <Theory>
    <InlineData("bResetDev", "Device reset successfully.")>
    <InlineData("bAvviaBootloader", "Bootloader started successfully.")>
    Public Sub TheDataloggersResetAndBootloaderEndAfterTheSetupTab(button As String, message As String)
        Dim f = Show(3, "DM_D9050")
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lSN").Text = "SN00000104" AndAlso f.Enabled))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpSetup")
        Dim panel = Ctl(Of ctlProtectedPanel)(f, "ctlPPSetup")
        panel.PPLogOn(panel.PPPassword)
        ' The setup table (one row) must be read before the manufacturer tab is opened, the order
        ' the test's name gives.
        Assert.True(Pump(Function() Rows(Ctl(Of DataGridView)(f, "dgwChannels")) = 1 AndAlso f.Enabled))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpManufacturer")
        panel = Ctl(Of ctlProtectedPanel)(f, "ctlPPManufacturer")
        panel.PPLogOn(panel.PPPassword)
        Click(f, button)
        ' The test waits for both the message and an enabled form, so the window has finished the
        ' job before it closes.
        Assert.True(Pump(Function() _messages.Any(Function(m) m.Contains(message)) AndAlso f.Enabled), String.Join(";", _messages))
        f.Close()
    End Sub

    ''' <summary>The pulse counter's window on a page chosen by itself, its panel (if any) logged on.</summary>
    Private Function ShowCounterPage(page As String, Optional panel As String = Nothing) As Form
        Dim f = Show(5, "DM_IMPCOUNT")
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lSN").Text = "SN00000106" AndAlso f.Enabled))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, page)
        ' Each panel is unlocked with its own PPPassword.
        If panel IsNot Nothing Then Ctl(Of ctlProtectedPanel)(f, panel).PPLogOn(Ctl(Of ctlProtectedPanel)(f, panel).PPPassword)
        Return f
    End Function

    <Fact>
    Public Sub TheCountersRealTimePagePollsTheCounters()
        Dim f = ShowCounterPage("tpRealTime")
        ' FormatNumber follows the current culture, so the expected text uses the decimal
        ' separator the test runs under.
        Assert.True(Pump(Function() Ctl(Of Label)(f, "lMean1").Text = FormatNumber(1.5, 2)), Ctl(Of Label)(f, "lMean1").Text & String.Join(";", _messages))
        ' While polling runs, the button's text offers to stop it.
        Assert.Equal("Stop Polling", Ctl(Of Button)(f, "bStartPolling").Text)
        f.Close()
    End Sub

    ''' <summary>
    ''' Back on the datalogger page, the device clock runs again and past the window's 60 s wait:
    ''' that wait is moved to 20 s from its end, and 25 s pass with no timeout box.
    ''' </summary>
    <Fact>
    Public Sub TheCountersDataloggerAndPrinterPagesReadTheirSettings()
        Dim f = ShowCounterPage("tpDatalogger", "ctlPPDatalogger")
        Assert.True(Pump(Function() Ctl(Of TextBox)(f, "tbSetCount1").Text = "0" AndAlso f.Enabled), String.Join(";", _messages))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpPrinter")
        ' The printer text comes back padded, hence the Trim.
        Assert.True(Pump(Function() Ctl(Of TextBox)(f, "tbText1").Text.Trim() = "CALRAVEL" AndAlso f.Enabled), String.Join(";", _messages))
        Ctl(Of TabControl)(f, "ctlTabs").SelectedTab = Ctl(Of TabPage)(f, "tpDatalogger")
        ' Moving _initTime back 40 s leaves 20 s of the window's 60 s wait, and the 25 s Pump
        ' below outlasts it.
        GetType(DeviceWindowPlus).GetField("_initTime", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(f, Date.Now.AddSeconds(-40))
        Dim clock = Ctl(Of Label)(f, "lblTimeDevice").Text
        ' Pump stops early only if a box appears; otherwise it runs the full 25 s, and its False
        ' result is the expected outcome.
        Pump(Function() _messages.Count > 0, 25000)
        ' A different clock text after the wait shows that the device clock runs again.
        Assert.NotEqual(clock, Ctl(Of Label)(f, "lblTimeDevice").Text)
        Assert.Empty(_messages)
        f.Close()
    End Sub

    ''' <summary>
    ''' The channel list, then a channel's double-click: the Smart1 Wired device behind it (the
    ''' stand-in's C118 on address 2) opens as an unknown Smart1 Wired device through the
    ''' pass-through, and closing it brings the D9019 window back.
    ''' </summary>
    <Fact>
    Public Sub TheSdDataloggerListsTheChannelsAndOpensAChannelsDevice()
        ' The D9019 listens on port 7945 and is opened on its setup parameters, not on the serial
        ' number.
        Dim f = Show(6, "DM_D9019", 7945, "VAR_SETUP_PARAMS")
        Dim menuSelect = f.GetType().GetMethod("MenuSelectElse", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' MenuSelectElse is private and takes the page name; "Setup" fills the channel grid.
        menuSelect.Invoke(f, New Object() {"Setup"})
        Dim grid = Ctl(Of DataGridView)(f, "dgwChannels")
        Assert.True(Pump(Function() Rows(grid) = 2), Rows(grid) & " " & String.Join(";", _messages))
        Assert.Equal("Humidity", CStr(grid.Rows(1).Cells(1).Value))
        Dim doubleClick = GetType(DataGridView).GetMethod("OnCellDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' OnCellDoubleClick is protected, so it is invoked by reflection. The args are column 1,
        ' row 1, the "Humidity" row checked above.
        doubleClick.Invoke(grid, New Object() {New DataGridViewCellEventArgs(1, 1)})
        Dim channel = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(w) w.GetType().Name = "fSM1WUnknown")
        Assert.True(channel IsNot Nothing, String.Join(";", _messages))
        ' The D9019 window hides while the channel's device window is open, and shows again once
        ' that window closes.
        Assert.False(f.Visible)
        ' Firmware "1.00" and serial SN00000902 come from the Smart1 Wired device behind the
        ' channel.
        Assert.True(Pump(Function() Ctl(Of Label)(channel, "lFirmwareVersion").Text = "1.00" AndAlso Ctl(Of Label)(channel, "lSN").Text = "SN00000902"), String.Join(";", _messages))
        channel.Close()
        Assert.True(Pump(Function() f.Visible))
        f.Close()
    End Sub

    <Fact>
    Public Sub TheUnknownDevicesWindowShowsItsModel()
        Dim f = Show(7, "DM_UNKNOWN", id:="VAR_MODEL")
        ' The info label holds three lines joined with vbCrLf: model, serial and firmware.
        Assert.Equal(String.Format("Model: XYZ9{0}Serial number: SN00000108{0}Firmware version: 1.0.0", vbCrLf), Ctl(Of Label)(f, "lblInfo").Text)
        f.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dialogs.Dispose()
        _nodes.Online = False
        _nodes.Dispose()
        _device.Dispose()
    End Sub
End Class
