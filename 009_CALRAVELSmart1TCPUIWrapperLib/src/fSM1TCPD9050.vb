' Code-behind for a device window that configures a datalogger over a service: it reads and writes
' a channel setup table, shows the device clock beside the PC clock, and sends bootloader-start
' and reset commands. Each operation stops the RTC polling first, which clears the monitored
' variables. It then adds a single monitored variable and enables monitoring. The base window
' reports back through dws_UpdateUI_Vars1 for reads and dws_UpdateUI_Vars0 for writes. Those
' handlers branch on which variable is present, restore the controls, and restart RTC polling.
' _setup is the local working copy that the grid buttons edit and WriteSetup serializes.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports ZabutLegacy

Public Class fSM1TCPD9050
    Inherits DeviceWindowPlus

    ''' <summary>
    ''' Working copy of the setup table: filled by a read or by bAdd, edited locally, and sent only
    ''' by WriteSetup. Nothing until one of those happens.
    ''' </summary>
    Protected _setup As SetupTable = Nothing
    Protected _polling As Boolean = False
    Protected _isNetScan As Boolean = False
    Protected _is030Version As Boolean = False
    ''' <summary>
    ''' Consecutive invalid clock reads; reset by a valid read and by StopPolling.
    ''' </summary>
    Protected _RTFaultTimes As Integer = 0
    Protected Const _RTFaultTimesMAX = 3
    ''' <summary>
    ''' Starts 30 s in the past so the interval check does not hold back a first read; PollingRTC
    ''' overwrites it with Now.
    ''' </summary>
    Protected _RTCLastPolling As DateTime = Now.AddSeconds(-30)
    Protected Const _RTCPollingInterval = 10
    Protected Const TAB_SETUP As Integer = 1
    ''' <summary>
    ''' Gate checked by UpdateSetupDel; set only when a setup read succeeds.
    ''' </summary>
    Private VarTimer As String = ""

    Protected Overrides Sub LoadAfterModelDetecting()
        MyBase.LoadAfterModelDetecting()

        'swap tabs
        Dim t1 = ctlTabs.TabPages("tpManufacturer")
        ' The setup and manufacturer tabs are removed and re-added in that order, so the
        ' manufacturer tab ends last, after info (0) and setup (TAB_SETUP = 1). The pages are taken
        ' by name: Mono's TabControl orders the designer's pages by their child index.
        Dim t2 = tpSetup
        ctlTabs.TabPages.Remove(t2)
        ctlTabs.TabPages.Remove(t1)
        ctlTabs.TabPages.Add(t2)
        ctlTabs.TabPages.Add(t1)
        TAB_MANUFACTURER = ctlTabs.TabPages.IndexOf(t1)

        _modelVerbose = "Smart1 D9050 Datalogger"
        _title = "CALRAVEL Driver for Smart1 D9050 Datalogger"
        lblHeader.Text = _modelVerbose
        _dws.Title = _title
        Me.Text = _dws.Title
        lModel.Text = _modelVerbose
        lAddress.Text = _addressDriver

        ' A service that is a Device marks the window as opened from a network scan.
        If TypeOf (_service) Is Device Then
            _isNetScan = True
        End If
    End Sub

    Protected Overrides Sub LoadAfterAll()
        ctlTabs.SelectedTab = ctlTabs.TabPages(0)
    End Sub

    Protected Overrides Sub DoAfterFirmwareVersionDetect()
        ' The firmware flag decides whether the memory-enable checkbox is shown and whether
        ' DlEnabled is read in RefreshGrid and written in WriteSetup.
        Dim prop As Object = _service.GetLogVar(_address, "is030Version")
        _is030Version = CBool(prop)
        If _is030Version = True Then
            cbMemEn.Visible = True
        Else
            cbMemEn.Visible = False
        End If
        EnableCtls(True, TAB_SETUP)
    End Sub

    Protected Overrides Sub ctlTabs_ChangedWithoutManufacturer()
        'interrupt monitoring if it comes from a timer
        If ctlTabs.SelectedIndex <> TAB_SETUP And _polling = True Then StopPolling()

        'this selection does not comes from a dws.UpdateUI
        Select Case ctlTabs.SelectedIndex
            Case 0 'info
            Case TAB_SETUP 'setup
                ' Until the setup protection is passed nothing is read; ctlPPSetup_PPOnLogon then
                ' runs the same choice. The first visit reads the table, and later visits only
                ' resume clock polling.
                If ctlPPSetup.PPIsAuthenticated Then
                    If _setup Is Nothing Then
                        ReadSetup()
                    Else
                        PollingRTC()
                    End If
                End If
        End Select
    End Sub

    Private Sub ctlPPSetup_PPOnLogon() Handles ctlPPSetup.PPOnLogon
        If _setup Is Nothing Then
            ReadSetup()
        Else
            PollingRTC()
        End If
    End Sub

    Private Sub TC_ValueChanged(sender As Object, e As EventArgs) Handles TC.ValueChanged
        ' Minutes and seconds are coupled. A minute value of 0 sets seconds to 30, and any other
        ' value sets seconds to 0; e.g. TC = 0 gives 0 min 30 s, TC = 5 gives 5 min 0 s.
        If Convert.ToInt32(TC.Value) = 0 Then
            TCS.Value = 30
        Else
            TCS.Value = 0
        End If
    End Sub

    Private Sub bAdd_Click(sender As Object, e As EventArgs) Handles bAdd.Click
        Dim chsUsed As New List(Of Integer)
        Dim f As New ChannelDlg()

        If _setup Is Nothing Then
            f.CH.Value = 1
        Else
            ' The proposed channel is one above the highest in use; e.g. channels 1 and 4 give 5.
            ' With no table the proposal is 1.
            Dim CHM As Integer = 1
            For Each Item As TableItem In _setup.Channels
                chsUsed.Add(Item.Channel)
                If Item.Channel >= CHM Then CHM = Item.Channel + 1
            Next Item

            f.CH.Value = CHM
        End If

        f.DV.SelectedIndex = 0
        f.AD.Value = 1
        f.Sensor.SelectedIndex = 0

        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim Itm As New TableItem
            Itm.Channel = Convert.ToByte(f.CH.Value)
            ' The check runs after the dialog because the user may change the proposed number. A
            ' duplicate is refused because RefreshGrid keys rows by channel.
            If chsUsed.Contains(Itm.Channel) Then
                MsgBox("Channel already in the list!", MsgBoxStyle.Exclamation, "CALRAVEL")
                Exit Sub
            End If
            Itm.DeviceType = CByte(f.DV.SelectedValue)
            Itm.Address = Convert.ToByte(f.AD.Value)
            ' Probe types are stored 1-based from the combo index; bModify subtracts 1 to select
            ' the entry again.
            Itm.ProbeType = CByte(f.Sensor.SelectedIndex + 1)

            If _setup Is Nothing Then _setup = New SetupTable
            ' Changes stay local until the write-table button sends them.
            CType(_setup, SetupTable).Channels.Add(Itm) 'When you change the Objects in the List you dont have to change the Object - only its content
            RefreshGrid(_setup)
        End If
    End Sub

    Private Sub bModify_Click(sender As Object, e As EventArgs) Handles bModify.Click
        If dgwChannels.SelectedRows.Count > 0 Then
            ' The row is found by the channel number in the first grid column, not by grid
            ' position, because RefreshGrid sorts rows by channel.
            Dim ch As Integer = CInt(dgwChannels.SelectedRows(0).Cells(0).Value)
            Dim row As Integer = _setup.Channels.FindIndex(Function(x) x.Channel = ch)
            Dim Old As TableItem = _setup.Channels(row)

            Dim f As New ChannelDlg()
            f.CH.Value = Old.Channel
            ' The channel is locked so the replaced item keeps the key that located it.
            f.CH.Enabled = False
            f.DV.SelectedValue = Old.DeviceType
            f.AD.Value = Old.Address
            f.Sensor.SelectedIndex = Old.ProbeType - 1
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Dim Itm As New TableItem
                Itm.Channel = Convert.ToByte(f.CH.Value)
                Itm.DeviceType = CByte(f.DV.SelectedValue)
                Itm.Address = Convert.ToByte(f.AD.Value)
                Itm.ProbeType = CByte(f.Sensor.SelectedIndex + 1)

                ' The new item replaces the old one at the same list position.
                _setup.Channels(row) = Itm
                RefreshGrid(_setup)
            End If
        End If
    End Sub

    Private Sub bDelete_Click(sender As Object, e As EventArgs) Handles bDelete.Click
        If dgwChannels.SelectedRows.Count > 0 Then
            Dim ch As Integer = CInt(dgwChannels.SelectedRows(0).Cells(0).Value)
            Dim row As Integer = _setup.Channels.FindIndex(Function(x) x.Channel = ch)
            _setup.Channels.RemoveAt(row)
            RefreshGrid(_setup)
        End If
    End Sub

    Private Sub EnableTabWriteEdit(en As Boolean)
        btnwritetab.Enabled = en
        bAdd.Enabled = en
        bModify.Enabled = en
        bDelete.Enabled = en
    End Sub

    Private Sub cbMemEn_CheckedChanged(sender As Object, e As EventArgs) Handles cbMemEn.CheckedChanged
        EnableChannels(cbMemEn.Checked)
    End Sub

    Private Sub EnableChannels(en As Boolean)
        bAdd.Enabled = en
        bModify.Enabled = en
        bDelete.Enabled = en
        dgwChannels.Enabled = en
        TC.Enabled = en
        TCS.Enabled = en
        bProbeType.Enabled = en
    End Sub

