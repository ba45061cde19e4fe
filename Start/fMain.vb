''' <summary>
''' The program's main window: the scan inputs, Scan/Stop, progress, status, info text and the
''' devices found. Opening a found device adds it to the nodes, sets them online and shows its
''' device window; closing sets the nodes offline and disposes them.
''' </summary>
Public Class fMain
    Inherits Form

    Private Const CAPTION_SCAN As String = "Scan"
    Private Const CAPTION_STOP As String = "Stop"

    Private WithEvents _scan As New Scan()
    Private ReadOnly _nodes As New CALRAVEL.Nodes.Nodes()

    Public ReadOnly cmbDeviceType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public ReadOnly cmbPortType As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
    Public ReadOnly txtAddress As New TextBox With {.Text = "/tmp/ttyCALRAVEL0"}
    Public ReadOnly nudBaudRate As New NumericUpDown With {.Maximum = 921600}
    Public ReadOnly nudFrom As New NumericUpDown With {.Maximum = 255}
    Public ReadOnly nudTo As New NumericUpDown With {.Maximum = 255}
    Public ReadOnly txtBaseIP As New TextBox With {.Text = "127.0.0"}
    Public ReadOnly nudTimeout As New NumericUpDown With {.Maximum = 600000}
    Public ReadOnly nudRetry As New NumericUpDown With {.Maximum = 100}
    Public ReadOnly chkDemo As New CheckBox With {.Text = "Demo mode"}
    Public ReadOnly txtSimulating As New TextBox
    Public ReadOnly txtFilePath As New TextBox
    Public WithEvents btnScan As New Button With {.Text = CAPTION_SCAN}
    Public ReadOnly prgScan As New ProgressBar With {.Dock = DockStyle.Fill}
    Public ReadOnly lblStatus As New Label With {.Text = "Ready", .AutoSize = True}
    Public ReadOnly txtInfo As New TextBox With {.Multiline = True, .ReadOnly = True, .ScrollBars = ScrollBars.Vertical, .Dock = DockStyle.Fill}
    Public WithEvents lvDevices As New ListView With {.View = View.Details, .FullRowSelect = True, .MultiSelect = False, .Dock = DockStyle.Fill}

    Public Sub New()
        Text = "CALRAVEL"
        ClientSize = New Size(900, 600)

        cmbDeviceType.Items.AddRange([Enum].GetNames(GetType(Scan.DEVTYPE_ENUM)))
        cmbDeviceType.SelectedItem = _scan.deviceType.ToString()
        cmbPortType.Items.AddRange({NameOf(PORT_TYPE.TCPIP_PORT), NameOf(PORT_TYPE.ASYMETRIC_SERIAL_PORT), NameOf(PORT_TYPE.RS485_PORT)})
        cmbPortType.SelectedIndex = 0
        ' The scan's own defaults, except the base IP and the driver folder, which point at this
        ' machine and at the folder of this program.
        nudBaudRate.Value = _scan.baudRate
        nudFrom.Value = _scan.fromAddress
        nudTo.Value = _scan.toAddress
        nudTimeout.Value = _scan.timeout
        nudRetry.Value = _scan.retry
        txtFilePath.Text = IO.Path.GetDirectoryName(GetType(fMain).Assembly.Location) & "\"

        Dim fields As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Left}
        For Each f In New Object()() {
                New Object() {"Device type", cmbDeviceType}, New Object() {"Port type", cmbPortType},
                New Object() {"Serial port", txtAddress}, New Object() {"Baud rate", nudBaudRate},
                New Object() {"From address", nudFrom}, New Object() {"To address", nudTo},
                New Object() {"Base IP", txtBaseIP}, New Object() {"Timeout (ms)", nudTimeout},
                New Object() {"Retry", nudRetry}, New Object() {"", chkDemo},
                New Object() {"Simulating settings", txtSimulating}, New Object() {"Driver folder", txtFilePath},
                New Object() {"", btnScan}}
            fields.Controls.Add(New Label With {.Text = CStr(f(0)), .AutoSize = True, .Anchor = AnchorStyles.Left})
            CType(f(1), Control).Width = 200
            fields.Controls.Add(CType(f(1), Control))
        Next

        lvDevices.Columns.Add("Model", 300)
        lvDevices.Columns.Add("Address", 200)
        Dim right As New SplitContainer With {.Orientation = Orientation.Horizontal, .Dock = DockStyle.Fill}
        right.Panel1.Controls.Add(lvDevices)
        right.Panel2.Controls.Add(txtInfo)
        Dim bottom As New TableLayoutPanel With {.ColumnCount = 2, .Dock = DockStyle.Bottom, .Height = 28}
        bottom.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100))
        bottom.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 250))
        bottom.Controls.Add(lblStatus)
        bottom.Controls.Add(prgScan)
        Controls.Add(right)
        Controls.Add(fields)
        Controls.Add(bottom)
    End Sub

    ''' <summary>Starts a scan with the window's fields, or stops the running one.</summary>
    Private Sub btnScan_Click(sender As Object, e As EventArgs) Handles btnScan.Click
        Dim starting As Boolean = (btnScan.Text = CAPTION_SCAN)
        If starting Then
            _scan.deviceType = CType([Enum].Parse(GetType(Scan.DEVTYPE_ENUM), CStr(cmbDeviceType.SelectedItem)), Scan.DEVTYPE_ENUM)
            _scan.portType = CType([Enum].Parse(GetType(PORT_TYPE), CStr(cmbPortType.SelectedItem)), PORT_TYPE)
            _scan.address = txtAddress.Text
            ' A box reads as it shows (Mono keeps the old Value for some typed text); an emptied one gives its value.
            Dim number = Function(n As NumericUpDown) If(n.Text = "", n.Value, CDec(n.Text))
            _scan.baudRate = CInt(number(nudBaudRate))
            _scan.fromAddress = CInt(number(nudFrom))
            _scan.toAddress = CInt(number(nudTo))
            _scan.baseIP = txtBaseIP.Text
            _scan.timeout = CInt(number(nudTimeout))
            _scan.retry = CShort(number(nudRetry))
            _scan.demoMode = chkDemo.Checked
            _scan.simulatingSettings = txtSimulating.Text
            _scan.filePath = txtFilePath.Text
            _scan.IsNetScan = True
            lvDevices.Items.Clear()
        End If
        If _scan.StartScan() Then
            btnScan.Text = CAPTION_STOP
            ' A stop is done when ScanComplete comes.
            btnScan.Enabled = starting
            lblStatus.Text = If(starting, "Scanning", "Stopping")
        ElseIf starting Then
            lblStatus.Text = _scan.myEx.Message
        End If
    End Sub

    ''' <summary>The scan raises its events on its own thread: they are shown on the window's.</summary>
    Private Sub OnWindow(a As Action)
        If IsDisposed OrElse Not IsHandleCreated Then Return
        If InvokeRequired Then BeginInvoke(a) Else a()
    End Sub

    Private Sub _scan_InfoText(text As String) Handles _scan.InfoText
        OnWindow(Sub() txtInfo.AppendText(text & vbCrLf))
    End Sub

    Private Sub _scan_LabelStatus(text As String) Handles _scan.LabelStatus
        OnWindow(Sub() lblStatus.Text = text)
    End Sub

    Private Sub _scan_ProgressBar(minimum As Integer, maximum As Integer, value As Integer) Handles _scan.ProgressBar
        OnWindow(Sub()
                     prgScan.Minimum = Math.Min(minimum, maximum)
                     prgScan.Maximum = maximum
                     prgScan.Value = Math.Max(prgScan.Minimum, Math.Min(value, maximum))
                 End Sub)
    End Sub

    Private Sub _scan_AddScanResult(friendlyModel As String, deviceAddress As String, sr As ScanResults) Handles _scan.AddScanResult
        OnWindow(Sub() lvDevices.Items.Add(New ListViewItem({friendlyModel, deviceAddress}) With {.Tag = sr}))
    End Sub

    Private Sub _scan_ScanComplete() Handles _scan.ScanComplete
        OnWindow(Sub()
                     btnScan.Text = CAPTION_SCAN
                     btnScan.Enabled = True
                 End Sub)
    End Sub

    Private Sub lvDevices_ItemActivate(sender As Object, e As EventArgs) Handles lvDevices.ItemActivate
        OpenDevice(CType(lvDevices.SelectedItems(0).Tag, ScanResults))
    End Sub

    ''' <summary>
    ''' Adds the found device to the nodes with the scan's retry and timeout, sets the nodes online
    ''' and shows the device's window. Returns the device, or Nothing when it cannot be opened.
    ''' </summary>
    Public Function OpenDevice(sr As ScanResults) As CALRAVEL.Nodes.Devices.Device
        Try
            Dim va As CALRAVEL.Vars.VarAddress = sr.TheVarAddress
            Dim v As CALRAVEL.Vars.Var
            If va.NetConfig.Assembly.FileName = HTTP_DRIVER Then
                If Not ChooseHttpAddress(va) Then Return Nothing
                v = _nodes.Add(va, New CALRAVEL.Vars.VarGenericParameters())
            Else
                v = _nodes.Add(va)
            End If
            v.ProtocolConfig.Timeouts.Retry = sr.Retry
            v.ProtocolConfig.Timeouts.ReadTimeoutMsecs = sr.Timeout
            _nodes.Online = True
            ' In demo mode the device's simulated vars are monitored, so the node's simulator generates them.
            If va.NetConfig.Simulating Then v.Parent.Vars.OfType(Of CALRAVEL.Simulate.Vars.SimVar)().ToList().ForEach(Sub(s) s.VarMon = CALRAVEL.Vars.VAR_MON.VM_CHANGED)
            If v.Parent.DeviceWindow IsNot Nothing Then v.Parent.DeviceWindow.Show()
            Return v.Parent
        Catch ex As Exception
            lblStatus.Text = ex.Message
            txtInfo.AppendText(Now.ToString() & " Open error: " & ex.ToString() & vbCrLf)
            Return Nothing
        End Try
    End Function

    Private Const HTTP_DRIVER As String = "CALRAVEL.Smart1.HTTP.WrapperLib.dll"

    ''' <summary>
    ''' A Smart1 HTTP device has no window: its address dialogs pick the gateway;;device and the
    ''' variable, which are added on the data source the scan asked.
    ''' </summary>
    Private Function ChooseHttpAddress(ByRef va As CALRAVEL.Vars.VarAddress) As Boolean
        Dim ui = ZabutLegacy.Calcara.AssemblyEx.LoadAssembly(va.NetConfig.Assembly.FilePath & "CALRAVEL.Smart1.HTTP.UI.WrapperLib.dll")
        Dim deviceDialog = CType(ui.CreateInstance("CALRAVEL.Smart1.HTTP.UI.WrapperLib.fDeviceAddressConfig"), iDeviceAddressConfigDialog)
        deviceDialog.Address = va.DeviceAddress
        If deviceDialog.MyShowDialog() <> DialogResult.OK Then Return False
        Dim varDialog = CType(ui.CreateInstance("CALRAVEL.Smart1.HTTP.UI.WrapperLib.fVarAddressConfig"), iVarAddressConfigDialog)
        varDialog.VarNodoIpString = deviceDialog.Address
        If varDialog.MyShowDialog() <> DialogResult.OK Then Return False
        Dim nc As NetConfig = va.NetConfig
        nc.Port.Address = deviceDialog.Address & ";;" & nc.Port.Address
        va.NetConfig = nc
        va.DeviceAddress = deviceDialog.Address
        va.ID = varDialog.VarAddress
        Return True
    End Function

    Private Sub fMain_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        _scan.StopScan()
        _nodes.Online = False
        _nodes.Dispose()
    End Sub
End Class
