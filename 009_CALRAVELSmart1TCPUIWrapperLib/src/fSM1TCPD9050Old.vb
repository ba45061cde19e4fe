Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes

''' <summary>
''' Form for a Smart1 D9050 datalogger. On load it saves the VAR_DL_TIME poll interval and monitor
''' mode, switches them to 10-second no-idle polling, and registers the firmware and serial
''' variables for monitoring; on closing it writes the saved values back. A one-second timer runs
''' UpdateUI through a delegate, which shows PC and device time and fills the manufacturer control
''' once both identity values are acquired and valid. The channel setup table `tp` is read from the
''' device as serialized bytes, edited in memory through the add, edit and remove buttons, shown
''' sorted in the grid, and written back as bytes. The other buttons each run one blocking variable
''' read or write.
''' </summary>
Public Class fSM1TCPD9050Old

#Region " Variables and Constants "


    ''' <summary>
    ''' Holds the window title and the monitored variables keyed by name; UpdateUI looks them up by
    ''' the same keys VarInit adds, so VarInit must have run first.
    ''' </summary>
    Protected WithEvents _dws As CALRAVEL.Nodes.Devices.DeviceWindowState

    Private Delegate Sub d_UpdateUI()

#Region "Old Logger vars"
    ''' <summary>
    ''' VarMon and Interval of VAR_DL_TIME as they were before VarInit overwrote them; FormClosing
    ''' writes them back to the device.
    ''' </summary>
    Private _varDLTimeOldMonitorStatus As VAR_MON
    Private _varDLTimeOldInterval As Double
