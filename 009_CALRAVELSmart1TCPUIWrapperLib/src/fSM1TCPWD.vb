' A Windows Forms window for a watchdog device. On load it builds a DeviceWindowState that
' monitors four device variables through _service at _address. Its UpdateUI handler copies
' acquired, valid values into the manufacturer control and the hour/minute/second fields. It marks
' each value as shown so later updates neither overwrite user edits nor re-read it. The button
' handlers and the serial-number handler each write one variable synchronously with
' ExecuteVarWrite plus WaitForComplete, disabling their control meanwhile and reporting the
' outcome in a message box.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Devices.DeviceWindowState
Imports CALRAVEL.Controls
Imports CALRAVEL
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Calcara

Public Class fSM1TCPWD

    ''' <summary>
    ''' Indices into TabControl1.TabPages; _dws_EnableCtls uses TAB_MANUFACTURER to pick the page it
    ''' enables or disables.
    ''' </summary>
    Protected Const TAB_CLOCK As Int32 = 0
    Protected Const TAB_MANUFACTURER As Int32 = 1

    Sub New()

        ' La chiamata è richiesta da Progettazione Windows Form.
        InitializeComponent()

    End Sub
    ''' <summary>
    ''' WithEvents lets the Handles clauses bind to _dws.UpdateUI and _dws.EnableCtls; the field
    ''' stays Nothing until the Load handler creates it.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState

    Private Sub fSM1TCPWD_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Turns off the WinForms check that throws when a control is accessed from a thread other
        ' than the one that created it.
        CheckForIllegalCrossThreadCalls = False

        Try

            _dws = New DeviceWindowState

            ' The manufacturer tab stays disabled until _dws_UpdateUI sees every monitored value
            ' valid.
            _dws_EnableCtls(False)
            _dws.Title = "CALRAVEL Driver for Smart1 WatchDog"
            Me.Text = _dws.Title

            lblHeader.Text = "Smart1 WatchDog Device"


            ' These keys must match the strings _dws_UpdateUI uses to look the variables up in
            ' _dws.Vars.
            _dws.Vars.Add("VAR_FIRMWARE_VERSION", New MonitoredVar("VAR_FIRMWARE_VERSION", _address, _service))
            _dws.Vars.Add("VAR_SERIAL_NUMBER", New MonitoredVar("VAR_SERIAL_NUMBER", _address, _service))

            _dws.Vars.Add("VAR_DL_TRIGGERTIME", New MonitoredVar("VAR_DL_TRIGGERTIME", _address, _service))
            _dws.Vars.Add("VAR_DL_TIME", New MonitoredVar("VAR_DL_TIME", _address, _service))

            ' Monitoring starts only after all four variables are registered.
            _dws.MonitorEnabled = True

        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Destroy runs only when the close was not started by the user, but monitoring is stopped on
    ''' every close.
    ''' </summary>
    Protected Overridable Sub fSM1TCPWD_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
        End If

        _dws.MonitorEnabled = False
    End Sub

    Protected Overridable Sub Destroy()
        Try


            If _dws IsNot Nothing Then
                ' Any exception while flagging the unload is swallowed so closing continues.
                _dws.Unloading = True
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Both the control and the manufacturer tab are disabled for the write, blocking a second
    ''' change until the Finally block re-enables them.
    ''' </summary>
    Private Sub uctManufacturer1_SerialNumberChanged(sn As String) Handles uctManufacturer1.MFSerialNumberChanged
        uctManufacturer1.Enabled = False
        Try

            _dws_EnableCtls(False)

            Dim result As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_SERIAL_NUMBER", sn)
            ' Blocks the UI thread until the device answers; a failed write rethrows its error
            ' into the Catch below.
            TaskAsyncResult.WaitForComplete(result)
            If Not result.Success Then
                Throw result.Error
            End If

            MessageBox.Show("Serial Number set successfully.", MyBase.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)

        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            uctManufacturer1.Enabled = True
            Try
                _dws_EnableCtls(True)
            Catch ex As Exception
            End Try
        End Try

    End Sub

    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        Try
            Dim vfirmwareversion As MonitoredVar = _dws.Vars("VAR_FIRMWARE_VERSION")
            Dim vserialnumber As MonitoredVar = _dws.Vars("VAR_SERIAL_NUMBER")

            Dim vClockTime As MonitoredVar = _dws.Vars("VAR_DL_TIME")

            Dim vSetTime As MonitoredVar = Nothing


            vSetTime = _dws.Vars("VAR_DL_TRIGGERTIME")

            ' Firmware and serial number are pushed together only when both are acquired and
            ' valid, then both are flagged as shown.
            If (Not vfirmwareversion.ValueIsInUI Or Not vserialnumber.ValueIsInUI) AndAlso vfirmwareversion.ValueIsAcquired AndAlso vfirmwareversion.ValueIsValid AndAlso vserialnumber.ValueIsAcquired AndAlso vserialnumber.ValueIsValid Then
                UpdateManufacturerUI(vfirmwareversion.Value.ToString(), vserialnumber.Value.ToString())
                vfirmwareversion.ValueIsInUI = True
                vserialnumber.ValueIsInUI = True
            End If

            ' Loaded once, so user edits to the hour/minute/second fields are not overwritten by
            ' later updates.
            If Not vSetTime.ValueIsInUI AndAlso vSetTime.ValueIsAcquired AndAlso vSetTime.ValueIsValid Then
                Dim Ts As New TimeSpanEx(CDbl(vSetTime.Value))
                HOUR.Value = Ts.TimeSpan.Hours
                MIN.Value = Ts.TimeSpan.Minutes
                SEC.Value = Ts.TimeSpan.Seconds
                vSetTime.ValueIsInUI = True
            End If

            ' Reads are requested only while a value has not yet reached the UI; once shown it is
            ' not re-read from here.
            If Not vfirmwareversion.ValueIsInUI Then
                vfirmwareversion.ReadIfNotBusy()
            End If

            If Not vserialnumber.ValueIsInUI Then
                vserialnumber.ReadIfNotBusy()
            End If

            ' The device clock is shown only after manufacturer data is displayed. Its ValueIsInUI
            ' is never set here, so the label refreshes on each update while the value is
            ' acquired.
            If vfirmwareversion.ValueIsInUI And vserialnumber.ValueIsInUI And Not vClockTime.ValueIsInUI AndAlso vClockTime.ValueIsAcquired Then
                _dws.SettingControls = True
                lblTimeDevice.Text = CDate(vClockTime.Value).ToString("dd/MM/yy HH:mm:ss")
                _dws.SettingControls = False

            End If


            ' PC time refreshes on every update so it can be compared with the device clock above.
            lblTimePC.Text = Now.ToString("dd/MM/yy HH:mm:ss")
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)

        Catch ex As Exception
            ' Errors are only written to the console, and the rest of this update is skipped.
            Console.WriteLine(ex.Message)

        End Try
    End Sub

    Protected Sub CheckFieldRange(valuename As String, value As Single, minvalue As Single, maxvalue As Single)
        ' Bounds are inclusive: for a range of 0 to 59, the value 59 passes and 60 throws.
        If Not (value >= minvalue And value <= maxvalue) Then
            Throw New Exception(String.Format("{0} must be between {1} and {2}", valuename, minvalue, maxvalue))
        End If
    End Sub

    Protected Overridable Sub _dws_EnableCtls(flag As Boolean) Handles _dws.EnableCtls
        TabControl1.TabPages(TAB_MANUFACTURER).Enabled = flag
    End Sub

    Protected Sub UpdateManufacturerUI(firmwareVersion As String, serialNumber As String)
        uctManufacturer1.MFFirmwareVersion = firmwareVersion
        uctManufacturer1.MFSerialNumber = serialNumber
    End Sub

    Private Sub BtnTest_Click(sender As Object, e As EventArgs) Handles BtnTest.Click
        BtnTest.Enabled = False

        Try
            ' Sends the integer parsed from the minutes field as the test-start value.
            Dim result As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_AVVIO", SafeTo.ToInt32(MIN.Text))
            TaskAsyncResult.WaitForComplete(result)
            If Not result.Success Then
                Throw result.Error
            End If

            MessageBox.Show("Test Start", Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnTest.Enabled = True

        End Try


    End Sub

    Private Sub btnSync_Click(sender As Object, e As EventArgs) Handles btnSync.Click

        btnSync.Enabled = False

        Try
            ' Writes the PC's current local time as the device clock.
            Dim result As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_DL_TIME", DateTime.Now)
            TaskAsyncResult.WaitForComplete(result)
            If Not result.Success Then
                Throw result.Error
            End If
            MessageBox.Show("Clock synchronized", Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            btnSync.Enabled = True
        End Try
    End Sub

    Private Sub BtnSetTc_Click(sender As Object, e As EventArgs) Handles BtnSetTc.Click
        BtnSetTc.Enabled = False

        Try
            Dim h As Integer = SafeTo.ToInt32(HOUR.Text)
            Dim m As Integer = SafeTo.ToInt32(MIN.Text)
            Dim s As Integer = SafeTo.ToInt32(SEC.Text)

            ' Converts the fields to seconds: 1 h, 2 min, 5 s gives 5 + 120 + 3600 = 3725.
            Dim total As Double = s + (m * 60) + (h * 3600)


            Dim result As TaskAsyncResult = _service.ExecuteVarWrite(_address, "VAR_DL_TRIGGERTIME", total)
            TaskAsyncResult.WaitForComplete(result)
            If Not result.Success Then
                Throw result.Error
            End If

            MessageBox.Show("Set TriggerTime", Name, MessageBoxButtons.OK)

        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            BtnSetTc.Enabled = True

        End Try
    End Sub
End Class
