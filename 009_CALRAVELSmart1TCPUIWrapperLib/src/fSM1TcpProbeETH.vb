' A Windows Forms device window for a Smart1 probe over Ethernet, which shows and edits values
' held on the device. On load it registers four monitored variables in a DeviceWindowState and
' changes how VAR_DL_TIME is monitored. The periodic UpdateUI handler requests any value not yet
' valid and copies acquired values into the manufacturer, trigger-time and clock controls. Each
' button handler writes or reads one device variable through _service, blocks on the
' TaskAsyncResult and reports the outcome in a message box. VarInit saves the previous VAR_DL_TIME
' interval and monitor mode, and a close by the user restores them.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Controls
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Logic


Public Class fSM1TCPPROBEETH
    Inherits DeviceWindow

    ''' <summary>
    ''' Tab page indices into TabControl1; TAB_MANUFACTURER picks the page that _dws_EnableCtls
    ''' switches on and off.
    ''' </summary>
    Protected Const TAB_CLOCK As Integer = 0
    Protected Const TAB_REAL_TIME As Integer = 1
    Protected Const TAB_MANUFACTURER As Integer = 2
    ''' <summary>
    ''' Declared WithEvents so that its UpdateUI and EnableCtls events reach the Handles methods
    ''' below; it is created at the start of Load.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState
    '---------------------------
    ' Vars
    '---------------------------
    Private _varDLTimeOldMonitorStatus As VAR_MON
    Private _varDLTimeOldInterval As Double
    '---------------------------

    Private Sub fSM1TCPPROBEETH_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This is a bit faster with automatic cross-thread call checking disabled
        Control.CheckForIllegalCrossThreadCalls = False ' also throws an exception during deserialization of certain objects otherwise...

        ' Any failure during setup is shown in a message box and the form stays open, possibly
        ' with only part of its setup done.
        Try
            '-------------------------------------------------------------------------
            ' Window initialization
            '-------------------------------------------------------------------------
            ' Enables/diables all contronls not purely related to communication
            ' Usually all controls are disabled and are enabled one by one, after
            ' reading it's content from the device.
            ' The _dws's method _dws_EnableCtrls gets called directly from UI 
            ' thread and, in turn, calls the enable/disable function defined here
            '-------------------------------------------------------------------------
            _dws = New DeviceWindowState
            ' Disable all
            _dws_EnableCtls(False)
            _dws.Title = "CALRAVEL Driver for Smart1 Probe Ethernet"
            Me.Text = _dws.Title
            lblHeader.Text = "Smart1 Probe Ethernet"

            '----------------------------------------------------------------------
            ' Init vars
            '----------------------------------------------------------------------
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))
            _dws.Vars.Add("VAR_DL_TRIGGERTIME", New MonitoredVar("VAR_DL_TRIGGERTIME", _address, _service))
            ' These keys must match the strings that _dws_UpdateUI uses to look the vars up.
            _dws.Vars.Add("VAR_DL_TIME", New MonitoredVar("VAR_DL_TIME", _address, _service))


            ' Set back to False in FormClosing when the user closes the window.
            _dws.MonitorEnabled = True
            '-------------------------------------------------------------------------
            '--- Var Init ------------------------------------------------------------
            VarInit()


        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    '================================================================================
    ' Form Closing
    '================================================================================
    Protected Overridable Sub fSM1TCPPROBEETH_FormClosing(ByVal sender As Object, ByRef e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' For any close reason other than the user, the window is only marked as unloading, and
        ' the VAR_DL_TIME settings are not restored.
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
            Return
        End If

        ' Writes back the values captured in VarInit. If Load threw before VarInit ran, the fields
        ' still hold their defaults, and those defaults are written.
        _service.Var_SetInterval(_address, "VAR_DL_TIME", _varDLTimeOldInterval)
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", _varDLTimeOldMonitorStatus)
        _dws.MonitorEnabled = False

    End Sub
    Protected Overridable Sub Destroy()
        Try

            ' Exceptions here are swallowed so the close can go ahead.
            If _dws IsNot Nothing Then
                _dws.Unloading = True
            End If
        Catch
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    '- Serial Number  SET ---------------------------------------------------------
    '-------------------------------------------------------------------------------
    ' VAR_SERIAL_NUMBER
    Private Sub uctManufacturer1_SerialNumberChanged(ByVal sn As String) Handles uctManufacturer1.MFSerialNumberChanged
        ' Both the control and the manufacturer tab are disabled while the blocking write runs, so
        ' no second edit starts in the meantime.
        uctManufacturer1.Enabled = False
        Try
            _dws_EnableCtls(False)

            Dim ta As TaskAsyncResult
            Dim snValue As Object = sn

            ta = _service.ExecuteVarWrite(_address, "VAR_SERIAL_NUMBER", snValue)
            ' Blocks the UI thread until the device write completes.
            TaskAsyncResult.WaitForComplete(ta)
            ' A failed task rethrows its own error, which the Catch below shows to the user.
            If Not ta.Success Then Throw ta.Error


            MessageBox.Show("Serial Number set successfully.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The controls are re-enabled whatever the result. The next UpdateUI tick then enables
            ' or disables the tab again based on whether the vars are valid.
            uctManufacturer1.Enabled = True
            Try
                _dws_EnableCtls(True)
            Catch ignored As Exception

            End Try
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    '- _dws_UpdateUI : called periodically every second, when the device is online
    '-       UI will be disabled in "offline" state
    '-------------------------------------------------------------------------------
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        ' Errors are only written to the console, so a failing tick shows nothing and the next
        ' tick tries again.
        Try
            Dim mvFirmwareVersion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
            Dim mvSerialNumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")
            Dim mvDLCurrTime As MonitoredVar = _dws.Vars("VAR_DL_TIME")
            Dim mvTC As MonitoredVar = Nothing

            mvTC = _dws.Vars("VAR_DL_TRIGGERTIME")

            '---------------------------------------------------------------------------
            ' MANUFACTURER
            If (Not mvFirmwareVersion.ValueIsInUI) Or (Not mvSerialNumber.ValueIsInUI) Then
                If mvFirmwareVersion.ValueIsAcquired AndAlso mvFirmwareVersion.ValueIsValid AndAlso
                    mvSerialNumber.ValueIsAcquired AndAlso mvSerialNumber.ValueIsValid Then
                    UpdateManufacturerUI(CType(mvFirmwareVersion.Value, String), CType(mvSerialNumber.Value, String))
                    mvFirmwareVersion.ValueIsInUI = True
                    mvSerialNumber.ValueIsInUI = True
                End If
            End If

            If Not mvTC.ValueIsInUI Then
                If mvTC.ValueIsAcquired AndAlso mvTC.ValueIsValid Then
                    ' BtnSetTc writes this variable as a number of seconds, SEC + MIN*60. Read
                    ' back that way, 3725 gives TotalMinutes of about 62.08, so MIN shows 62 and
                    ' SEC shows 5.
                    Dim tc As New TimeSpanEx(CType(mvTC.Value, Double))

                
                    ' With no hour field, the hours are shown as minutes.
                    MIN.Value = Math.Floor(tc.TimeSpan.TotalMinutes)
                    SEC.Value = tc.TimeSpan.Seconds
                    mvTC.ValueIsInUI = True
                End If
            End If
            ' Each var not yet acquired and valid is requested again on every tick, so a failed or
            ' pending read keeps being retried.
            If (Not (mvFirmwareVersion.ValueIsAcquired And mvFirmwareVersion.ValueIsValid)) Then mvFirmwareVersion.ReadIfNotBusy()
            If (Not (mvSerialNumber.ValueIsAcquired And mvSerialNumber.ValueIsValid)) Then mvSerialNumber.ReadIfNotBusy()
            If Not (mvTC.ValueIsAcquired And mvTC.ValueIsValid) Then mvTC.ReadIfNotBusy()

            ' READ VAR_DL_TIME and displayed in UI / if not busy read it again
            If (mvFirmwareVersion.ValueIsInUI And mvSerialNumber.ValueIsInUI) And (Not mvDLCurrTime.ValueIsInUI) AndAlso mvDLCurrTime.ValueIsAcquired Then
                ' SettingControls is raised around this programmatic change to the label.
                _dws.SettingControls = True
                lblTimeDevice.Text = CDate(mvDLCurrTime.Value).ToString("dd/MM/yy HH:mm:ss")
                _dws.SettingControls = False
            End If
            lblTimePC.Text = Now().ToString("dd/MM/yy HH:mm:ss")
            ' The manufacturer tab is enabled only while every registered var is valid, so it can
            ' change state from one tick to the next.
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)


        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' The check uses an inclusive range and throws a message that names the field. For example,
    ''' value 70 with range 0 to 59 gives "X must be between 0 and 59". A NaN value fails both
    ''' comparisons, so it also throws.
    ''' </summary>
    Protected Sub CheckFieldRange(ByVal valuename As String, ByVal value As Single, ByVal minvalue As Single, ByVal maxvalue As Single)
        If Not ((value >= minvalue) And (value <= maxvalue)) Then Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
    End Sub

    '-----------------------------------------------------------------------------------
    '-- _dws_EnableCtls -- Enable/Disable all controls when the device goes on and off
    '-----------------------------------------------------------------------------------
    Protected Overridable Sub _dws_EnableCtls(ByVal flag As Boolean) Handles _dws.EnableCtls
        ' Only the manufacturer page is switched; the other tabs stay as they are.
        TabControl1.TabPages(TAB_MANUFACTURER).Enabled = flag
    End Sub


    '-----------------------------------------------------------------------------------
    Protected Sub UpdateManufacturerUI(ByVal firmwareVersion As String, ByVal serialNumber As String)
        uctManufacturer1.MFFirmwareVersion = firmwareVersion
        uctManufacturer1.MFSerialNumber = serialNumber
    End Sub


    ''' <summary>
    ''' Sends the PC's current local time to the device clock variable. The UI waits until the
    ''' device replies.
    ''' </summary>
    Private Sub btnSync_Click(sender As Object, e As EventArgs) Handles btnSync.Click
        btnSync.Enabled = False
        Try
            Dim ta As TaskAsyncResult


            ' The time is taken before the write is queued, so any delay in the write is not
            ' accounted for.
            Dim timeValue As Object = DateTime.Now

            ta = _service.ExecuteVarWrite(_address, "VAR_DL_TIME", timeValue)
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Clock synchronized", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnSync.Enabled = True
        End Try
    End Sub


    Private Sub BtnSetTc_Click(sender As Object, e As EventArgs) Handles BtnSetTc.Click
        BtnSetTc.Enabled = False
        Try

            Dim m As Integer = SafeTo.ToInt32(MIN.Text)
            Dim ta As TaskAsyncResult


            ' Combines the two fields into seconds. For example, MIN 2 and SEC 5 give 125.0, sent
            ' as a Double, which UpdateUI later splits back into minutes and seconds.
            Dim timTC As Object = CDbl(SafeTo.ToInt32(SEC.Text) + m * 60)
            ta = _service.ExecuteVarWrite(_address, "VAR_DL_TRIGGERTIME", timTC)
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Set TriggerTime", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSetTc.Enabled = True
        End Try
    End Sub

    Private Sub Btnfirst_Click(sender As Object, e As EventArgs) Handles Btnfirst.Click
        Btnfirst.Enabled = False
        Try


            Dim ta As TaskAsyncResult
            ' Writes False to VAR_AVVIO; Btnclearfisrt_Click writes True to the same variable.
            ta = _service.ExecuteVarWrite(_address, "VAR_AVVIO", False)
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Primo avvio settato", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Btnfirst.Enabled = True
        End Try
    End Sub

    Private Sub Btnclearfisrt_Click(sender As Object, e As EventArgs) Handles Btnclearfisrt.Click
        Btnclearfisrt.Enabled = False
        Try


            Dim ta As TaskAsyncResult
            ' The opposite value to the one written by Btnfirst_Click.
            ta = _service.ExecuteVarWrite(_address, "VAR_AVVIO", True)
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Primo avvio disattivato", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Btnclearfisrt.Enabled = True
        End Try
    End Sub
    Private Sub BtnReal_Click(sender As Object, e As EventArgs) Handles BtnReal.Click
        BtnReal.Enabled = False
        Try
            ' The read refreshes the device value, and GetVarProp then returns its raw Value,
            ' which BytesToObject turns into a RealTimeEP.
            Dim ta As TaskAsyncResult = _service.ExecuteVarRead(_address, "VAR_REALTIME_PARAMS")
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error
            Dim RealTime As RealTimeEP
            RealTime = BytesToObject(_service.GetVarProp(_address, "VAR_REALTIME_PARAMS", "Value"))
            lblRealTime1.Text = FormatNumber(RealTime.Temperature.ToString, 2) & " °C"
            ' With one sensor, the second reading is shown as humidity in %. With two, the
            ' Humidity field is shown as a second temperature and the third label is hidden. With
            ' three or more, Temperature2 fills the third label.
            If RealTime.Sensornum > 1 Then
                lblRealTime3Descr.Text = "Digital Temp. 2"
                lblRealTime2.Text = FormatNumber(RealTime.Humidity.ToString, 2) & " °C"

                If RealTime.Sensornum > 2 Then
                    lblRealTime3.Text = FormatNumber(RealTime.Temperature2.ToString, 2) & " °C"
                Else
                    lblRealTime3.Visible = False
                    lblRealTime4Descr.Visible = False
                End If
            Else
                lblRealTime2.Text = FormatNumber(RealTime.Humidity.ToString, 2) & " %"
                lblRealTime3.Visible = False
                lblRealTime4Descr.Visible = False
            End If
            ' First = 1 checks the clear box; any other value checks the set box.
            If RealTime.First = 1 Then
                CKclearfirst.Checked = True
                Cksetfirst.Checked = False
            Else
                CKclearfirst.Checked = False
                Cksetfirst.Checked = True
            End If

            MessageBox.Show("Read RealTime Value", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnReal.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' The current settings must be read before they are overridden, otherwise FormClosing would
    ''' restore the override values.
    ''' </summary>
    Private Sub VarInit()

        '--- Store version of original monitor status
        '--- Store version of original interval
        _varDLTimeOldMonitorStatus = _service.Var_GetVarMon(_address, "VAR_DL_TIME")

        _varDLTimeOldInterval = _service.Var_GetInterval(_address, "VAR_DL_TIME")

        ' While this window is open, VAR_DL_TIME is polled at an interval of 30 with monitor mode
        ' DEVICE_ONLY.
        _service.Var_SetInterval(_address, "VAR_DL_TIME", 30)
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", VAR_MON.DEVICE_ONLY)


    End Sub

    ''' <summary>
    ''' Reads VAR_DL_CHANNEL3 and reports success only; the value that was read is not used in this
    ''' handler.
    ''' </summary>
    Private Sub BtnFlash_Click(sender As Object, e As EventArgs) Handles BtnFlash.Click
        BtnFlash.Enabled = False
        Try
            Dim ta As TaskAsyncResult = _service.ExecuteVarRead(_address, "VAR_DL_CHANNEL3")
            TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error


            MessageBox.Show("Data downloaded successfully", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnFlash.Enabled = True
        End Try
    End Sub
End Class
