Imports CALRAVEL.Nodes.Devices
Imports System.Threading
Imports CALRAVEL
Imports CALRAVEL.Nodes
Imports PeldedorLegacy.Adranon
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Drivers
Imports CALRAVEL.Smart1.TCP.UI.WrapperLib.Controls
Imports CALRAVEL.Smart1.TCP.WrapperLib

Partial Public Class fSM1TCPD9019
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow2

    ''' <summary>
    ''' Channel grid shown on the setup tab; double-clicking one of its rows opens the window of the
    ''' device on that channel.
    ''' </summary>
    Protected WithEvents ucChannels As ucD9019Channels

    ''' <summary>
    ''' Node collection and window for the device opened from a channel row; set by the double-click
    ''' handler and cleared again by finishFD.
    ''' </summary>
    Private pr_nodes As CALRAVEL.Nodes.Nodes = Nothing
    Private pr_dw As iDeviceWindow = Nothing

    ''' <summary>
    ''' Index into Tabs used to find the setup tab; it must match the position where AddControls
    ''' adds ucChannels, after ucLog, ucOv and ucManuf in MyOnLoad.
    ''' </summary>
    Protected TAB_SETUP As Integer = 3
    Protected _strSetup As String = "Setup"
    Protected WithEvents ucManufacturer As ucD9019Manufacturer

    ''' <summary>
    ''' Tells UpdateSetupDel what to draw; only the value "VAR_SETUP_PARAMS" makes it refill the
    ''' channel grid.
    ''' </summary>
    Private VarTimer As String = ""
    ''' <summary>
    ''' Stays Nothing until a setup read succeeds, so MenuSelectElse reads once and later visits
    ''' reuse the array; the double-click handler also bounds its row index by this array.
    ''' </summary>
    Private _channels As D9019Channel() = Nothing

    Public Delegate Sub DelegateUpdateSetup()

    Protected Overrides Sub MyOnLoad()
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        Try

            ' The order of these Tabs.Add calls fixes the tab indices that TAB_SETUP relies on.
            Tabs.Add(ucLog)

            ucOv = New CALRAVEL.Controls.ucOverview
            Tabs.Add(ucOv)
            pData.Controls.Add(ucOv)
            ucOv.Visible = False

            ucManuf = New Controls.ucD9019Manufacturer
            Tabs.Add(ucManuf)
            pData.Controls.Add(ucManuf)
            ucManuf.Visible = False

            ' AddControls also reads log variables from the service, so a failed read there ends
            ' up in the message box below.
            AddControls()

            _dws = New DeviceWindowState
            _dws.Title = _title
            Me.Text = _dws.Title

        Catch ex As Exception
            Windows.Forms.MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

    End Sub

    Protected Overrides Sub LoginAdmin()
        ' The tree selection goes to index 1, the second root node, so this assumes one root node
        ' is already present.
        tvMenu.Nodes.Add(_strSetup)
        tvMenu.Nodes.Add("Manufacturer")

        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub

    Protected Overrides Sub LoginInstaller()
        tvMenu.Nodes.Add(_strSetup)
        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub

    Protected Overrides Sub LoginUser()
        tvMenu.Nodes.Add(_strSetup)
        tvMenu.SelectedNode = tvMenu.Nodes(1)
    End Sub

    Protected Overrides Sub AddControls()
        ucChannels = New ucD9019Channels
        Me.Tabs.Add(ucChannels)
        pData.Controls.Add(ucChannels)
        ucChannels.Visible = False

        ' Assigning the field declared WithEvents hooks the Handles clause of
        ' ucManufacturer_bSetClick; ucManuf ends up referring to the same object.
        Me.ucManufacturer = CType(ucManuf, ucD9019Manufacturer)
        ucManuf = ucManufacturer

        ' CType throws if the returned value is not convertible to Decimal.
        ucManufacturer.nudSDMemDelTresh.Value = CType(_service.GetLogVar(_address, "SDMemThreshold"), Decimal)
        ucManufacturer.nudSDMaxFileTresh.Value = CType(_service.GetLogVar(_address, "SDNumFilesThreshold"), Decimal)
    End Sub

    Protected Overrides Sub MenuSelectElse(ByVal node As String)
        ' The switch only happens when the setup tab is not already showing: the current tab is
        ' hidden and the setup tab is shown.
        If node = _strSetup AndAlso Me.selectedTab <> TAB_SETUP Then
            Me.Tabs(selectedTab).Visible = False
            Me.selectedTab = TAB_SETUP
            Me.Tabs(selectedTab).Visible = True

            If _channels Is Nothing Then
                Me.ReadSetup()
            End If
        End If
    End Sub

    Protected Sub UpdateSetupDel()
        ' The method runs first on a worker thread, sleeps, then calls itself through Invoke; on
        ' the UI thread InvokeRequired is False, so the grid is filled there.
        System.Threading.Thread.Sleep(100)

        If Me.InvokeRequired Then
            Dim d As New DelegateUpdateSetup(AddressOf UpdateSetupDel)
            Me.Invoke(d)
        Else
            If VarTimer = "VAR_SETUP_PARAMS" Then
                ucChannels.dgwChannels.Rows.Clear()
                If Not _channels Is Nothing AndAlso _channels.Length > 0 Then
                    For i As Integer = 0 To _channels.Length - 1
                        ' Row numbers start at 1, so _channels(0) appears as row 1; the columns
                        ' are name, sensor type, sample time, address and unit.
                        ucChannels.dgwChannels.Rows.Add(New Object() {i + 1, _channels(i).CHANNEL_NAME, _channels(i).TYPE_SENSOR, _channels(i).SAMP_TIME, _channels(i).ADDRESS, _channels(i).UnitMis})
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Callback from monitoring; only the first key is checked, and ValueIsInUI makes the value be
    ''' handled once. Whether the value is valid or not, monitoring then stops and the variable list
    ''' is cleared.
    ''' </summary>
    Protected Overrides Sub dws_UpdateUI_Vars1()
        Dim varName As String = _dws.Vars(0).Key
        If varName = "VAR_SETUP_PARAMS" Then
            Dim var As MonitoredVar = _dws.Vars("VAR_SETUP_PARAMS")
            If Not var.ValueIsInUI AndAlso var.ValueIsAcquired Then
                SetUpdating(False, TAB_SETUP)

                If var.ValueIsValid Then
                    var.ValueIsInUI = True
                    ' The value arrives as serialized bytes and is turned back into the channel
                    ' array.
                    _channels = CType(BinSerializeEx.BytesToObject(CType(var.Value, Byte())), D9019Channel())

                    VarTimer = "VAR_SETUP_PARAMS"
                    Dim th = New Thread(New System.Threading.ThreadStart(AddressOf UpdateSetupDel))
                    th.Start()
                Else
                    Windows.Forms.MessageBox.Show(var.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If

                EnableCtls(True, TAB_SETUP)

                Me.Enabled = True
                _dws.MonitorEnabled = False
                _dws.Vars.Clear()
            End If
        End If
    End Sub

    Private Sub ReadSetup()
        ' The form is disabled and repainted at once; the answer comes later through
        ' dws_UpdateUI_Vars1, which enables it again.
        SetUpdating(True, TAB_SETUP)
        Me.Enabled = False
        Me.Update()

        Try
            _dws.Vars.Add("VAR_SETUP_PARAMS", New MonitoredVar("VAR_SETUP_PARAMS", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            ' On failure the state set above is undone, so the form is not left disabled.
            Windows.Forms.MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            _dws.Vars.Clear()
            SetUpdating(False, TAB_SETUP)
            EnableCtls(True, TAB_SETUP)
            Me.Enabled = True
        End Try
    End Sub

    Public Sub FormClosedEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs)
        ' The handler removes itself so that it runs only once for each opened window.
        RemoveHandler CType(pr_dw, Form).FormClosed, AddressOf FormClosedEventHandler
        finishFD()
    End Sub

    Private Sub finishFD()
        Try
            ' Logon flags are copied back from the closed window so changes made there carry over.
            ' The nodes are then taken offline and disposed. Errors are ignored.
            _IsManufacturerLogon = pr_dw.IsManufacturerLogon
            _IsMaintenanceLogon = pr_dw.IsMaintenanceLogon
            _IsUserLogon = pr_dw.IsUserLogon

            Me.Show()

            If (Not pr_nodes Is Nothing) Then
                pr_nodes.Online = False
                pr_nodes.Dispose()
                pr_nodes = Nothing
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the window of the Smart1 device on the double-clicked channel, reached through this
    ''' device's Smart1 pass-through, in a node collection of its own. This window hides until that
    ''' one closes (FormClosedEventHandler, finishFD).
    ''' </summary>
    Private Sub ucChannels_dgwChannelsCellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles ucChannels.dgwChannelsCellDoubleClick
        ' Header clicks give RowIndex -1, and rows without a matching channel are ignored.
        If e.RowIndex < 0 OrElse _channels Is Nothing OrElse e.RowIndex >= _channels.Length Then Exit Sub
        Try
            Dim nc As CALRAVEL.Nodes.Drivers.NetConfig
            nc.Assembly.FilePath = CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory() & "\"
            nc.Assembly.FileName = "CALRAVEL.Smart1.Wired.WrapperLib.dll"
            nc.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_TCP
            ' The port address is read from the AddressDriver log variable, while the device
            ' address comes from the clicked channel: for example, clicking row 2 uses
            ' _channels(2).ADDRESS.
            nc.Port.Address = CStr(_service.GetLogVar(_address, "AddressDriver"))
            Dim va As New CALRAVEL.Vars.VarAddress
            va.NetConfig = nc
            va.DeviceModel = "DM_UNKNOWN"
            va.DeviceAddress = _channels(e.RowIndex).ADDRESS.ToString
            va.ID = "VAR_MODEL"
            pr_nodes = New CALRAVEL.Nodes.Nodes
            Dim v = pr_nodes.Add(va)
            ' The driver three parent levels above the added variable gets the external driver
            ' before the nodes go online.
            v.Parent.Parent.Parent.Driver.ExtDriver = New RalravikTCPD9019
            pr_nodes.Online = True
            pr_dw = v.Parent.DeviceWindow
            pr_dw.IsManufacturerLogon = _IsManufacturerLogon
            pr_dw.IsMaintenanceLogon = _IsMaintenanceLogon
            pr_dw.IsUserLogon = _IsUserLogon
            AddHandler CType(pr_dw, Form).FormClosed, AddressOf FormClosedEventHandler
            ' This window hides and comes back through finishFD once the other one closes.
            Me.Hide()
            pr_dw.Show()
        Catch ex As Exception
            ' A failure part-way drops the half-built nodes and window references.
            If pr_nodes IsNot Nothing Then pr_nodes.Dispose()
            pr_nodes = Nothing
            pr_dw = Nothing
            Windows.Forms.MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    Private Sub ucManufacturer_bSetClick(sender As Object, e As EventArgs) Handles ucManufacturer.bSetClick
        ' Memory threshold is written as Double and the file count as Integer; CInt rounds half to
        ' even, so 2.5 becomes 2.
        _service.SetLogVar(_address, "SDMemThreshold", CDbl(ucManufacturer.nudSDMemDelTresh.Value))
        _service.SetLogVar(_address, "SDNumFilesThreshold", CInt(ucManufacturer.nudSDMaxFileTresh.Value))
    End Sub

End Class