#Region "override"
    ''' <summary>
    ''' Completion handler for writes, keyed by the variable WriteInit was given. For clock and
    ''' table writes it waits until _tar reports completion, shows the outcome, clears the write
    ''' state and restarts clock polling. Bootloader and reset only report through WriteResult.
    ''' </summary>
    Protected Overrides Sub dws_UpdateUI_Vars0()
        Select Case _writeVariable
            Case "VAR_DL_TIME" 'SYNC COMPLETE
                If _tar.IsCompleted Then
                    Me.Enabled = True
                    SetWriting(False)

                    If _tar.Success = True Then
                        MessageBox.Show("Clock synchronized", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    _writeVariable = ""
                    _writeArg = Nothing
                    _tar = Nothing
                    PollingRTC()
                End If
            Case "VAR_SETUP_PARAMS" 'WRITE SETUPTABLE COMPLETE
                If _tar.IsCompleted Then
                    Me.Enabled = True
                    SetWriting(False)

                    If _tar.Success = True Then
                        MessageBox.Show("Table successfully sent", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(_tar.Error.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    _writeVariable = ""
                    _writeArg = Nothing
                    _tar = Nothing
                    PollingRTC()
                End If
            Case "VAR_AVVIO"
                WriteResult("Bootloader started successfully.")
            Case "VAR_RESET_DEVICE"
                WriteResult("Device reset successfully.")
        End Select
    End Sub

    Protected Overrides Sub dws_UpdateUI_Vars1()
        ' Each operation clears Vars before adding its own variable, so the first key names the
        ' operation in progress.
        Dim firstVar As String = _dws.Vars(0).Key
        Dim mvSetup As MonitoredVar
        Dim mvProbe As MonitoredVar

        'Setup tab
        Select Case firstVar
            Case "VAR_SETUP_PARAMS"
                mvSetup = _dws.Vars("VAR_SETUP_PARAMS")
                ' ValueIsInUI makes each acquired value be handled once, although this handler
                ' runs on every monitor tick.
                If mvSetup.ValueIsInUI Then Exit Sub
                If mvSetup.ValueIsAcquired = False Then Exit Sub
                SetUpdating(False, TAB_SETUP)
                If mvSetup.ValueIsValid Then
                    mvSetup.ValueIsInUI = True
                    ' The received bytes are deserialized back into a SetupTable, the inverse of
                    ' ObjectToBytes in WriteSetup.
                    _setup = CType(Adranon.BinSerializeEx.BytesToObject(mvSetup.Value), SetupTable)
                    EnableCtls(True, TAB_SETUP)
                    Me.Enabled = True

                    _dws.Vars.Clear()
                    _dws.MonitorEnabled = False
                    EnableTabWriteEdit(True)
                    VarTimer = "VAR_SETUP_PARAMS"
                    ' The grid is refreshed and polling restarted from UpdateSetupDel, started on
                    ' a worker thread, rather than inside this monitor callback.
                    Dim t As New Threading.Thread(AddressOf UpdateSetupDel)
                    t.Start()
                Else
                    MessageBox.Show(mvSetup.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    RefreshGrid(Nothing)
                    EnableTabWriteEdit(False)
                    EnableCtls(True, TAB_SETUP)
                    Me.Enabled = True
                    _dws.Vars.Clear()
                    PollingRTC()
                End If
                Exit Sub
            Case "VAR_PROBE_TAB"
                mvProbe = _dws.Vars("VAR_PROBE_TAB")
                If mvProbe.ValueIsInUI Then Exit Sub
                If mvProbe.ValueIsAcquired = False Then Exit Sub
                SetUpdating(False, TAB_SETUP)
                If mvProbe.ValueIsValid Then
                    mvProbe.ValueIsInUI = True
                    Dim Probes As Byte() = _service.Var_GetValue(_address, "VAR_PROBE_TAB")
                    Dim ResultStr As String = ""
                    If Probes Is Nothing OrElse Probes.Length = 0 Then
                        ResultStr = "No Probe Found"
                    Else
                        ResultStr = "Probes Found:" & vbCrLf
                        ' The probe list is read as pairs: even bytes are device types and odd
                        ' bytes are addresses; e.g. bytes {2, 7} give one line with type 2 and
                        ' address 7.
                        For i As Integer = 0 To Probes.Length - 1 Step 2
                            ResultStr &= "Type: " & TableItem.DeviceTypeStr(Probes(i)) & ", Address: " & Probes(i + 1).ToString & vbCrLf
                        Next
                    End If
                    MsgBox(ResultStr, MsgBoxStyle.Information, "CALRAVEL")
                Else
                    MessageBox.Show(mvProbe.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End If
                EnableCtls(True, TAB_SETUP)
                Me.Enabled = True

                _dws.Vars.Clear()
                PollingRTC() 'Risetta il Monitoring in uso prima della selezione del tab devo partire con la chiamata
                Exit Sub
            Case "VAR_DL_TIME"
                'RTC
                Dim mvRTC = _dws.Vars("VAR_DL_TIME")
                ' The PC time is refreshed on every tick, while the device time only changes when
                ' a new read arrives.
                lblTimePC.Text = Now.ToString("dd/MM/yyyy HH:mm:ss")
                If mvRTC.ValueIsInUI = False AndAlso mvRTC.ValueIsAcquired = True Then
                    mvRTC.ValueIsInUI = True
                    If mvRTC.ValueIsValid Then
                        UpdateRTC(mvRTC.Value)
                        _RTFaultTimes = 0
                    Else
                        _RTFaultTimes += 1
                    End If

                    ' Only after three invalid reads in a row does the device time show Err, so
                    ' one failed read leaves the last good time shown.
                    If _RTFaultTimes >= _RTFaultTimesMAX Then
                        UpdateRTC(Nothing)
                    End If
                End If

                ' A new clock read is requested at most every 10 s. Clearing ValueIsInUI lets the
                ' next acquired value be shown.
                If _RTCLastPolling.AddSeconds(_RTCPollingInterval) < Now Then
                    mvRTC.ReadIfNotBusy()
                    _RTCLastPolling = Now
                    _initTime = Now
                    mvRTC.ValueIsInUI = False
                End If
        End Select
    End Sub
#End Region

#Region "write tab procedures"
    Protected Sub UpdateRTC(d As DateTime)
        ' For a DateTime, Nothing is the default value, so UpdateRTC(Nothing) shows Err.
        If d = Nothing Then
            lblTimeDevice.Text = "Err"
        Else
            lblTimeDevice.Text = d.ToString("dd/MM/yyyy HH:mm:ss")
        End If
    End Sub

    ''' <summary>
    ''' delegate to update the setup tab after click on its tab
    ''' </summary>
    Public Delegate Sub DelegateUpdateSetup()

    ''' <summary>
    ''' update the setup tab after click on its tab
    ''' </summary>
    Protected Sub UpdateSetupDel()
        ' The sleep runs on the worker thread and again when the method is re-entered on the UI
        ' thread through Invoke.
        Threading.Thread.Sleep(100)
        If InvokeRequired Then
            Dim d As New DelegateUpdateSetup(AddressOf UpdateSetupDel)
            Invoke(d)
            Exit Sub
        End If

        If VarTimer = "VAR_SETUP_PARAMS" Then
            RefreshGrid(_setup)
            PollingRTC()
        End If
    End Sub

    Private Sub RefreshGrid(_st As SetupTable)
        dgwChannels.Rows.Clear()

        If _st IsNot Nothing Then
            ' The SortedList orders rows by channel number; its Add rejects a repeated channel,
            ' which bAdd prevents.
            Dim tmp As New SortedList(Of Integer, TableItem)

            For Each Item As TableItem In _st.Channels
                tmp.Add(Item.Channel, Item)
            Next

            For Each Item As TableItem In tmp.Values
                dgwChannels.Rows.Add(Item.Channel, Item.DeviceTypeStr, Item.Address, Item.ProbeTypeStr)
            Next

            ' Minutes are set before seconds, so the table's seconds value overrides the one set
            ' by TC_ValueChanged.
            TC.Value = _st.SamplingTimeMin
            TCS.Value = _st.SamplingTimeSec

            If _is030Version = True Then
                If _st.DlEnabled = 0 Then
                    cbMemEn.Checked = False
                Else
                    cbMemEn.Checked = True
                End If
                ' The channel controls follow the memory-enable state only on firmware with the
                ' flag; otherwise they keep their current state.
                EnableChannels(cbMemEn.Checked)
            End If
        End If

    End Sub

    Protected Sub PollingRTC()
        _polling = True
        Me.Update()
        Try
            ' The "polling" marker separates clock monitoring from pending writes that use
            ' _writeArg.
            _writeArg = "polling"
            _dws.Vars.Add("VAR_DL_TIME", New MonitoredVar("VAR_DL_TIME", _address, _service))
            _initTime = Now
            _RTCLastPolling = Now
            ' Timestamps are set before monitoring is enabled, so the first forced re-read in
            ' dws_UpdateUI_Vars1 comes 10 s later.
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' On failure the partly added variable and monitor state are cleared.
            StopPolling()
        End Try
    End Sub

    Private Sub StopPolling()
        _dws.MonitorEnabled = False
        _dws.Vars.Clear()
        _polling = False
        _RTFaultTimes = 0
    End Sub

    Protected Sub WriteRTC()
        Try
            'the polling contains even the reading of the RTC. It's better to disable it before resetting the RTC
            StopPolling()
            WriteInit("VAR_DL_TIME", Now)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ReadSetup()
        StopPolling()
        SetUpdating(True, TAB_SETUP)
        ' The form stays disabled until dws_UpdateUI_Vars1 handles the result; the catch
        ' re-enables it if the request could not start.
        Me.Enabled = False
        Me.Update()

        Try
            _dws.Vars.Add("VAR_SETUP_PARAMS", New MonitoredVar("VAR_SETUP_PARAMS", _address, _service))
            _initTime = Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            Me.Enabled = True
            SetUpdating(False, TAB_SETUP)
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub WriteSetup()
        StopPolling()
        Try
            If _is030Version = True Then
                If cbMemEn.Checked = True Then
                    _setup.DlEnabled = 1
                Else
                    _setup.DlEnabled = 0
                End If
            End If

            ' The channel count is derived from the list, so it always matches what is serialized;
            ' e.g. three rows give 3. More than 255 rows make CByte throw, which the catch shows.
            _setup.ChannelNumber = CByte(_setup.Channels.Count)
            _setup.SamplingTimeMin = Convert.ToByte(TC.Value)
            _setup.SamplingTimeSec = Convert.ToByte(TCS.Value)

            Dim bin As Object = Adranon.BinSerializeEx.ObjectToBytes(_setup)
            ' The result arrives in dws_UpdateUI_Vars0 under VAR_SETUP_PARAMS, which restarts
            ' polling.
            WriteInit("VAR_SETUP_PARAMS", bin)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as ReadSetup; the reply is decoded as type/address pairs in dws_UpdateUI_Vars1.
    ''' </summary>
    Private Sub ReadProbes()
        StopPolling()
        SetUpdating(True, TAB_SETUP)
        Me.Enabled = False
        Me.Update()

        Try
            _dws.Vars.Add("VAR_PROBE_TAB", New MonitoredVar("VAR_PROBE_TAB", _address, _service))
            _initTime = Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            Me.Enabled = True
            SetUpdating(False, TAB_SETUP)
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub AvviaBootloader()
        StopPolling()
        Try
            ' The value True acts only as a trigger for the command variable.
            Dim bin As Object = True
            WriteInit("VAR_AVVIO", bin)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ResetDevice()
        ' Unlike the clock and table writes, the completion handler does not restart clock polling
        ' after this command.
        StopPolling()
        Try
            Dim bin As Object = True
            WriteInit("VAR_RESET_DEVICE", bin)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

#End Region

#Region "write tab sender"
    Private Sub btnSync_Click(sender As Object, e As EventArgs) Handles btnSync.Click
        WriteRTC()
    End Sub

    Private Sub btnreadtab_Click(sender As Object, e As EventArgs) Handles btnreadtab.Click
        ReadSetup()
    End Sub

    Private Sub btnwritetab_Click(sender As Object, e As EventArgs) Handles btnwritetab.Click
        WriteSetup()
    End Sub

    Private Sub bProbeType_Click(sender As Object, e As EventArgs) Handles bProbeType.Click
        ReadProbes()
    End Sub

    Private Sub bAvviaBootloader_Click(sender As Object, e As EventArgs) Handles bAvviaBootloader.Click
        AvviaBootloader()
    End Sub

    Private Sub bResetDev_Click(sender As Object, e As EventArgs) Handles bResetDev.Click
        ResetDevice()
    End Sub

#End Region

End Class
