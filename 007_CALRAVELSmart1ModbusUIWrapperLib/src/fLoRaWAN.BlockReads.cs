/*
 * Turns each polling pass of the device's monitored variables into UI updates for whichever panel
 * is visible: the overview, RS485 settings, digital outputs, loop output, URT calibration or the
 * calibration wizard/real-time view. dws_UpdateUI_VarsMaj2 walks _dws.Vars once per pass. Each
 * case reads the variable's value through _service and raises a per-variable flag once it has been
 * shown. After the walk, each visible panel checks its full set of flags; when all are set it
 * clears them, re-enables the controls and stops monitoring. In a network-scan session, a retry
 * counter shared by every case can end the pass early through TimeoutRequest. Get_VAR_LOOP_VALUE
 * maps loop labels onto the combo's own wording.
 */
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ZabutLegacy.Adranon;

using CALRAVEL.Nodes.Devices;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fLoRaWAN : DeviceWindow2
    {
        #region Updating window 2.0

        /// <summary>
        /// Called once per monitoring pass. Some flags tested at the end (DO1_THR, DO1_HYS,
        /// DO2_THR, the VAR_LOOP2_* flags, termResistor, FirmRev, HadWareRev, HardwareModel, uiID)
        /// are never raised in this method, so a panel only completes once they are set too.
        /// Returning early from any timeout case skips every completion block below.
        /// </summary>
        protected override void dws_UpdateUI_VarsMaj2()
        {

            // Reused by every case to hold the variable it is handling; it is always looked up
            // again by key, never carried from one case to the next.
            MonitoredVar mVar;

            // Set when the sensor type arrives. With the revisions loaded it lets the overview
            // re-subscription block below swap the monitored set.
            bool settOK = false;
            // Raised only by the VAR_T_OUT_URT and VAR_DP_OUT_URT cases, and only when no write is
            // pending and the value is valid. It is one of the conditions for the overview to
            // finish.
            bool setCalORUrt = false;

            // Walks by index because _dws.Vars is read both by position and by key. Clearing the
            // collection inside a case makes Count zero, so the loop stops after that iteration.
            for (int i = 0; i < _dws.Vars.Count; i++)
            {
                KeyValuePair<string, MonitoredVar> item = _dws.Vars[i];
                string key = item.Key;

                switch (key)
                {
                    case "VAR_SENSOR_TYPE":
                        #region VAR_SENSOR_TYPE

                        mVar = _dws.Vars["VAR_SENSOR_TYPE"] as MonitoredVar;

                        // Network-scan retry rule, repeated in every case: each variable handled
                        // while _fromNetScan is set adds one to _RetryCounter until it reaches
                        // _netScanRetry. Because the counter is shared, a pass over 5 variables
                        // adds 5. Once the limit is reached, TimeoutRequest decides, and a true
                        // result abandons the rest of the pass.
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // Once the type is known, the monitored set is dropped so the overview
                        // block after the loop can build a new one that fits this sensor. Clearing
                        // here also ends the for loop, as Count drops to zero.
                        if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                        {
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();

                            mVar.ValueIsInUI = true;

                            // The chained assignment sends the same string to _SensorType, which
                            // the re-subscription block below compares, and to key; the switch has
                            // already matched, so the new key value is only kept until the break.
                            _SensorType = key = (_service.GetVarProp(_address, "VAR_SENSOR_TYPE", "Value")).ToString();
                            SensorType = key;
                            settOK = true;

                        }
                        #endregion

                        break;

                    case "VAR_DO1_TYPE":
                        #region VAR_DO1_TYPE
                        // DO1_T stays false until the value is in the UI, so a variable that has
                        // not arrived is checked again on the next pass instead of being skipped.
                        if (DO1_T == false)
                        {

                            mVar = _dws.Vars["VAR_DO1_TYPE"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;
                                // The combo is only written while the output panel is visible. The
                                // flag below is raised as soon as ValueIsInUI is set, whether or
                                // not the combo was updated.
                                if (ucOutput_Lora.Visible)
                                {
                                    // SelectedItem is set from the device's text. A string that is
                                    // not among the combo's items leaves the selection as it was.
                                    ucOutput_Lora.cbTypeOutput1.SelectedItem = (_service.GetVarProp(_address, "VAR_DO1_TYPE", "Value")).ToString();
                                }
                            }

                            if (mVar.ValueIsInUI)
                            {
                                DO1_T = true;
                            }
                        }

                        #endregion

                        break;

                    case "VAR_DO2_TYPE":
                        #region VAR_DO2_TYPE
                        // Same pattern as the first output: read once, fill cbTypeOutput2 if the
                        // panel is shown, then latch DO2_T.
                        if (DO2_T == false)
                        {

                            mVar = _dws.Vars["VAR_DO2_TYPE"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;
                                if (ucOutput_Lora.Visible)
                                {
                                    ucOutput_Lora.cbTypeOutput2.SelectedItem = (_service.GetVarProp(_address, "VAR_DO2_TYPE", "Value")).ToString();
                                }
                            }

                            if (mVar.ValueIsInUI)
                            {
                                DO2_T = true;
                            }
                        }

                        #endregion

                        break;

                    case "VAR_DO2_HYSTERESIS":
                        #region VAR_DO2_HYSTERESIS
                        if (DO2_HYS == false)
                        {

                            mVar = _dws.Vars["VAR_DO2_HYSTERESIS"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            // Hysteresis for output 2 is parsed from the value's string form.
                            // Convert.ToDecimal follows the current culture, and
                            // NumericUpDown.Value throws ArgumentOutOfRangeException when the
                            // number lies outside the control's Minimum..Maximum range.
                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;
                                if (ucOutput_Lora.Visible)
                                {
                                    string rA = (_service.GetVarProp(_address, "VAR_DO2_HYSTERESIS", "Value")).ToString();
                                    ucOutput_Lora.nuUpDownHysteresis_Output2.Value = Convert.ToDecimal(rA);
                                    // valorePrec_ keeps the value just loaded from the device next
                                    // to the control's value, so the panel can compare against
                                    // what the device reported.
                                    ucOutput_Lora.valorePrec_nuUpDownHysteresis_Output2 = Convert.ToDecimal(rA);
                                }
                            }

                            if (mVar.ValueIsInUI)
                            {
                                DO2_HYS = true;
                            }
                        }

                        #endregion

                        break;

                    case "VAR_LOOP_TYPE":
                        #region VAR_LOOP1_TYPE

                        // Unlike the output cases, VAR_LOOP1_TYPE is latched only inside the
                        // visibility check. While the loop panel is hidden the flag stays false
                        // and the type is reread on every pass.
                        if (VAR_LOOP1_TYPE == false)
                        {

                            mVar = _dws.Vars["VAR_LOOP_TYPE"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;

                                if (ucLoop_Lora.Visible)
                                {
                                    string val = null;

                                    VAR_LOOP1_TYPE = true;

                                    val = (_service.GetVarProp(_address, "VAR_LOOP_TYPE", "Value")).ToString();

                                    // Translates the device's loop source into combo wording: for
                                    // example "PT100_OUT" and "T_OUT" both become "TEMP", and
                                    // "DP_OUT" becomes "DEW POINT". Any other string leaves the
                                    // combo untouched while the flag is still raised.
                                    switch (val)
                                    {
                                        case "DISABLED":
                                            ucLoop_Lora.cbTypeLoop1.SelectedItem = "DISABLED";
                                            break;
                                        case "UR_OUT":
                                            ucLoop_Lora.cbTypeLoop1.SelectedItem = "UR";
                                            break;
                                        case "T_OUT":
                                        case "PT100_OUT":
                                            ucLoop_Lora.cbTypeLoop1.SelectedItem = "TEMP";
                                            break;
                                        case "DP_OUT":
                                            ucLoop_Lora.cbTypeLoop1.SelectedItem = "DEW POINT";
                                            break;

                                    }
                                    val = null;
                                }

                            }
                        }
                        #endregion
                        break;

                    case "VAR_LOOP_LOW":
                        #region VAR_LOOP1_LOW
                        // Low (4 mA) scaling for loop 1, latched only while the loop panel is
                        // visible.
                        if (VAR_LOOP1_LOW == false)
                        {

                            mVar = _dws.Vars["VAR_LOOP_LOW"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;

                                if (ucLoop_Lora.Visible)
                                {
                                    VAR_LOOP1_LOW = true;
                                    var val = _service.GetVarProp(_address, "VAR_LOOP_LOW", "Value");
                                    // Depends on cbTypeLoop1 already showing the loop type, so
                                    // VAR_LOOP_TYPE needs to be handled before this key in the
                                    // same pass or an earlier one. Otherwise the combo's older
                                    // text decides whether the value or the label is shown.
                                    if (ucLoop_Lora.cbTypeLoop1.Text == "DISABLED")
                                    {
                                        // With the loop disabled, the numeric field is left alone
                                        // and the label lbMenoInNumCtlr1 is shown in its place.
                                        // The flag is still raised, so the panel can finish.
                                        ucLoop_Lora.lbMenoInNumCtlr1.Visible = true;
                                    }
                                    else
                                    {
                                        ucLoop_Lora.lbMenoInNumCtlr1.Visible = false;
                                        // Convert.ToDecimal on the raw object value; the
                                        // NumericUpDown range rule applies here, and the same
                                        // value is kept in valorePrec_ for later comparison.
                                        ucLoop_Lora.nuUpDown4mA_Loop1.Value = Convert.ToDecimal(val);
                                        ucLoop_Lora.valorePrec_nuUpDown4mA_Loop1 = Convert.ToDecimal(val);
                                    }

                                }

                            }
                        }
                        #endregion
                        break;

                    case "VAR_LOOP_HIGH":
                        #region VAR_LOOP1_HIGH
                        // High (20 mA) scaling for loop 1. Unlike the low value, it is written
                        // whatever the loop type is.
                        if (VAR_LOOP1_HIGH == false)
                        {

                            mVar = _dws.Vars["VAR_LOOP_HIGH"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;

                                if (ucLoop_Lora.Visible)
                                {
                                    VAR_LOOP1_HIGH = true;
                                    var val = _service.GetVarProp(_address, "VAR_LOOP_HIGH", "Value");
                                    {
                                        ucLoop_Lora.nuUpDown20mA_Loop1.Value = Convert.ToDecimal(val);
                                        ucLoop_Lora.valorePrec_nuUpDown20mA_Loop1 = Convert.ToDecimal(val);
                                    }


                                }

                            }
                        }
                        #endregion
                        break;

                    case "VAR_LOOP_BREAK":
                        #region VAR_LOOP1_BREAK
                        // The loop-break alarm follows the low-value pattern: when the loop is
                        // disabled, label lbMenoInNumCtlr3 is shown instead of the alarm combo.
                        if (VAR_LOOP1_BREAK == false)
                        {

                            mVar = _dws.Vars["VAR_LOOP_BREAK"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;

                                if (ucLoop_Lora.Visible)
                                {
                                    VAR_LOOP1_BREAK = true;
                                    if (ucLoop_Lora.cbTypeLoop1.Text == "DISABLED")
                                    {
                                        ucLoop_Lora.lbMenoInNumCtlr3.Visible = true;
                                    }
                                    else
                                    {
                                        ucLoop_Lora.lbMenoInNumCtlr3.Visible = false;
                                        ucLoop_Lora.cbAlarmLoop1.SelectedItem = (_service.GetVarProp(_address, "VAR_LOOP_BREAK", "Value")).ToString();
                                    }

                                }

                            }
                        }
                        #endregion
                        break;

                    case "VAR_SENSOR_SN":
                        #region VAR_SENSOR_SN

                        // The serial number goes to the overview label whether or not that panel
                        // is visible, and SerialN latches once the value is in the UI.
                        if (SerialN == false)
                        {
                            mVar = _dws.Vars["VAR_SENSOR_SN"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;

                                ucOverView_Lora.lSensorSN_Value.Text = (_service.GetVarProp(_address, "VAR_SENSOR_SN", "Value")).ToString();
                            }
                            if (mVar.ValueIsInUI)
                            {
                                SerialN = true;

                            }

                        }
                        #endregion

                        break;

                    case "VAR_RS485_SLAVE_ADDR":
                        #region VAR_RS485_SLAVE_ADDR 
                        // Reread on every pass while the overview is hidden, so the settings panel
                        // receives the address each time. On the overview it is read once and then
                        // latched through deviceID.
                        if (deviceID == false || ucOverView_Lora.Visible == false)
                        {

                            mVar = _dws.Vars["VAR_RS485_SLAVE_ADDR"] as MonitoredVar;

                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry)
                                {
                                    if (TimeoutRequest(mVar))
                                        return;
                                }
                                else
                                    _RetryCounter++;
                            }

                            if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                            {
                                mVar.ValueIsInUI = true;
                                if (ucOverView_Lora.Visible)
                                {
                                    ucOverView_Lora.lDeviceID_Value.Text = (_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value")).ToString();
                                }
                                // Raises devID_Settings for the settings completion check.
                                // Convert.ToInt32 needs a numeric string, and the NumericUpDown
                                // range rule applies when it is assigned.
                                if (ucSettings_Lora.Visible)
                                {
                                    devID_Settings = true;
                                    _DeviceID = Convert.ToInt32((_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value")).ToString());
                                    ucSettings_Lora.nuUpSetDevID.Value = _DeviceID;
                                }
                            }

                            // deviceID is latched only while the overview is visible, because that
                            // panel is the only one that tests it.
                            if (mVar.ValueIsInUI && ucOverView_Lora.Visible)
                            {
                                deviceID = true;
                            }

                        }

                        #endregion
                        break;

                    // Baud rate, data bits, parity and stop bit have no latch check at the top.
                    // Each pass rereads them, and their completion flags are raised only while the
                    // settings panel is visible.
                    case "VAR_RS485_BAUDRATE":
                        #region VAR_RS485_BAUDRATE

                        mVar = _dws.Vars["VAR_RS485_BAUDRATE"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                        {
                            mVar.ValueIsInUI = true;
                            if (ucSettings_Lora.Visible)
                            {
                                baudR = true;
                                ucSettings_Lora.cbBuadrate.SelectedItem = (_service.GetVarProp(_address, "VAR_RS485_BAUDRATE", "Value")).ToString();
                            }
                        }
                        #endregion

                        break;

                    case "VAR_RS485_DATABITS":
                        #region VAR_RS485_DATABITS

                        mVar = _dws.Vars["VAR_RS485_DATABITS"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                        {
                            mVar.ValueIsInUI = true;
                            if (ucSettings_Lora.Visible)
                            {
                                dataBits = true;
                                ucSettings_Lora.cbDataBIT.SelectedItem = (_service.GetVarProp(_address, "VAR_RS485_DATABITS", "Value")).ToString();

                            }
                        }

                        #endregion

                        break;

                    case "VAR_RS485_PARITY":
                        #region VAR_RS485_PARITY

                        mVar = _dws.Vars["VAR_RS485_PARITY"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // The only case that tests Value for null instead of ValueIsValid.
                        if ((mVar.ValueIsAcquired) && (mVar.Value != null))
                        {
                            mVar.ValueIsInUI = true;

                            if (ucSettings_Lora.Visible)
                            {
                                string val = null;

                                parity = true;

                                val = (_service.GetVarProp(_address, "VAR_RS485_PARITY", "Value")).ToString();

                                // Maps the device's parity words onto the combo's items: "NO
                                // PARITY" becomes "NONE", "DISPARI" becomes "ODD" and "PARI"
                                // becomes "EVEN". Any other text leaves the selection unchanged,
                                // while parity is still raised.
                                switch (val)
                                {
                                    case "NO PARITY":
                                        ucSettings_Lora.cbParity.SelectedItem = "NONE";
                                        break;
                                    case "DISPARI":
                                        ucSettings_Lora.cbParity.SelectedItem = "ODD";
                                        break;
                                    case "PARI":
                                        ucSettings_Lora.cbParity.SelectedItem = "EVEN";
                                        break;
                                }


                            }
                        }

                        #endregion

                        break;

                    case "VAR_RS485_STOPBIT":
                        #region VAR_RS485_STOPBIT

                        mVar = _dws.Vars["VAR_RS485_STOPBIT"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (mVar.ValueIsAcquired && mVar.ValueIsValid)
                        {
                            mVar.ValueIsInUI = true;
                            if (ucSettings_Lora.Visible)
                            {
                                stopBit = true;
                                ucSettings_Lora.cbStopBit.SelectedItem = (_service.GetVarProp(_address, "VAR_RS485_STOPBIT", "Value")).ToString();
                            }
                        }

                        #endregion

                        break;


                    case "VAR_T_OUT_URT":
                        #region VAR_T_OUT_URT

                        mVar = _dws.Vars["VAR_T_OUT_URT"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // Handled only while no write is in progress (_writeArg null); during a
                        // write this case does nothing and the variable keeps being monitored.
                        if (_writeArg == null)
                        {
                            if (mVar.ValueIsAcquired)
                            {
                                if (mVar.ValueIsValid)
                                {
                                    setCalORUrt = true;

                                    // Where the value goes depends on ActionNow: the wizard shows
                                    // the raw reading in its label, real-time mode calls
                                    // AggiornaRealTime, and any other action only records
                                    // setCalORUrt.
                                    switch (ActionNow)
                                    {
                                        case Action.CalWizard:
                                            ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = (_service.GetVarProp(_address, "VAR_T_OUT_URT", "Value")).ToString();
                                            break;
                                        case Action.RealTime:
                                            AggiornaRealTime();
                                            break;
                                    }

                                }

                                // Once the value has been acquired, valid or not, updating for
                                // panel 3 ends, the controls are re-enabled and monitoring stops.
                                // DoEvents pumps pending window messages before and after, so the
                                // UI catches up with these changes.
                                Application.DoEvents();

                                SetUpdating(false, 3);

                                EnableCtls(true, 3);

                                Application.DoEvents();

                                Enabled = true;

                                _dws.MonitorEnabled = false;
                            }

                        }

                        #endregion
                        break;

                    case "VAR_DP_OUT_URT":
                        #region VAR_DP_OUT_URT

                        mVar = _dws.Vars["VAR_DP_OUT_URT"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // Same display path as the temperature output, but this case does not stop
                        // monitoring, so the dew-point value keeps updating on later passes.
                        if (_writeArg == null)
                        {
                            if (mVar.ValueIsAcquired)
                            {
                                if (mVar.ValueIsValid)
                                {
                                    setCalORUrt = true;

                                    switch (ActionNow)
                                    {
                                        case Action.CalWizard:
                                            ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = (_service.GetVarProp(_address, "VAR_DP_OUT_URT", "Value")).ToString();
                                            break;
                                        case Action.RealTime:
                                            AggiornaRealTime();
                                            break;
                                    }

                                }

                            }

                        }
                        else
                        {

                            // While a write is pending, each valid reading resets _RTFaultTimes
                            // and refreshes the real-time view. ReadIfNotBusy then asks for
                            // another read, whatever the reading's validity, so polling goes on
                            // for as long as the write lasts.
                            if (mVar.ValueIsAcquired)
                            {
                                if (mVar.ValueIsValid)
                                {
                                    _RTFaultTimes = 0;
                                    AggiornaRealTime();
                                }
                                mVar.ReadIfNotBusy();
                            }

                        }


                        #endregion
                        break;


                    case "VAR_UR_GAIN":
                        #region VAR_UR_GAIN

                        mVar = _dws.Vars["VAR_UR_GAIN"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // Calibration gains and offsets are taken only when no write is pending,
                        // so an edit in progress is not overwritten by the device's current value.
                        if ((_writeArg == null) && (mVar.ValueIsAcquired))
                        {
                            if (mVar.ValueIsValid)
                            {
                                UR_GAIN = true;

                                // An explicit float unboxing: the property must hold a boxed float
                                // exactly, since a boxed double or a string would throw
                                // InvalidCastException. The value is kept in URT_UR_GAIN_Value and
                                // shown as text.
                                URT_UR_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_UR_GAIN", "Value");

                                ucCalURT_Lora.tbUrGain.Text = URT_UR_GAIN_Value.ToString();


                            }
                        }


                        #endregion
                        break;

                    case "VAR_UR_OFFSET":
                        #region VAR_UR_OFFSET

                        mVar = _dws.Vars["VAR_UR_OFFSET"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if ((_writeArg == null) && (mVar.ValueIsAcquired))
                        {
                            if (mVar.ValueIsValid)
                            {
                                UR_OFFSET = true;

                                // Same unboxing rule as the gain; the offset is kept in
                                // URT_UR_OFFSET_Value for the calibration panel.
                                URT_UR_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_UR_OFFSET", "Value");

                                ucCalURT_Lora.tbOffsetUR.Text = URT_UR_OFFSET_Value.ToString();


                            }
                        }



                        #endregion
                        break;

                    case "VAR_T_GAIN":
                        #region VAR_T_GAIN

                        mVar = _dws.Vars["VAR_T_GAIN"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if ((_writeArg == null) && (mVar.ValueIsAcquired))
                        {
                            if (mVar.ValueIsValid)
                            {
                                T_GAIN = true;

                                // Temperature gain, handled like the humidity gain. T_GAIN is one
                                // of the four flags the calibration completion block needs.
                                URT_T_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_T_GAIN", "Value");

                                ucCalURT_Lora.tbTempGain.Text = URT_T_GAIN_Value.ToString();

                            }

                        }


                        #endregion
                        break;

                    case "VAR_T_OFFSET":
                        #region VAR_T_OFFSET

                        mVar = _dws.Vars["VAR_T_OFFSET"] as MonitoredVar;

                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry)
                            {
                                if (TimeoutRequest(mVar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if ((_writeArg == null) && (mVar.ValueIsAcquired))
                        {
                            if (mVar.ValueIsValid)
                            {
                                T_OFFSET = true;

                                // Temperature offset; with UR_GAIN, UR_OFFSET and T_GAIN it
                                // completes the calibration panel's set.
                                URT_T_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_T_OFFSET", "Value");

                                ucCalURT_Lora.tbTempOffset.Text = URT_T_OFFSET_Value.ToString();


                            }
                        }



                        #endregion
                        break;

                }
            }

            if (ucOverView_Lora.Visible)
            {
                // Runs only in the pass where the sensor type arrived and both revisions are
                // known. It replaces the monitored set with the serial number and slave address,
                // plus one output that depends on the sensor: VAR_PT100_OUT_RTD for "PT100", and
                // VAR_DP_OUT_URT for "Urt Singola" or "Urt Doppia".
                if ((settOK) && (FirmRev) && (HadWareRev))
                {
                    // Monitoring is turned off while the collection is rebuilt and back on after
                    // the last Add.
                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                    _dws.Vars.Add("VAR_SENSOR_SN", new MonitoredVar("VAR_SENSOR_SN", _address, _service));
                    _dws.Vars.Add("VAR_RS485_SLAVE_ADDR", new MonitoredVar("VAR_RS485_SLAVE_ADDR", _address, _service));
                    if (_SensorType == "PT100")
                    {
                        if (!_dws.Vars.ContainsKey("VAR_PT100_OUT_RTD"))
                            _dws.Vars.Add("VAR_PT100_OUT_RTD", new MonitoredVar("VAR_PT100_OUT_RTD", _address, _service));

                    }
                    if (_SensorType == "Urt Singola" || _SensorType == "Urt Doppia")
                    {
                        if (!_dws.Vars.ContainsKey("VAR_DP_OUT_URT"))
                            _dws.Vars.Add("VAR_DP_OUT_URT", new MonitoredVar("VAR_DP_OUT_URT", _address, _service));
                    }
                    // Restamps _initTime as the new monitored set starts.
                    _initTime = DateTime.Now;
                    _dws.MonitorEnabled = true;

                }


                // The overview finishes only when every identification flag and a URT reading are
                // present. The flags are then reset so the next refresh starts from scratch, and
                // monitoring stops with an empty set.
                if ((FirmRev) && (HadWareRev) && (deviceID) && (SerialN) && (HardwareModel) && (uiID) && (setCalORUrt))
                {
                    FirmRev = false;
                    HadWareRev = false;
                    deviceID = false;
                    SerialN = false;
                    HardwareModel = false;
                    uiID = false;

                    Application.DoEvents();

                    EnableCtls(true, 1);

                    Application.DoEvents();

                    Enabled = true;

                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                }
            }


            if (ucSettings_Lora.Visible)
            {
                // All six RS485 settings must have been shown; termResistor is not raised in this
                // method.
                if ((devID_Settings) && (baudR) && (dataBits) && (parity) && (stopBit) && (termResistor))
                {
                    devID_Settings = false;
                    baudR = false;
                    dataBits = false;
                    parity = false;
                    stopBit = false;
                    termResistor = false;

                    Application.DoEvents();

                    SetUpdating(false, 1);

                    EnableCtls(true, 1);

                    Application.DoEvents();

                    Enabled = true;

                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                }
            }

            // Both digital outputs must have type, threshold and hysteresis loaded. Finishing also
            // sets DatiSetupLoaded.
            if (ucOutput_Lora.Visible)
            {
                if ((DO1_T) && (DO1_THR) && (DO1_HYS) && (DO2_T) && (DO2_THR) && (DO2_HYS))
                {
                    DO1_T = false;
                    DO1_THR = false;
                    DO1_HYS = false;
                    DO2_T = false;
                    DO2_THR = false;
                    DO2_HYS = false;

                    Application.DoEvents();

                    SetUpdating(false, 1);

                    EnableCtls(true, 1);

                    Application.DoEvents();

                    Enabled = true;

                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();

                    DatiSetupLoaded = true;
                }
            }


            // Needs all eight loop flags for loops 1 and 2; this method raises only the loop 1
            // flags.
            if (ucLoop_Lora.Visible)
            {
                if ((VAR_LOOP1_TYPE) && (VAR_LOOP2_TYPE) && (VAR_LOOP1_LOW) && (VAR_LOOP2_LOW) && (VAR_LOOP1_HIGH) && (VAR_LOOP2_HIGH) && (VAR_LOOP1_BREAK) && (VAR_LOOP2_BREAK))
                {
                    VAR_LOOP1_TYPE = false;
                    VAR_LOOP2_TYPE = false;
                    VAR_LOOP1_LOW = false;
                    VAR_LOOP2_LOW = false;
                    VAR_LOOP1_HIGH = false;
                    VAR_LOOP2_HIGH = false;
                    VAR_LOOP1_BREAK = false;
                    VAR_LOOP2_BREAK = false;

                    Application.DoEvents();

                    SetUpdating(false, 1);

                    EnableCtls(true, 1);

                    Application.DoEvents();

                    Enabled = true;

                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();

                    DatiSetupLoaded = true;
                }

            }

            // The calibration panel completes once all four gain and offset values have been
            // shown.
            if (ucCalURT_Lora.Visible)
            {
                if ((UR_GAIN) && (UR_OFFSET) && (T_GAIN) && (T_OFFSET))
                {
                    UR_GAIN = false;
                    UR_OFFSET = false;
                    T_GAIN = false;
                    T_OFFSET = false;

                    Application.DoEvents();

                    SetUpdating(false, 1);

                    EnableCtls(true, 1);

                    Application.DoEvents();

                    Enabled = true;

                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();

                    // AddSecWriting takes the Seconds component of the span between two
                    // DateTime.Now reads taken back to back.
                    AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                }
            }

        }

        #endregion

        #region GET/SET
        /// <summary>
        /// Normalises a loop label to the wording used by cbTypeLoop1. The device names "T_OUT" and
        /// "PT100_OUT" and the combo's own "TEMP" all give "TEMP"; "DISABLED", "UR" and "DEW POINT"
        /// map to themselves. Any other string, including "UR_OUT" and "DP_OUT", returns null, and
        /// callers must allow for that.
        /// </summary>
        private string Get_VAR_LOOP_VALUE(string comboValue)
        {
            switch (comboValue)
            {
                case "T_OUT":
                case "PT100_OUT":
                case "TEMP":
                    return "TEMP";
                case "DISABLED":
                    return "DISABLED";
                case "UR":
                    return "UR";
                case "DEW POINT":
                    return "DEW POINT";
                default:
                    return null;
            }

        }
        #endregion

    }
}
