' Fills the device window's tabs from variables read from the device and ends or continues each
' read cycle. A base-class callback looks at the first entry in _dws.Vars and routes it to one
' branch per variable key. Each branch checks whether the value has arrived and is valid, decodes
' the bytes into a setup, offsets, printer or auto-reset object, and passes it to an Aggiorna*
' helper that writes the controls. It then re-enables the tab, clears the variable list and
' usually turns the monitor off. The trigger-time branch can queue a VAR_RESET read instead. Setup
' mode can start real-time polling, which re-queues itself after each result.
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices

Partial Public Class fSM1TCPImpCount
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

  ''' <summary>
  ''' Runs each time the monitor reports. Most branches exit while the value is not yet acquired or
  ''' is already shown, so a value is applied only once. The branch that handles it returns the tab
  ''' to its idle state.
  ''' </summary>
  Protected Overrides Sub dws_UpdateUI_Vars1()
    With _dws
      Select Case .Vars(0).Key
        Case "VAR_REALTIME_PARAMS"
          With .Vars("VAR_REALTIME_PARAMS")
            ' A non-null _writeArg selects continuous polling; otherwise this is a one-shot read
            ' that ends like the other branches.
            If _writeArg IsNot Nothing Then
              ' The device clock is polled together with the real-time block and refreshed
              ' whenever its value has arrived, even if the block itself is not ready yet.
              If _service.Var_GetPolledValueAcquired(_address, "VAR_DL_TIME") Then
                AggiornaDeviceTime(_service.Var_GetValue(_address, "VAR_DL_TIME"))
              End If

              If Not .ValueIsAcquired Then Exit Sub
              If .ValueIsValid Then
                ' The bytes are fetched through the service's Value property rather than the With
                ' variable, then decoded by BinSerializeEx.
                Dim Rt As RealTimeCountStruct = BinSerializeEx.BytesToObject(CType(_service.GetVarProp(_address, "VAR_REALTIME_PARAMS", "Value"), Byte()))
                AggiornaRealTime(Rt)
                ' _RTFaultTimes counts consecutive failures, so one good read resets it. With a
                ' limit of 3, three invalid reads in a row stop polling, while invalid, valid,
                ' invalid does not.
                _RTFaultTimes = 0
              Else
                _RTFaultTimes += 1
                ' Passing Nothing makes the labels show "Err" instead of keeping stale numbers.
                AggiornaRealTime(Nothing)
              End If
              If _RTFaultTimes >= _RTFaultTimesMAX Then
                StopPolling()
                Exit Sub
              End If
              ' Stamps the new request time, then asks for the next read; each result therefore
              ' triggers the next request until StopPolling.
              _initTime = Now
              .ReadIfNotBusy()
            Else
              ' One-shot real-time read: the same finish as the other tabs, with the monitor
              ' switched off at the end.
              If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub
              SetUpdating(False, TAB_REALTIME)

              If .ValueIsValid Then
                .ValueIsInUI = True
                Dim Rt As RealTimeCountStruct = BinSerializeEx.BytesToObject(CType(_service.GetVarProp(_address, "VAR_REALTIME_PARAMS", "Value"), Byte()))
                AggiornaRealTime(Rt)
              Else
                MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              End If
              EnableCtls(True, TAB_REALTIME)
              Me.Enabled = True
              _dws.MonitorEnabled = False
              _dws.Vars.Clear()
            End If
          End With
        Case "VAR_SETUP_PARAMS"
          With .Vars("VAR_SETUP_PARAMS")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            SetUpdating(False, TAB_SETUP)

            If .ValueIsValid Then
              .ValueIsInUI = True

              _setup = BinSerializeEx.BytesToObject(CType(.Value, Byte()))
              UpdateSetupUI(_setup)
              ' ConfiguraRT gets the new setup before any polling starts. AggiornaRealTime later
              ' reads _setup.K to decide which labels a channel uses.
              ConfiguraRT(_setup)

              EnableCtls(True, TAB_SETUP)
              Me.Enabled = True

              _dws.Vars.Clear()

              ' Real-time polling starts straight away only if the user is already on that tab;
              ' otherwise the monitor is stopped.
              If ctlTabs.SelectedIndex = TAB_REALTIME Then
                PollingRT()
              Else
                _dws.MonitorEnabled = False
              End If
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

              UpdateSetupUI(Nothing)

              EnableCtls(True, TAB_SETUP)
              Me.Enabled = True

              _dws.Vars.Clear()
              _dws.MonitorEnabled = False

            End If

          End With
        Case "VAR_DL_TRIGGERTIME"
          With .Vars("VAR_DL_TRIGGERTIME")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            If .ValueIsValid Then
              .ValueIsInUI = True

              ' The raw value is kept in _triggerTime as well as shown.
              _triggerTime = .Value()

              AggiornaTriggerTime(_triggerTime)
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              ' Double.MinValue is the marker that makes AggiornaTriggerTime zero the hour, minute
              ' and second fields.
              AggiornaTriggerTime(Double.MinValue)
            End If
            ' While the counter offsets are still unknown, the variable list is replaced by a
            ' VAR_RESET read. The datalogger tab then stays disabled until the VAR_RESET branch
            ' finishes.
            If _offsets Is Nothing Then
              _dws.Vars.Clear()
              _dws.Vars.Add("VAR_RESET", New MonitoredVar("VAR_RESET", _address, _service))

              _initTime = DateTime.Now
            Else
              SetUpdating(False, TAB_DATALOGGER)
              EnableCtls(True, TAB_DATALOGGER)
              Me.Enabled = True

              _dws.Vars.Clear()
              ' Both ways out of the datalogger read end by setting _writeVariable to "RTC".
              _writeVariable = "RTC"
            End If
          End With
        Case "VAR_PRINTER_SETTINGS"
          With .Vars("VAR_PRINTER_SETTINGS")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            SetUpdating(False, TAB_PRINTER)
            If .ValueIsValid Then
              .ValueIsInUI = True

              _printerSettings = BinSerializeEx.BytesToObject(CType(.Value, Byte()))
              AggiornaPrinterSettings(_printerSettings)
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              AggiornaPrinterSettings(Nothing)
            End If

            EnableCtls(True, TAB_PRINTER)
            Me.Enabled = True
            _dws.Vars.Clear()
            _dws.MonitorEnabled = False
          End With
        Case "VAR_RESET_ETH"
          With .Vars("VAR_RESET_ETH")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            SetUpdating(False, TAB_MANUFACTURER)
            If .ValueIsValid Then
              .ValueIsInUI = True

              ' Decoded into _autoReset. On failure the field keeps its old value, and
              ' AggiornaAutoReset(Nothing) leaves the controls unchanged.
              _autoReset = BinSerializeEx.BytesToObject(CType(.Value, Byte()))
              AggiornaAutoReset(_autoReset)
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
              AggiornaAutoReset(Nothing)
            End If
            EnableCtls(True, TAB_MANUFACTURER)
            Me.Enabled = True
            _dws.Vars.Clear()
            _dws.MonitorEnabled = False
          End With
        Case "VAR_DL_CHANNEL13"
          With .Vars("VAR_DL_CHANNEL13")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            SetUpdating(False, TAB_MANUFACTURER)
            If .ValueIsValid Then
              .ValueIsInUI = True
              ' This download returns nothing to display, so success is only reported in a message
              ' box.
              MessageBox.Show("Data downloaded successfully", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            EnableCtls(True, TAB_MANUFACTURER)
            Me.Enabled = True
            _dws.Vars.Clear()
            _dws.MonitorEnabled = False
          End With
        Case "VAR_RESET"
          With .Vars("VAR_RESET")
            If .ValueIsInUI OrElse Not .ValueIsAcquired Then Exit Sub

            SetUpdating(False, TAB_DATALOGGER)

            If .ValueIsValid Then
              .ValueIsInUI = True

              ' On an invalid read _offsets is left as it was, and the offset text boxes are not
              ' touched.
              _offsets = BinSerializeEx.BytesToObject(CType(.Value, Byte()))
              AggiornaOffset(_offsets)
            Else
              MessageBox.Show(.Error.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If

            EnableCtls(True, TAB_DATALOGGER)
            Me.Enabled = True

            _dws.Vars.Clear()
            _writeVariable = "RTC"
          End With
      End Select
    End With
  End Sub
  ''' <summary>
  ''' Shows the four counter offsets as whole numbers. Math.Round with zero digits rounds halves to
  ''' even, so 2.5 shows "2" and 3.5 shows "4". The argument must not be Nothing; the only caller
  ''' passes a freshly decoded value.
  ''' </summary>
  Private Sub AggiornaOffset(off As Offsets)
    tbSetCount1.Text = Math.Round(off.Offset(0), 0).ToString
    tbSetCount2.Text = Math.Round(off.Offset(1), 0).ToString
    tbSetCount3.Text = Math.Round(off.Offset(2), 0).ToString
    tbSetCount4.Text = Math.Round(off.Offset(3), 0).ToString
  End Sub
  ''' <summary>
  ''' Nothing leaves the checkbox and hour/minute fields as they are.
  ''' </summary>
  Private Sub AggiornaAutoReset(AR As AutoReset)

    If AR IsNot Nothing Then
      CbEthReset.Checked = AR.Enable
      EthTimeH.Text = AR.Hours.ToString
      EthTimeM.Text = AR.Minutes.ToString
    End If
  End Sub
  ''' <summary>
  ''' Enabling and disabling the per-counter printer fields is tied to this checkbox only on R2
  ''' firmware.
  ''' </summary>
  Private Sub cbEnPrinter_CheckedChanged(sender As Object, e As EventArgs) Handles cbEnPrinter.CheckedChanged
    If _ISfirmwareVersionR2 Then
      EnablePrinterSettings(cbEnPrinter.Checked)
    End If
  End Sub
  ''' <summary>
  ''' Applies one enabled state to both header text boxes and to the six controls of each of the
  ''' four counters.
  ''' </summary>
  Private Sub EnablePrinterSettings(en As Boolean)
    tbText1.Enabled = en
    tbText2.Enabled = en

    cbEnMean1.Enabled = en
    cbEnTotal1.Enabled = en
    cbEnMeanRT1.Enabled = en
    cbEnTotalRes1.Enabled = en
    tbUM1.Enabled = en
    cbEnable1.Enabled = en

    cbEnMean2.Enabled = en
    cbEnTotal2.Enabled = en
    cbEnMeanRT2.Enabled = en
    cbEnTotalRes2.Enabled = en
    tbUM2.Enabled = en
    cbEnable2.Enabled = en

    cbEnMean3.Enabled = en
    cbEnTotal3.Enabled = en
    cbEnMeanRT3.Enabled = en
    cbEnTotalRes3.Enabled = en
    tbUM3.Enabled = en
    cbEnable3.Enabled = en

    cbEnMean4.Enabled = en
    cbEnTotal4.Enabled = en
    cbEnMeanRT4.Enabled = en
    cbEnTotalRes4.Enabled = en
    tbUM4.Enabled = en
    cbEnable4.Enabled = en
  End Sub
  ''' <summary>
  ''' Maps Counters(0) to Counters(3) onto the controls with suffix 1 to 4. Nothing leaves every
  ''' control unchanged.
  ''' </summary>
  Private Sub AggiornaPrinterSettings(SP As PrintSettings)
    If SP IsNot Nothing Then
      tbText1.Text = SP.Intestazione_1
      tbText2.Text = SP.Intestazione_2

      cbEnMean1.Checked = SP.Counters(0).EnMedia
      cbEnTotal1.Checked = SP.Counters(0).EnTotale
      cbEnMeanRT1.Checked = SP.Counters(0).EnMediaRT
      cbEnTotalRes1.Checked = SP.Counters(0).EnTotaleRes
      tbUM1.Text = SP.Counters(0).UM
      cbEnable1.Checked = SP.Counters(0).Enable

      cbEnMean2.Checked = SP.Counters(1).EnMedia
      cbEnTotal2.Checked = SP.Counters(1).EnTotale
      cbEnMeanRT2.Checked = SP.Counters(1).EnMediaRT
      cbEnTotalRes2.Checked = SP.Counters(1).EnTotaleRes
      tbUM2.Text = SP.Counters(1).UM
      cbEnable2.Checked = SP.Counters(1).Enable

      cbEnMean3.Checked = SP.Counters(2).EnMedia
      cbEnTotal3.Checked = SP.Counters(2).EnTotale
      cbEnMeanRT3.Checked = SP.Counters(2).EnMediaRT
      cbEnTotalRes3.Checked = SP.Counters(2).EnTotaleRes
      tbUM3.Text = SP.Counters(2).UM
      cbEnable3.Checked = SP.Counters(2).Enable

      cbEnMean4.Checked = SP.Counters(3).EnMedia
      cbEnTotal4.Checked = SP.Counters(3).EnTotale
      cbEnMeanRT4.Checked = SP.Counters(3).EnMediaRT
      cbEnTotalRes4.Checked = SP.Counters(3).EnTotaleRes
      tbUM4.Text = SP.Counters(3).UM
      cbEnable4.Checked = SP.Counters(3).Enable
      ' cbEnPrinter is only set on R2 firmware. If Checked actually changes, the CheckedChanged
      ' handler runs and enables or disables the fields above to match.
      If _ISfirmwareVersionR2 Then
        cbEnPrinter.Checked = SP.EnablePrinter
      End If
    End If
  End Sub
  ''' <summary>
  ''' Splits a trigger time into hour, minute and second boxes. Only the TimeSpan components are
  ''' used, so 1 day 1:02:03 shows 1, 2 and 3, and whole days are dropped.
  ''' </summary>
  Private Sub AggiornaTriggerTime(d As Double)
    If d = Double.MinValue Then
      HOUR.Value() = 0
      MIN.Value() = 0
      SEC.Value() = 0
      Exit Sub
    End If
    Dim t As New TimeSpanEx(d)
    ' With _oldFW the HOUR box is not written and keeps its previous value.
    If Not _oldFW Then
      HOUR.Value() = t.TimeSpan.Hours
    End If
    MIN.Value() = t.TimeSpan.Minutes
    SEC.Value() = t.TimeSpan.Seconds
  End Sub

  ''' <summary>
  ''' Nothing means a failed read. It needs _setup to be loaded, because K(i).Counter decides which
  ''' labels belong to each channel.
  ''' </summary>
  Private Sub AggiornaRealTime(RT As RealTimeCountStruct)
    If RT Is Nothing Then
      Dim str = "Err"
      lMean1.Text = str
      lMean2.Text = str
      lMean3.Text = str
      ' The mean labels always get "Err". The total, real-time mean and residual labels get it
      ' only for channels set up as counters.
      lMean4.Text = str
      If _setup.K(0).Counter Then
        lTotal1.Text = str
        lMeanRT1.Text = str
        lTotalRes1.Text = str
      End If
      If _setup.K(1).Counter Then
        lTotal2.Text = str
        lMeanRT2.Text = str
        lTotalRes2.Text = str
      End If
      If _setup.K(2).Counter Then
        lTotal3.Text = str
        lMeanRT3.Text = str
        lTotalRes3.Text = str
      End If
      If _setup.K(3).Counter Then
        lTotal4.Text = str
        lMeanRT4.Text = str
        lTotalRes4.Text = str
      End If
      If _ISfirmwareVersionR2 Then
        lMean5.Text = str
        lMean6.Text = str
      End If
    Else
      ' Before R2 all four channels are counters. Each value is formatted with two decimals and
      ' group separators, so 1234.5 shows as "1,234.50" with en-US settings.
      If Not _ISfirmwareVersionR2 Then
        lMean1.Text = FormatNumber(RT.Counters(0).Medio.ToString, 2)
        lMean2.Text = FormatNumber(RT.Counters(1).Medio.ToString, 2)
        lMean3.Text = FormatNumber(RT.Counters(2).Medio.ToString, 2)
        lMean4.Text = FormatNumber(RT.Counters(3).Medio.ToString, 2)
        lTotal1.Text = FormatNumber(RT.Counters(0).Totale.ToString, 2)
        lTotal2.Text = FormatNumber(RT.Counters(1).Totale.ToString, 2)
        lTotal3.Text = FormatNumber(RT.Counters(2).Totale.ToString, 2)
        lTotal4.Text = FormatNumber(RT.Counters(3).Totale.ToString, 2)
        lMeanRT1.Text = FormatNumber(RT.Counters(0).MedioRT.ToString, 2)
        lMeanRT2.Text = FormatNumber(RT.Counters(1).MedioRT.ToString, 2)
        lMeanRT3.Text = FormatNumber(RT.Counters(2).MedioRT.ToString, 2)
        lMeanRT4.Text = FormatNumber(RT.Counters(3).MedioRT.ToString, 2)
        lTotalRes1.Text = FormatNumber(RT.Counters(0).TotaleRes.ToString, 2)
        lTotalRes2.Text = FormatNumber(RT.Counters(1).TotaleRes.ToString, 2)
        lTotalRes3.Text = FormatNumber(RT.Counters(2).TotaleRes.ToString, 2)
        lTotalRes4.Text = FormatNumber(RT.Counters(3).TotaleRes.ToString, 2)
      Else
        ' On R2 a channel not set up as a counter reuses its mean label for the digital input
        ' state DigIn(i). Its other three labels are left as they were.
        If _setup.K(0).Counter Then
          lMean1.Text = FormatNumber(RT.Counters(0).Medio.ToString, 2)
          lTotal1.Text = FormatNumber(RT.Counters(0).Totale.ToString, 2)
          lMeanRT1.Text = FormatNumber(RT.Counters(0).MedioRT.ToString, 2)
          lTotalRes1.Text = FormatNumber(RT.Counters(0).TotaleRes.ToString, 2)
        Else
          lMean1.Text = RT.DigIn(0).ToString
        End If
        If _setup.K(1).Counter Then
          lMean2.Text = FormatNumber(RT.Counters(1).Medio.ToString, 2)
          lTotal2.Text = FormatNumber(RT.Counters(1).Totale.ToString, 2)
          lMeanRT2.Text = FormatNumber(RT.Counters(1).MedioRT.ToString, 2)
          lTotalRes2.Text = FormatNumber(RT.Counters(1).TotaleRes.ToString, 2)
        Else
          lMean2.Text = RT.DigIn(1).ToString
        End If
        If _setup.K(2).Counter Then
          lMean3.Text = FormatNumber(RT.Counters(2).Medio.ToString, 2)
          lTotal3.Text = FormatNumber(RT.Counters(2).Totale.ToString, 2)
          lMeanRT3.Text = FormatNumber(RT.Counters(2).MedioRT.ToString, 2)
          lTotalRes3.Text = FormatNumber(RT.Counters(2).TotaleRes.ToString, 2)
        Else
          lMean3.Text = RT.DigIn(2).ToString
        End If
        If _setup.K(3).Counter Then
          lMean4.Text = FormatNumber(RT.Counters(3).Medio.ToString, 2)
          lTotal4.Text = FormatNumber(RT.Counters(3).Totale.ToString, 2)
          lMeanRT4.Text = FormatNumber(RT.Counters(3).MedioRT.ToString, 2)
          lTotalRes4.Text = FormatNumber(RT.Counters(3).TotaleRes.ToString, 2)
        Else
          lMean4.Text = RT.DigIn(3).ToString
        End If
        ' R2 devices have two more digital inputs, shown in lMean5 and lMean6.
        lMean5.Text = RT.DigIn(4).ToString
        lMean6.Text = RT.DigIn(5).ToString
      End If
    End If

  End Sub
  ''' <summary>
  ''' A default DateTime, which equals Nothing, is shown as "invalid date/time". Any other value
  ''' uses two-digit day, month and year with 24-hour time, and "/" becomes the culture's date
  ''' separator. The same text goes to both time labels.
  ''' </summary>
  Private Sub AggiornaDeviceTime(d As DateTime)
    Dim str As String = "invalid date/time"
    If d <> Nothing Then
      str = d.ToString("dd/MM/yy HH:mm:ss")
    End If
    lDevTime.Text = str
    lblTimeDevice.Text = str
  End Sub
End Class
