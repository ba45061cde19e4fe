Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Types
Imports CALRAVEL.Vars
Imports ZabutLegacy
Imports ZabutLegacy.Adranon

Public Class fSM1TCPMETEO
    Inherits DeviceWindow
    ''' <summary>
    ''' Indexes into TabControl1.TabPages; _dws_EnableCtls uses TAB_MANUFACTURER to enable or
    ''' disable that one page.
    ''' </summary>
    Protected Const TAB_CLOCK = 0

    Protected Const TAB_REAL_TIME = 1
    Protected Const TAB_MANUFACTURER = 2

    ''' <summary>
    ''' Holds the monitored variables and raises UpdateUI and EnableCtls, which the handlers below
    ''' receive; it is created in the Load handler, so every handler depends on Load having run
    ''' first.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState

    ''' <summary>
    ''' Monitoring status and interval of VAR_DL_TIME as they were before VarInit changed them;
    ''' FormClosing writes them back.
    ''' </summary>
    Private _varDLTimeOldMonitorStatus As VAR_MON
    Private _varDLTimeOldInterval As Double


    ''' <summary>
    ''' Builds the window state, registers the four monitored variables and starts monitoring. The
    ''' keys used here must match the names looked up in _dws_UpdateUI. If any step throws, the
    ''' error is shown in a message box and the remaining registrations and VarInit are skipped.
    ''' </summary>
    Private Sub fSM1TCPMETEO_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        Try
            _dws = New DeviceWindowState
            ' The manufacturer tab starts disabled so it cannot be edited before firmware version
            ' and serial number have been read.
            _dws_EnableCtls(False)

            _dws.Title = "CALRAVEL Driver for Smart1 Centralina Meteo"
            Text = _dws.Title

            lblHeader.Text = "Smart1 Centralina Meteo"

            'Monitored vars
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar(
                                "VAR_FIRMWARE_VERSION",
                                _address, _service))

            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar(
                               "VAR_SERIAL_NUMBER",
                               _address, _service))

            _dws.Vars.Add("VAR_DL_TRIGGERTIME", New MonitoredVar(
                                      "VAR_DL_TRIGGERTIME",
                                      _address, _service))

            _dws.Vars.Add("VAR_DL_TIME", New MonitoredVar(
                                     "VAR_DL_TIME",
                                     _address, _service))

            'Start monitoring
            _dws.MonitorEnabled = True

            ' Runs after the variables are registered, overriding how the service monitors
            ' VAR_DL_TIME while this window is open.
            VarInit()

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes VarInit by restoring the saved interval and monitor status of VAR_DL_TIME, then stops
    ''' monitoring. The interval was saved as a Double and is narrowed with CInt, so a saved 2.5 is
    ''' restored as 2 because of banker's rounding.
    ''' </summary>
    Protected Overridable Sub fSM1TCPMETEO_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) Handles Me.FormClosing
        'If the windows is closed through the "X" control box, destroy
        If e.CloseReason <> CloseReason.UserClosing Then
            ' Destroy runs only when the close reason is anything other than UserClosing.
            Destroy()
        End If

        'Reset original variable monitoring status and interval
        _service.Var_SetInterval(_address, "VAR_DL_TIME", CInt(_varDLTimeOldInterval))
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", _varDLTimeOldMonitorStatus)

        _dws.MonitorEnabled = False
    End Sub

    ''' <summary>
    ''' Marks the window state as unloading; any exception raised while doing so is swallowed.
    ''' </summary>
    Protected Overridable Sub Destroy()
        Try

            If _dws IsNot Nothing Then _dws.Unloading = True
        Catch
        End Try
    End Sub

#Region "Manufacturer"
    ''' <summary>
    ''' Raised by the manufacturer control when a new serial number is entered. It writes the number
    ''' to the device and blocks until the write ends. A failed write rethrows the task's error,
    ''' which is shown to the user. The Finally block re-enables the controls on success and on
    ''' failure.
    ''' </summary>
    Private Sub uctManufacturer1_SerialNumberChanged(sn As String) Handles uctManufacturer1.MFSerialNumberChanged
        uctManufacturer1.Enabled = False
        Try
            _dws_EnableCtls(False)
            Dim ta = _service.ExecuteVarWrite(
                _address,
                "VAR_SERIAL_NUMBER",
                CType(sn, Object))
            ' Blocks the UI thread until the device write completes, so the success check below
            ' sees a final result.
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show(
                    "Serial Number set successfully.",
                    Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)

        Finally
            uctManufacturer1.Enabled = True
            Try
                _dws_EnableCtls(True)
            Catch ex As Exception
            End Try
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Refresh pass driven by _dws. Each value is pushed to the controls once, and its ValueIsInUI
    ''' flag stops it from being pushed again. Firmware version and serial number are shown only
    ''' together, when both are acquired and valid. Values that are missing or invalid are requested
    ''' again. The PC clock label is refreshed on every pass. Any exception is written to the
    ''' console, so a failing pass does not interrupt the window.
    ''' </summary>
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        Try

            'Firmware version vars
            Dim vFV = _dws.Vars("VAR_FIRMWARE_VERSION")
            Dim vSN = _dws.Vars("VAR_SERIAL_NUMBER")
            Dim vDLT = _dws.Vars("VAR_DL_TIME")
            Dim vDLTrTime As MonitoredVar = Nothing
            'TIME
            vDLTrTime = _dws.Vars("VAR_DL_TRIGGERTIME")

            If Not vFV.ValueIsInUI Or Not vSN.ValueIsInUI Then
                If vFV.ValueIsAcquired AndAlso vFV.ValueIsValid _
                    AndAlso vSN.ValueIsAcquired AndAlso vSN.ValueIsValid _
                    Then

                    UpdateManufacturerUI(
                        vFV.Value.ToString,
                        vSN.Value.ToString)
                    vFV.ValueIsInUI = True
                    vSN.ValueIsInUI = True
                End If
            End If

            If Not vDLTrTime.ValueIsInUI Then
                If vDLTrTime.ValueIsAcquired AndAlso vDLTrTime.ValueIsValid Then

                    'Da secondi a min e sec
                    Dim tse As New TimeSpanEx(CDbl(vDLTrTime.Value))

                    MIN.Value = Math.Floor(tse.TimeSpan.TotalMinutes)
                    SEC.Value = tse.TimeSpan.Seconds

                    vDLTrTime.ValueIsInUI = True
                End If
            End If


            ' Re-requests each value that is not yet acquired or valid, so later passes can fill
            ' the UI. No read is issued here for VAR_DL_TIME.
            If Not vFV.ValueIsAcquired Or Not vFV.ValueIsValid Then vFV.ReadIfNotBusy()
            If Not vSN.ValueIsAcquired Or Not vSN.ValueIsValid Then vSN.ReadIfNotBusy()
            If Not vDLTrTime.ValueIsAcquired Or Not vDLTrTime.ValueIsValid Then vDLTrTime.ReadIfNotBusy()


            ' The device clock waits until the manufacturer values are in the UI. ValueIsInUI is
            ' never set for VAR_DL_TIME, so the label is rewritten on every pass while the value
            ' is acquired.
            If vFV.ValueIsInUI And vSN.ValueIsInUI And Not vDLT.ValueIsInUI Then
                If vDLT.ValueIsAcquired Then

                    ' SettingControls brackets the programmatic label update.
                    _dws.SettingControls = True

                    ' If the value is not convertible to a date, CDate throws and the outer Catch
                    ' logs the error.
                    lblTimeDevice.Text = CDate(vDLT.Value).ToString("dd/MM/yy HH:mm:ss")

                    _dws.SettingControls = False
                End If
            End If

            lblTimePC.Text = Now.ToString("dd/MM/yy HH:mm:ss")

            ' The manufacturer tab is enabled only while every registered variable holds a valid
            ' value.
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)

        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
    End Sub

    Protected Sub CheckFieldRange(ByVal valuename As String, ByVal value As Single, ByVal minvalue As Single, ByVal maxvalue As Single)
        If Not (value >= minvalue And value <= maxvalue) Then
            Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
        End If
    End Sub

    ''' <summary>
    ''' Handles the EnableCtls event from _dws and is also called directly. Only the manufacturer
    ''' tab page is affected.
    ''' </summary>
    Protected Overridable Sub _dws_EnableCtls(ByVal flag As Boolean) Handles _dws.EnableCtls
        TabControl1.TabPages(TAB_MANUFACTURER).Enabled = flag
    End Sub

    ''' <summary>
    ''' Pushes the values into the manufacturer user control's properties.
    ''' </summary>
    Protected Sub UpdateManufacturerUI(ByVal firmwareVersion As String, ByVal serialNumber As String)
        uctManufacturer1.MFFirmwareVersion = firmwareVersion
        uctManufacturer1.MFSerialNumber = serialNumber
    End Sub

    ''' <summary>
    ''' Writes the PC's current time, taken at the moment of the click, to VAR_DL_TIME and waits for
    ''' the result.
    ''' </summary>
    Private Sub btnSync_Click(sender As System.Object, e As System.EventArgs) Handles btnSync.Click
        btnSync.Enabled = False

        Try
            Dim ta = _service.ExecuteVarWrite(
                _address,
                "VAR_DL_TIME",
                CType(Date.Now, Object))
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Clock synchronized",
                       Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnSync.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Combines the minute and second fields into one seconds value and writes it as
    ''' VAR_DL_TRIGGERTIME. For example, 2 minutes and 5 seconds become 125.
    ''' </summary>
    Private Sub BtnSetTc_Click(sender As System.Object, e As System.EventArgs) Handles BtnSetTc.Click
        BtnSetTc.Enabled = False

        Try
            Dim minutes As Integer = SafeTo.ToInt32(MIN.Text)

            'Min e sec in secondi
            Dim v As Double = SafeTo.ToInt32(SEC.Text) + minutes * 60

            Dim ta = _service.ExecuteVarWrite(
                _address,
                "VAR_DL_TRIGGERTIME",
                CType(v, Object))
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Set TriggerTime",
                       Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSetTc.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes False to VAR_AVVIO and waits for the device to confirm.
    ''' </summary>
    Private Sub Btnfirst_Click(sender As System.Object, e As System.EventArgs) Handles Btnfirst.Click
        Btnfirst.Enabled = False

        Try
            Dim ta = _service.ExecuteVarWrite(
                _address,
                "VAR_AVVIO",
                CType(False, Object))
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Primo avvio settato",
                       Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Btnfirst.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes True to VAR_AVVIO, the opposite value to Btnfirst_Click.
    ''' </summary>
    Private Sub Btnclearfisrt_Click(sender As System.Object, e As System.EventArgs) Handles Btnclearfisrt.Click
        Btnclearfisrt.Enabled = False

        Try
            Dim ta = _service.ExecuteVarWrite(
                _address,
                "VAR_AVVIO",
                CType(True, Object))
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error

            MessageBox.Show("Primo avvio disattivato",
                       Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Btnclearfisrt.Enabled = True

        End Try
    End Sub

    ''' <summary>
    ''' Reads VAR_REALTIME_PARAMS. After the read succeeds, it deserializes the variable's stored
    ''' bytes into a RealTimeMeteo and shows each measurement with its unit. The two checkboxes
    ''' mirror the First field: a value of 1 checks CKclearfirst, and any other value checks
    ''' Cksetfirst.
    ''' </summary>
    Private Sub BtnReal_Click(sender As System.Object, e As System.EventArgs) Handles BtnReal.Click
        BtnReal.Enabled = False

        Try
            Dim ta = _service.ExecuteVarRead(
                _address,
                "VAR_REALTIME_PARAMS")
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error
            ' NameOf(ta.Value) evaluates to the literal "Value", so this fetches the property
            ' named Value from the service. The cast to Byte() throws if that property holds
            ' anything other than a byte array.
            Dim RTP = CType(BinSerializeEx.BytesToObject(CType(_service.GetVarProp(_address, "VAR_REALTIME_PARAMS", NameOf(ta.Value)), Byte())), CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.RealTimeMeteo)

            ' Each number is turned into a string and then formatted with two decimals. For
            ' example, 21.456 is shown as 21.46 °C.
            lblRealTime1.Text = FormatNumber(RTP.Temperature.ToString, 2) & " °C"
            lblRealTime3.Text = FormatNumber(RTP.Rain.ToString, 2) & " mm"
            lblRealTime2.Text = FormatNumber(RTP.Humidity.ToString, 2) & " %"
            ' Wind direction is shown with no decimals.
            lblRealTime4.Text = FormatNumber(RTP.WindDir.ToString, 0) & " su 0-15"
            lblRealTime5.Text = FormatNumber(RTP.WindSpeed.ToString, 2) & " m/s"
            lblRealTime6.Text = FormatNumber(RTP.Pressure.ToString, 2) & " mBar"
            If RTP.First = 1 Then
                CKclearfirst.Checked = True
                Cksetfirst.Checked = False

            Else
                CKclearfirst.Checked = False
                Cksetfirst.Checked = True

            End If
            MessageBox.Show("Read RealTime Value",
                       Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnReal.Enabled = True
        End Try
    End Sub


    ''' <summary>
    ''' Saves the current monitor status and interval of VAR_DL_TIME before overriding them. Saving
    ''' must come first, or FormClosing would restore the new settings instead of the originals. It
    ''' then sets the interval to 30.0 and turns monitoring on.
    ''' </summary>
    Private Sub VarInit()
        'Save original variable monitoring status and interval
        _varDLTimeOldMonitorStatus = CType(_service.Var_GetVarMon(_address, "VAR_DL_TIME"), VAR_MON)
        _varDLTimeOldInterval = _service.Var_GetInterval(_address, "VAR_DL_TIME")

        'Set Download time variable monitoring
        _service.Var_SetInterval(_address, "VAR_DL_TIME", 30.0)
        _service.Var_SetVarMon(_address, "VAR_DL_TIME", VAR_MON.VAR_MON_ON)
    End Sub

    ''' <summary>
    ''' Reads VAR_DL_CHANNEL3 and reports only whether the read succeeded; the value read is not
    ''' shown in this window.
    ''' </summary>
    Private Sub BtnFlash_Click(sender As System.Object, e As System.EventArgs) Handles BtnFlash.Click
        BtnFlash.Enabled = False

        Try
            Dim ta = _service.ExecuteVarRead(
               _address,
               "VAR_DL_CHANNEL3")
            Calcara.TaskAsyncResult.WaitForComplete(ta)
            If Not ta.Success Then Throw ta.Error
            MessageBox.Show("Data downloaded successfully",
                         Name, MessageBoxButtons.OK)
        Catch ex As Exception
            MessageBox.Show(ex.Message,
                            Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnFlash.Enabled = True
        End Try
    End Sub


End Class
