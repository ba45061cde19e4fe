' Drives the setup and clock window of a four-channel impulse counter through the `_service`
' object at `_address`. On load it fills the counter-type lists and builds a `DeviceWindowState`
' holding monitored variables. `VarInit` then saves and overrides the polling settings of
' `VAR_DL_TIME`, and `FormClosing` puts them back. Each `UpdateUI` event from `_dws` copies newly
' acquired values into the controls and requests reads for values still missing. Every button
' handler disables its button, runs one blocking read or write, reports the outcome in a message
' box and re-enables the button in `Finally`.
Imports System.Math
Imports System.Threading
Imports CALRAVEL.Calcara
Imports CALRAVEL.Device.Ulbi
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CalraVel.Device
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib.Vars
Imports PeldedorLegacy.Adranon
Imports PeldedorLegacy.Calcara

Partial Public Class fSM1TCPIMPCOUNTOld
    Inherits DeviceWindow

#Region "Form Management"

#Region " - Variables - "
    ''' <summary>
    ''' Created in `Load`; through `WithEvents`, its `UpdateUI` and `EnableCtls` events reach the
    ''' handlers below, which all assume it is not `Nothing`.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState
#End Region

#Region " - Form button - "

    Private Sub fSM1TCPIMPCOUNTOld_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Turns off the WinForms check that throws when a control is touched from a thread other
        ' than its creator, so handlers raised on other threads can set control properties
        ' directly.
        CheckForIllegalCrossThreadCalls = False
        CbType1.Items.Clear()
        CbType2.Items.Clear()
        CbType3.Items.Clear()
        CbType4.Items.Clear()
        ' All four lists get the same items in the same order, so `SelectedIndex` doubles as the
        ' counter `Type` byte written in `BtnsetK_Click` and restored in `BtnReadK_Click`.
        For i As Integer = 0 To _counterTypeString.Length - 1
            CbType1.Items.Add(_counterTypeString(i))
            CbType2.Items.Add(_counterTypeString(i))
            CbType3.Items.Add(_counterTypeString(i))
            CbType4.Items.Add(_counterTypeString(i))
        Next
        Try
            _dws = New DeviceWindowState
            ' Controls stay disabled until `UpdateUI` finds every monitored value valid.
            _dws_EnableCtls(False)
            _dws.Title = "CALRAVEL Driver for Smart1 Impulse Counter"
            Me.Text = _dws.Title
            lblHeader.Text = "Smart1 Impulse Counter"

            ' The dictionary keys match the variable names, and `_dws_UpdateUI` looks each
            ' variable up by these exact keys.
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))
            _dws.Vars.Add("VAR_DL_TRIGGERTIME", New MonitoredVar("VAR_DL_TRIGGERTIME", _address, _service))
            _dws.Vars.Add("VAR_DL_TIME", New MonitoredVar("VAR_DL_TIME", _address, _service))
            _dws.Vars.Add("VAR_RESET_ETH", New MonitoredVar("VAR_RESET_ETH", _address, _service))

            _dws.MonitorEnabled = True
            ' Must run after the service is usable: it captures the current `VAR_DL_TIME` settings
            ' before overriding them, and `FormClosing` writes those captured values back.
            VarInit()
        Catch ex As Exception
            ' If a step above throws, later steps such as `VarInit` are skipped and the window
            ' remains with its controls disabled.
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Protected Overridable Sub fSM1TCPIMPCOUNTOld_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) _
        Handles Me.FormClosing
        ' Only closes not started by the user mark `_dws` as unloading; the restore of the
        ' `VAR_DL_TIME` settings below runs for every close reason.
        If Not e.CloseReason = CloseReason.UserClosing Then
            Destroy()
        End If

        _service.Var_SetInterval(_address, "VAR_DL_TIME", _varDLTimeOldInterval)
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", _varDLTimeOldMonitorStatus)

        _dws.MonitorEnabled = False
    End Sub

    Protected Overridable Sub Destroy()
        Try
            ' Any failure while flagging is swallowed so closing can continue.
            If Not _dws Is Nothing Then _dws.Unloading = True
        Catch
        End Try
    End Sub

    Private Sub uctManufacturer1_SerialNumberChanged(ByVal sn As String) _
        Handles uctManufacturer1.MFSerialNumberChanged
        ' The control stays disabled for the whole write and is re-enabled in `Finally`, whether
        ' the write succeeds or fails.
        uctManufacturer1.Enabled = False

        Try
            _dws_EnableCtls(False)

            ' `WaitForComplete` blocks the UI thread until the device answers; a failed result is
            ' rethrown so the shared `Catch` reports it.
            Dim m As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_SERIAL_NUMBER", sn)
            TaskAsyncResult.WaitForComplete(m)
            If Not m.Success Then
                Throw m.Error
            Else
                MessageBox.Show("Serial Number set successfully.", Me.Text, MessageBoxButtons.OK,
                                MessageBoxIcon.Information)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            uctManufacturer1.Enabled = True
            Try
                _dws_EnableCtls(True)
            Catch
            End Try
        End Try
    End Sub

    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        ' Refreshed on every tick before the `Try`, so the trigger-time display and
        ' `BtnSetTc_Click` see the current value; an exception here escapes the handler.
        oldFW = _service.GetLogVar(_address, "_oldFw")
        Try
            Dim mmonFW As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
            Dim mmonSer As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")
            Dim mmonTime As MonitoredVar = _dws.Vars("VAR_DL_TIME")
            Dim mtimetrigger As MonitoredVar = Nothing
            mtimetrigger = _dws.Vars("VAR_DL_TRIGGERTIME")
            Dim monEthReset As MonitoredVar = _dws.Vars("VAR_RESET_ETH")
            ' Continue monitor management
            If Not mmonFW.ValueIsInUI Or Not mmonSer.ValueIsInUI Then
                If mmonFW.ValueIsAcquired AndAlso mmonFW.ValueIsValid _
                    AndAlso mmonSer.ValueIsAcquired AndAlso mmonSer.ValueIsValid Then
                    UpdateManufacturerUI(mmonFW.Value.ToString(), mmonSer.Value.ToString())
                    mmonFW.ValueIsInUI = True
                    mmonSer.ValueIsInUI = True
                End If
            End If

            If Not mtimetrigger.ValueIsInUI Then
                If mtimetrigger.ValueIsAcquired AndAlso mtimetrigger.ValueIsValid Then
                    Dim tm As New TimeSpanEx(CDbl(mtimetrigger.Value))
                    ' For old firmware the hour box is left untouched, matching `BtnSetTc_Click`,
                    ' which leaves out hours in that case.
                    If Not oldFW Then HOUR.Value = tm.TimeSpan.Hours
                    MIN.Value = tm.TimeSpan.Minutes
                    SEC.Value = tm.TimeSpan.Seconds
                    mtimetrigger.ValueIsInUI = True
                End If
            End If

            ' Only values not yet acquired and valid are requested again, so polling stops for
            ' each value once it is in hand.
            If Not (mmonFW.ValueIsAcquired And mmonFW.ValueIsValid) Then mmonFW.ReadIfNotBusy()
            If Not (mmonSer.ValueIsAcquired And mmonSer.ValueIsValid) Then mmonSer.ReadIfNotBusy()
            If Not (mtimetrigger.ValueIsAcquired And mtimetrigger.ValueIsValid) Then mtimetrigger.ReadIfNotBusy()

            If Not monEthReset.ValueIsInUI Then
                If monEthReset.ValueIsAcquired AndAlso monEthReset.ValueIsValid Then
                    ' The reset settings arrive as bytes and are deserialized into an `AutoReset`.
                    ' Its `Enable`, `Hours` and `Minutes` fill the Ethernet reset controls once.
                    Dim r As AutoReset = BinSerializeEx.BytesToObject(monEthReset.Value)
                    CbEthReset.Checked = r.Enable
                    EthTimeH.Text = r.Hours.ToString
                    EthTimeM.Text = r.Minutes.ToString
                    monEthReset.ValueIsInUI = True
                End If
            End If

            If Not (monEthReset.ValueIsAcquired And monEthReset.ValueIsValid) Then monEthReset.ReadIfNotBusy()


            ' The device clock is shown only after the manufacturer data is on screen.
            ' `ValueIsInUI` is never set for it, so the label refreshes on every tick once a value
            ' is acquired; validity is not checked.
            If (mmonFW.ValueIsInUI And mmonSer.ValueIsInUI) And Not mmonTime.ValueIsInUI Then
                If mmonTime.ValueIsAcquired Then
                    _dws.SettingControls = True
                    lblTimeDevice.Text = CDate(mmonTime.Value).ToString("dd/MM/yy HH:mm:ss")
                    _dws.SettingControls = False
                End If
            End If

            ' The PC clock is printed in the same format beside the device clock so the user can
            ' see drift before syncing.
            lblTimePC.Text = Now.ToString("dd/MM/yy HH:mm:ss")

            ' Re-evaluated each tick, so the manufacturer tab is disabled again whenever any
            ' monitored value stops being valid.
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)

        Catch ex As Exception
            ' Errors only go to the console, so one bad tick does not interrupt the periodic
            ' updates.
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Bounds are inclusive. For example, an hour of 24 against 0 and 23 throws "… must be between
    ''' 0 and 23", which the caller's `Catch` shows to the user.
    ''' </summary>
    Protected Sub CheckFieldRange(ByVal valuename As String, ByVal value As Single, ByVal minvalue As Single,
                                  ByVal maxvalue As Single)
        If Not ((value >= minvalue) And (value <= maxvalue)) Then
            Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
        End If
    End Sub

    Protected Overridable Sub _dws_EnableCtls(ByVal flag As Boolean) Handles _dws.EnableCtls
        ' Only the manufacturer tab is toggled; the other tabs stay usable regardless of variable
        ' validity.
        tcDevice.TabPages(TAB_MANUFACTURER).Enabled = flag
    End Sub

    Protected Sub UpdateManufacturerUI(ByVal firmwareVersion As String, ByVal serialNumber As String)
        uctManufacturer1.MFFirmwareVersion = firmwareVersion
        uctManufacturer1.MFSerialNumber = serialNumber
    End Sub

#End Region

#Region " - Sync. Time. Btn - "

    Private Sub btnSync_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSync.Click
        btnSync.Enabled = False

        Try
            ' Writes the PC's current local time as the device clock.
            Dim ar As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_DL_TIME", DateTime.Now)
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error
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
            Dim oreTc As Integer = SafeTo.ToInt32(HOUR.Text)
            Dim minTc As Integer = SafeTo.ToInt32(MIN.Text)
            Dim secTc As Integer = SafeTo.ToInt32(SEC.Text)
            Dim totalSecondTc As Double

            ' Old firmware drops the hours. For 1:02:05, old firmware receives 2×60+5 = 125
            ' seconds, while newer firmware receives 3600+120+5 = 3725.
            If oldFW Then
                totalSecondTc = secTc + minTc * 60
            Else
                totalSecondTc = oreTc * 3600 + minTc * 60 + secTc
            End If

            Dim ar As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_DL_TRIGGERTIME", totalSecondTc)
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error
            MessageBox.Show("Set TriggerTime", Me.Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSetTc.Enabled = True
        End Try
    End Sub

#End Region

#Region "Real Time"

    Private Sub BtnReal_Click(sender As Object, e As EventArgs) Handles BtnReal.Click
        BtnReal.Enabled = False
        Try
            ' The read refreshes the service's copy of the variable; the bytes are then taken from
            ' its `Value` property and deserialized into four counter entries, indexes 0 to 3.
            Dim ar As TaskAsyncResult = _service.ExecuteVarRead(_address, "VAR_REALTIME_PARAMS")
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error

            Dim varRealTimeValue As RealTimeCountStruct =
                    BinSerializeEx.BytesToObject(_service.GetVarProp(_address, "VAR_REALTIME_PARAMS", "Value"))

            ' Each figure is converted to text and shown with two decimals.
            lMean1.Text = FormatNumber(varRealTimeValue.Counters(0).Medio.ToString, 2)
            lMean2.Text = FormatNumber(varRealTimeValue.Counters(1).Medio.ToString, 2)
            lMean3.Text = FormatNumber(varRealTimeValue.Counters(2).Medio.ToString, 2)
            lMean4.Text = FormatNumber(varRealTimeValue.Counters(3).Medio.ToString, 2)
            lTotal1.Text = FormatNumber(varRealTimeValue.Counters(0).Totale.ToString, 2)
            lTotal2.Text = FormatNumber(varRealTimeValue.Counters(1).Totale.ToString, 2)
            lTotal3.Text = FormatNumber(varRealTimeValue.Counters(2).Totale.ToString, 2)
            lTotal4.Text = FormatNumber(varRealTimeValue.Counters(3).Totale.ToString, 2)

            lMeanRT1.Text = FormatNumber(varRealTimeValue.Counters(0).MedioRT.ToString, 2)
            lMeanRT2.Text = FormatNumber(varRealTimeValue.Counters(1).MedioRT.ToString, 2)
            lMeanRT3.Text = FormatNumber(varRealTimeValue.Counters(2).MedioRT.ToString, 2)
            lMeanRT4.Text = FormatNumber(varRealTimeValue.Counters(3).MedioRT.ToString, 2)

            lTotalRes1.Text = FormatNumber(varRealTimeValue.Counters(0).TotaleRes.ToString, 2)
            lTotalRes2.Text = FormatNumber(varRealTimeValue.Counters(1).TotaleRes.ToString, 2)
            lTotalRes3.Text = FormatNumber(varRealTimeValue.Counters(2).TotaleRes.ToString, 2)
            lTotalRes4.Text = FormatNumber(varRealTimeValue.Counters(3).TotaleRes.ToString, 2)


        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnReal.Enabled = True
        End Try
    End Sub

    Private Sub VarInit()
        ' The previous monitor flag and interval are saved first so `FormClosing` can restore
        ' them. Monitoring is then switched on with an interval of 30, which keeps the device
        ' clock updating in `UpdateUI`.
        _varDLTimeOldMonitorStatus = _service.Var_GetVarMon(_address, "VAR_DL_TIME")
        _varDLTimeOldInterval = _service.Var_GetInterval(_address, "VAR_DL_TIME")
        _service.Var_SetInterval(_address, "VAR_DL_TIME", 30)
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", 1)
    End Sub

#End Region

#Region " - Storage - "

    Private Sub BtnFlash_Click(sender As Object, e As EventArgs) Handles BtnFlash.Click
        BtnFlash.Enabled = False
        Try
            ' Only the success of the read is reported; the downloaded data is not shown in this
            ' window.
            Dim ar As TaskAsyncResult = _service.ExecuteVarRead(_address, "VAR_DL_CHANNEL13")
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error
            MessageBox.Show("Data downloaded successfully", Me.Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnFlash.Enabled = True
        End Try

    End Sub

#End Region

#End Region

#Region "Set K factor"

    ''' <summary>
    ''' A checked daily box is stored as `TimeH` 24 with `TimeM` 0, a combination outside the 0–23
    ''' hour range, so it cannot clash with a real time. `Kf` is `ByRef` so the changes reach the
    ''' `vsK.K(i)` element passed in.
    ''' </summary>
    Private Sub ControlDailyTime(ByRef Kf As Kfactor, cbDaily As CheckBox, ByVal TimeM As String, ByVal TimeH As String)
        If cbDaily.Checked = True Then
            Kf.TimeM = 0
            Kf.TimeH = 24
        Else
            ' `CByte` throws on non-numeric text or values above 255 before the range checks run.
            Kf.TimeM = CByte(TimeM)
            Kf.TimeH = CByte(TimeH)
            ' The same two labels name the field for all four channels, so the error message does
            ' not say which channel failed.
            CheckFieldRange(Label14.Text, Kf.TimeH, 0, 23)
            CheckFieldRange(Label13.Text, Kf.TimeM, 0, 59)
        End If
    End Sub

    Private Sub BtnsetK_Click(sender As Object, e As EventArgs) Handles BtnsetK.Click
        BtnsetK.Enabled = False
        Try
            Dim ar As TaskAsyncResult
            Dim vsK As New KfactorStruct
            ' Text is converted implicitly to the K field; non-numeric input throws here, and
            ' nothing is sent to the device.
            vsK.K(0).K = K1factor.Text
            vsK.K(1).K = K2factor.Text
            vsK.K(2).K = K3factor.Text
            vsK.K(3).K = K4factor.Text

            ControlDailyTime(vsK.K(0), CbDaily1, TimeFactorM1.Text, TimeFactorH1.Text)
            ControlDailyTime(vsK.K(1), CbDaily2, TimeFactorM2.Text, TimeFactorH2.Text)
            ControlDailyTime(vsK.K(2), CbDaily3, TimeFactorM3.Text, TimeFactorH3.Text)
            ControlDailyTime(vsK.K(3), CbDaily4, TimeFactorM4.Text, TimeFactorH4.Text)

            ' An empty selection gives `SelectedIndex` -1, which makes `CByte` throw an overflow,
            ' so every type must be chosen before setting.
            vsK.K(0).Type = CByte(CbType1.SelectedIndex)
            vsK.K(1).Type = CByte(CbType2.SelectedIndex)
            vsK.K(2).Type = CByte(CbType3.SelectedIndex)
            vsK.K(3).Type = CByte(CbType4.SelectedIndex)

            ' All four channels are serialized into one write; any exception above aborts before
            ' this point, so the device never receives a partly built struct.
            ar = _service.ExecuteVarWrite(_address, "VAR_SETUP_PARAMS", BinSerializeEx.ObjectToBytes(vsK))
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error
            MessageBox.Show("Parameters Set successfully", Me.Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnsetK.Enabled = True
        End Try
    End Sub

    Private Sub ControlReadDailyTime(Kf As Kfactor, cbDaily As CheckBox, TimeM As TextBox, TimeH As TextBox)
        ' Values are shown as whole numbers followed by a trailing space, the same style as the K
        ' factors below.
        TimeM.Text = FormatNumber(Kf.TimeM.ToString, 0) & " "
        TimeH.Text = FormatNumber(Kf.TimeH.ToString, 0) & " "
        ' Recognizes the 24/0 daily marker written by `ControlDailyTime`, ticks the daily box and
        ' locks the time boxes; any other time unlocks them.
        If Kf.TimeH = 24 And Kf.TimeM = 0 Then
            cbDaily.Checked = True
            TimeH.Enabled = False
            TimeM.Enabled = False
        Else
            cbDaily.Checked = False
            TimeH.Enabled = True
            TimeM.Enabled = True
        End If
    End Sub

    Private Sub BtnReadK_Click(sender As Object, e As EventArgs) Handles BtnReadK.Click
        BtnReadK.Enabled = False
        Try
            Dim ar As TaskAsyncResult = _service.ExecuteVarRead(_address, "VAR_SETUP_PARAMS")
            TaskAsyncResult.WaitForComplete(ar)
            If Not ar.Success Then Throw ar.Error
            Dim vsK As KfactorStruct = BinSerializeEx.BytesToObject(_service.GetVarProp(_address, "VAR_SETUP_PARAMS", "Value"))

            ' K factors are shown with two decimals.
            K1factor.Text = FormatNumber(vsK.K(0).K.ToString, 2) & " "
            K2factor.Text = FormatNumber(vsK.K(1).K.ToString, 2) & " "
            K3factor.Text = FormatNumber(vsK.K(2).K.ToString, 2) & " "
            K4factor.Text = FormatNumber(vsK.K(3).K.ToString, 2) & " "

            ControlReadDailyTime(vsK.K(0), CbDaily1, TimeFactorM1, TimeFactorH1)
            ControlReadDailyTime(vsK.K(1), CbDaily2, TimeFactorM2, TimeFactorH2)
            ControlReadDailyTime(vsK.K(2), CbDaily3, TimeFactorM3, TimeFactorH3)
            ControlReadDailyTime(vsK.K(3), CbDaily4, TimeFactorM4, TimeFactorH4)

            ' A stored type outside the list's index range makes `SelectedIndex` throw, which the
            ' `Catch` reports after the earlier fields have already been filled.
            CbType1.SelectedIndex = CInt(vsK.K(0).Type)
            CbType2.SelectedIndex = CInt(vsK.K(1).Type)
            CbType3.SelectedIndex = CInt(vsK.K(2).Type)
            CbType4.SelectedIndex = CInt(vsK.K(3).Type)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnReadK.Enabled = True
        End Try
    End Sub

#End Region

End Class