#End Region

    Private _d_UpdateUI As d_UpdateUI
    ''' <summary>
    ''' Cleared once a device time is shown, and also at the end of every UpdateUI pass.
    ''' </summary>
    Private _firstTime As Boolean = True
    Private _unloading As Boolean = False
    ''' <summary>
    ''' Set only after a setup table read succeeds; while it is False, switching to the channel tab
    ''' triggers a read.
    ''' </summary>
    Private _readChannels As Boolean = False
    ''' <summary>
    ''' Starts as an empty table, is replaced by each successful read, is changed by the channel
    ''' buttons, and is serialized as a whole on write.
    ''' </summary>
    Dim tp As New CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.SetupTable
#End Region

#Region " Form "
    ''' <summary>
    ''' The button stays disabled while the blocking read runs, and the Finally re-enables it on
    ''' success, error or early return.
    ''' </summary>
    Private Sub btnleggi_Click(ByVal sender As Object, ByVal E As EventArgs) Handles btnleggi.Click
        btnleggi.Enabled = False
        Try
            Dim op As TaskAsyncResult
            op = _service.ExecuteVarRead(_address, "VAR_DL_CHANNEL1")
            TaskAsyncResult.WaitForComplete(op)
            ' A failed operation rethrows its stored error so the Catch reports it.
            If Not op.Success Then Throw op.Error
            MessageBox.Show("Data downloaded successfully", Me.Name, MessageBoxButtons.OK)
            Return
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnleggi.Enabled = True
        End Try
    End Sub

    Private Sub fSM1TCPD9050Old_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) Handles Me.FormClosing
        ' Only closes not started by the user set _unloading, which stops timer ticks; the
        ' settings below are restored for every close reason.
        If e.CloseReason <> CloseReason.UserClosing Then Me.Destroy()

        'Comando ripristino vecchio datalog time
        _service.SetVarProp(_address, "VAR_DL_TIME", "Interval", CInt(_varDLTimeOldInterval))
        ' The interval was saved as a Double and is sent back as an Integer, e.g. 5.0 becomes 5.
        _service.SetVarProp(_address, "VAR_DL_TIME", "VarMon", CShort(_varDLTimeOldMonitorStatus))
    End Sub

    Private Sub Destroy()
        _unloading = True
    End Sub

    Private Sub fSM1TCPD9050Old_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        ' This is a shared setting, so it turns off cross-thread checks for every control in the
        ' process, not just this form.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        Try
            _dws = New CALRAVEL.Nodes.Devices.DeviceWindowState
            _dws.Title = "CALRAVEL Driver for Smart1 D9050 Datalogger"
            Me.Text = _dws.Title
            lblHeader.Text = "Smart1 D9050 Datalogger"
            _d_UpdateUI = AddressOf UpdateUI

            ' Must precede the timer start, because UpdateUI reads the two variables VarInit adds
            ' to _dws.Vars.
            Call VarInit()

            ' The device time label shows the placeholder until a polled device time replaces it.
            Call SetUpdating(True)
            tmrRead.Interval = 1000
            tmrRead.Start()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The old VarMon and Interval are both read before either is overwritten, so the saved values
    ''' are the device settings from before this form opened.
    ''' </summary>
    Private Sub VarInit()
        'VARIABLES MONITORING
        _varDLTimeOldMonitorStatus = CShort(_service.GetVarProp(_address, "VAR_DL_TIME", "VarMon"))
        _dws.Vars.Add("VAR_FIRMWARE_VERSION", New CALRAVEL.Nodes.Devices.MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
        _dws.Vars.Add("VAR_SERIAL_NUMBER", New CALRAVEL.Nodes.Devices.MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))

        _varDLTimeOldInterval = CDbl(_service.GetVarProp(_address, "VAR_DL_TIME", "Interval"))
        _service.SetVarProp(_address, "VAR_DL_TIME", "Interval", 10) '10 sec Refresh Clock
        ' Together with the interval change, this is undone in FormClosing from the saved fields.
        _service.SetVarProp(_address, "VAR_DL_TIME", "VarMon", CShort(VAR_MON.VAR_MON_NOIDLE))
    End Sub

#End Region

#Region " UpdateUI "

    ''' <summary>
    ''' Only True changes the label; a False call leaves whatever time is shown.
    ''' </summary>
    Private Sub SetUpdating(ByVal flag As Boolean)
        If flag Then
            lblTimeDevice.Text = "updating..."
        End If
    End Sub

    Private Sub tmrRead_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmrRead.Tick
        Try
            If _unloading Then Return
            ' Errors are swallowed so the timer keeps ticking every second.
            InvocationHelper(Of d_UpdateUI).Invoke(_d_UpdateUI)
        Catch ex As Exception
            'not to loose the 1-sec frequency even in case of error
        End Try
    End Sub

    Private Sub UpdateUI()

        ' Static, so the flag persists across calls and makes a pass return at once while an
        ' earlier pass is still running.
        Static busy As Boolean = False
        If busy Then Return
        Try
            busy = True

            Dim firmwareVar As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars.Item("VAR_FIRMWARE_VERSION")
            Dim serialVar As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars.Item("VAR_SERIAL_NUMBER")

            lblTimePC.Text = Format(Date.Now, "dd.MM.yyyy HH:mm:ss")
            ' The device time is shown only when a polled value exists and parses as a date;
            ' otherwise the label keeps its previous text.
            If _service.GetVarProp(_address, "VAR_DL_TIME", "PolledValueAcquired") Then
                Dim d = _service.GetVarProp(_address, "VAR_DL_TIME", "Value")
                If IsDate(d) Then
                    lblTimeDevice.Text = Format(d, "dd.MM.yyyy HH:mm:ss")
                    _firstTime = False
                End If
            End If

            ' The manufacturer control is filled once, when both values are acquired and valid;
            ' the ValueIsInUI flags then stop further updates.
            If Not firmwareVar.ValueIsInUI Or Not serialVar.ValueIsInUI Then
                If firmwareVar.ValueIsAcquired AndAlso firmwareVar.ValueIsValid AndAlso serialVar.ValueIsAcquired AndAlso serialVar.ValueIsValid Then
                    UpdateManufacturerUI(firmwareVar.Value.ToString, serialVar.Value.ToString)
                    firmwareVar.ValueIsInUI = True
                    serialVar.ValueIsInUI = True
                End If
            End If
            'READ VARIABLES
            If Not firmwareVar.ValueIsInUI Then firmwareVar.ReadIfNotBusy()
            ' Together with the line above, each identity variable not yet shown is requested
            ' again on every pass until it appears.
            If Not serialVar.ValueIsInUI Then serialVar.ReadIfNotBusy()

            'Active Until 1st Read
            If _firstTime = False Then Call SetUpdating(False)

        Catch ex As Exception

        Finally
            ' Clearing busy lets the next tick run; _firstTime is forced False whether or not a
            ' device time arrived.
            busy = False
            _firstTime = False
        End Try
    End Sub

    Protected Sub UpdateManufacturerUI(ByVal firmwareVersion As String, ByVal serialNumber As String)
        Me.uctManufacturer1.MFFirmwareVersion = firmwareVersion
        Me.uctManufacturer1.MFSerialNumber = serialNumber
    End Sub

#End Region

    Private Sub btnSync_Click(sender As System.Object, e As System.EventArgs) Handles btnSync.Click
        btnSync.Enabled = False
        Try
            Dim op As TaskAsyncResult
            ' The PC's local time at the moment of the click is written as the device clock.
            op = _service.ExecuteVarWrite(_address, "VAR_DL_TIME", Date.Now)
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error
            MessageBox.Show("Clock synchronized", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnSync.Enabled = True
        End Try
    End Sub

    Private Sub btnreadtab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnreadtab.Click
        Call ReadChannels()
    End Sub

    ''' <summary>
    ''' Reads VAR_SETUP_PARAMS, turns its byte value back into a SetupTable with BinSerializeEx,
    ''' replaces tp and redraws the grid.
    ''' </summary>
    Private Sub ReadChannels()
        btnreadtab.Enabled = False
        Try
            Dim op As TaskAsyncResult
            op = _service.ExecuteVarRead(_address, "VAR_SETUP_PARAMS")
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error
            Dim obj2 = BinSerializeEx.BytesToObject(CType(_service.GetVarProp(_address, "VAR_SETUP_PARAMS", "Value"), Byte()))
            ' A value that is not a SetupTable throws here and is reported, leaving tp unchanged.
            tp = DirectCast(obj2, CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.SetupTable)
            Call RefreshGrid()
            ' Set only after the grid refresh succeeds, so a failed read lets the tab handler try
            ' again.
            _readChannels = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnreadtab.Enabled = True
        End Try
    End Sub

    Private Sub btnwritetab_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnwritetab.Click
        btnwritetab.Enabled = False
        Try
            ' The count is stored in the table itself, e.g. 3 channels gives 3; above 255 CByte
            ' throws and the error is shown.
            tp.ChannelNumber = CByte(tp.Channels.Count)
            tp.SamplingTimeMin = Convert.ToByte(TC.Value)
            tp.SamplingTimeSec = Convert.ToByte(TCS.Value)

            Dim op As TaskAsyncResult
            ' Mirrors the deserialization in ReadChannels, so the whole table goes out as one byte
            ' array.
            Dim obj = BinSerializeEx.ObjectToBytes(tp)
            op = _service.ExecuteVarWrite(_address, "VAR_SETUP_PARAMS", obj)
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error
            MessageBox.Show("Table successfully sent", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnwritetab.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Rows are ordered by channel number through a SortedList, e.g. channels 3, 1, 2 become rows
    ''' 1, 2, 3; a duplicate channel number makes SortedList.Add throw.
    ''' </summary>
    Private Sub RefreshGrid()
        dgwChannels.Rows.Clear()
        Dim slt As New SortedList(Of Integer, CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem)
        For Each l As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem In tp.Channels
            slt.Add(CInt(l.Channel), l)
        Next
        For Each l As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem In slt.Values
            With l
                dgwChannels.Rows.Add(New Object() {.Channel, .DeviceTypeStr, .Address, .ProbeTypeStr})
            End With
        Next
        ' Setting TC fires TC_ValueChanged, which resets TCS, so TCS must be assigned after it to
        ' keep the table's seconds.
        TC.Value = tp.SamplingTimeMin
        TCS.Value = tp.SamplingTimeSec
    End Sub

    Private Sub Button3_Click(sender As System.Object, e As System.EventArgs) Handles Button3.Click
        If dgwChannels.SelectedRows.Count > 0 Then
            ' The channel number is read from the first cell of the first selected row and used to
            ' find the table entry.
            Dim selChannel As Byte = CByte(dgwChannels.SelectedRows(0).Cells(0).Value)
            Dim s As Integer = tp.Channels.FindIndex(Function(t) t.Channel = selChannel)
            tp.Channels.RemoveAt(s)
            RefreshGrid()
        End If
    End Sub

    ''' <summary>
    ''' Proposes a channel number one above the highest existing one, e.g. channels 1 and 4 give 5
    ''' and an empty table gives 1, and collects the existing numbers to reject duplicates.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim l As New List(Of Integer)
        Dim ch As New ChannelDlg
        If tp Is Nothing Then
            ch.CH.Value = 1
        Else
            Dim nch As Integer = 1
            For Each t In tp.Channels
                l.Add(t.Channel)
                If CInt(t.Channel) >= nch Then nch = t.Channel + 1
            Next
            ch.CH.Value = nch
        End If
        ch.DV.SelectedIndex = 0
        ch.AD.Value = 1
        ch.Sensor.SelectedIndex = 0
        If ch.ShowDialog() = DialogResult.OK Then
            Dim l2 As New CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem
            l2.Channel = Convert.ToByte(ch.CH.Value)
            If l.Contains(l2.Channel) Then
                MsgBox("Channel already in the list!", MsgBoxStyle.Exclamation, "CALRAVEL")
                Exit Sub
            End If
            ' DeviceType comes from the combo's SelectedValue, while the probe type comes from its
            ' index.
            l2.DeviceType = CByte(ch.DV.SelectedValue)
            l2.Address = Convert.ToByte(ch.AD.Value)
            ' ProbeType is stored 1-based from the 0-based combo index; the edit handler subtracts
            ' 1 when loading it back.
            l2.ProbeType = CByte(ch.Sensor.SelectedIndex + 1)
            tp.Channels.Add(l2)
            RefreshGrid()
        End If
    End Sub

    ''' <summary>
    ''' Edits the selected channel. The channel number field is locked, so the replacement keeps the
    ''' same number and is written back to the same list index.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        If dgwChannels.SelectedRows.Count > 0 Then
            Dim selChannel As Byte = CByte(dgwChannels.SelectedRows(0).Cells(0).Value)
            Dim s As Integer = tp.Channels.FindIndex(Function(t) t.Channel = selChannel)
            Dim l2 As CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem = tp.Channels(s)
            Dim ch As New ChannelDlg
            ch.CH.Value = l2.Channel
            ch.CH.Enabled = False
            ch.DV.SelectedValue = l2.DeviceType
            ch.AD.Value = l2.Address
            ch.Sensor.SelectedIndex = l2.ProbeType - 1
            If ch.ShowDialog() = DialogResult.OK Then
                Dim l3 As New CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem
                l3.Channel = Convert.ToByte(ch.CH.Value)
                l3.DeviceType = CByte(ch.DV.SelectedValue)
                l3.Address = Convert.ToByte(ch.AD.Value)
                l3.ProbeType = CByte(ch.Sensor.SelectedIndex + 1)
                tp.Channels(s) = l3
                RefreshGrid()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes True to VAR_AVVIO; btnreset writes False to the same variable.
    ''' </summary>
    Private Sub Button4_Click(sender As System.Object, e As System.EventArgs) Handles Button4.Click
        Button4.Enabled = False
        Try
            Dim op As TaskAsyncResult
            op = _service.ExecuteVarWrite(_address, "VAR_AVVIO", True)
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error
            MessageBox.Show("Primo avvio disattivato", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Button4.Enabled = True
        End Try
    End Sub

    Private Sub btnreset_Click(sender As System.Object, e As System.EventArgs) Handles btnreset.Click
        btnreset.Enabled = False
        Try
            Dim op As TaskAsyncResult
            op = _service.ExecuteVarWrite(_address, "VAR_AVVIO", False)
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error
            MessageBox.Show("Primo avvio settato", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnreset.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Any change of minutes resets the seconds: 0 minutes gives 30 seconds, and any other value
    ''' gives 0 seconds.
    ''' </summary>
    Private Sub TC_ValueChanged(sender As System.Object, e As System.EventArgs) Handles TC.ValueChanged
        If Convert.ToInt32(TC.Value) = 0 Then
            TCS.Value = 30
        Else
            TCS.Value = 0
        End If
    End Sub

    Private Sub TabControl1_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles TabControl1.SelectedIndexChanged
        ' Tab index 1 triggers an automatic read until one succeeds.
        If TabControl1.SelectedIndex = 1 AndAlso _readChannels = False Then ReadChannels()
    End Sub

    Private Sub bProbeType_Click(sender As System.Object, e As System.EventArgs) Handles bProbeType.Click
        Call ReadProbes()
    End Sub

    ''' <summary>
    ''' Reads VAR_PROBE_TAB and lists its bytes in pairs: each even index is a device type, shown as
    ''' text, and the next byte is that probe's address.
    ''' </summary>
    Private Sub ReadProbes()
        bProbeType.Enabled = False
        Try
            Dim op As TaskAsyncResult
            Dim out As String = ""
            op = _service.ExecuteVarRead(_address, "VAR_PROBE_TAB")
            TaskAsyncResult.WaitForComplete(op)
            If Not op.Success Then Throw op.Error

            ' The raw byte value is fetched with Var_GetValue; Nothing or an empty array gives "No
            ' Probe Found".
            Dim proTab() As Byte = _service.Var_GetValue(_address, "VAR_PROBE_TAB")
            If proTab Is Nothing OrElse proTab.Length = 0 Then
                out = "No Probe Found"
            Else
                out = "Probes Found:" & vbCrLf
                For i As Integer = 0 To proTab.Length - 1 Step 2
                    ' For example, four bytes give two lines, one for each type and address pair.
                    out &= "Type: " & CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.TableItem.DeviceTypeStr(proTab(i)) & ", Address: " & proTab(i + 1).ToString & vbCrLf
                Next
            End If

            MsgBox(out, MsgBoxStyle.Information, "CALRAVEL")

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            bProbeType.Enabled = True
        End Try
    End Sub

End Class
