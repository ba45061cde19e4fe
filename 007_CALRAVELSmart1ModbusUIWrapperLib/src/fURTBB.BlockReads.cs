/*
 * Copies the values that the device monitor has polled into whichever tab of the device window is
 * visible, and decides when a tab's reading is complete. The single override walks the monitored
 * variables in _dws.Vars. For each key it knows, it waits until the value has been acquired and is
 * valid, marks it as shown, reads it again through _service.GetVarProp and writes it into a
 * control. Boolean fields record which values have reached the UI, and once every flag of a tab's
 * group is set, a closing block resets that group, re-enables the controls, stops the monitor and
 * empties the variable list. During a network scan one shared _RetryCounter limits how long the
 * method waits and hands over to TimeoutRequest when it runs out.
 */
#region [ - Using - ]

using CALRAVEL.Nodes.Devices;
using System;
using System.Collections.Generic;
using System.Windows.Forms;

#endregion [ - Using - ]

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fURTBB : DeviceWindow2, IDisposable
    {
        /// <summary>
        /// Works only by side effects on controls, flag fields, _RetryCounter and the state of
        /// _dws, and returns nothing. The only early exit comes from a case whose TimeoutRequest
        /// call returns true, and that exit also skips the tab completion blocks after the loop.
        /// </summary>
        protected override void dws_UpdateUI_VarsMaj2()
        {
            // Reused by every case to hold the variable being processed. Each case looks it up
            // again by key, so the value half of the pair from the loop is never used.
            MonitoredVar mvar;
            // Set only when VAR_T_OUT or VAR_UR_OUT gives a valid value during this pass, with no
            // write pending. It gates the overview completion block below, so that block needs a
            // fresh output reading in the same pass.
            bool FirmHardUpdatedInMonitor = false;
            // Becomes true only when the sensor type was read in this pass. Together with FirmRev
            // and HadWareRev it makes the overview block rebuild the variable list.
            bool monitorCalLoaded = false;

            // Count is read again before each pass of the loop, so when a case clears _dws.Vars
            // the loop stops at its next check and the remaining variables are not visited.
            for (int i = 0; i < _dws.Vars.Count; i++)
            {
                // Only the key is used, to choose the case. Keys that no case handles are passed
                // over without any effect.
                KeyValuePair<string, MonitoredVar> kvp = _dws.Vars[i];
                switch (kvp.Key)
                {
                    // Sensor type has no "already shown" flag, so it is processed on every pass in
                    // which it is present. A successful read stops the monitor and empties the
                    // list, so it normally ends the loop.
                    case "VAR_SENSOR_TYPE":
                        mvar = _dws.Vars["VAR_SENSOR_TYPE"];
                        if (_fromNetScan)
                        {
                            // Shared retry rule, repeated in every case. With _netScanRetry at 3
                            // and the counter at 0, three passes raise it to 3, and on the fourth
                            // pass TimeoutRequest is called; if that returns true the whole method
                            // returns at once. Because one counter serves all variables,
                            // increments from different keys in the same pass add up.
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                // Counts a pass spent waiting. A later successful read of any
                                // variable sets the counter back to zero.
                                _RetryCounter++;
                            }
                        }
                        // Both conditions are needed: a value that has been acquired but is not
                        // valid leaves the counter and the UI untouched, so the same variable is
                        // checked again on the next pass.
                        if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            // The monitor is stopped and the list emptied before the value is
                            // used, so the variable set for the overview can be rebuilt from
                            // scratch after the loop.
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();

                            mvar.ValueIsInUI = true;
                            // The stored string decides later which output variable is added when
                            // the list is rebuilt: "PT100" adds VAR_PT100_OUT, while "Urt Singola"
                            // and "Urt Doppia" add VAR_UR_OUT.
                            _SensorType = _service.GetVarProp(_address, "VAR_SENSOR_TYPE", "Value").ToString(); //sensor type
                            SensorType = _SensorType;
                            // Signals the overview block after the loop that a sensor type has
                            // just been loaded.
                            monitorCalLoaded = true;

                        }
                        break;
                    case "VAR_DO1_TYPE":
                        // DO1_T acts as a one-shot latch. Once the value is marked as shown, this
                        // case does nothing until the output completion block resets the flag.
                        if (!DO1_T)
                        {
                            mvar = _dws.Vars["VAR_DO1_TYPE"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                //DO1 TYPE
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;
                                // The combo is written only while the output tab is visible. The
                                // value is still marked as shown when the tab is hidden, so the
                                // flag below is set even though no control changed.
                                if (ucOutput.Visible)
                                {
                                    // SelectedItem is set to the raw device string. If that string
                                    // is not among the combo items, WinForms leaves the selection
                                    // as it was.
                                    ucOutput.cbTypeOutput1.SelectedItem = _service.GetVarProp(_address, "VAR_DO1_TYPE", "Value").ToString(); //outpu DO1
                                }

                            }
                            // Latches once the variable carries ValueIsInUI. That can include a
                            // mark from an earlier pass, so this does not prove that a control was
                            // written in this pass.
                            if (mvar.ValueIsInUI) { DO1_T = true; }
                        }
                        break;
                    case "VAR_DO2_TYPE":
                        // Same one-shot pattern as DO1, for the second digital output type. The
                        // output completion block clears it together with the other five output
                        // flags.
                        if (!DO2_T)
                        {
                            mvar = _dws.Vars["VAR_DO2_TYPE"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                //DO2 TYPE
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;
                                if (ucOutput.Visible)
                                {
                                    ucOutput.cbTypeOutput2.SelectedItem = _service.GetVarProp(_address, "VAR_DO2_TYPE", "Value").ToString(); //outpu DO2
                                }
                            }
                            if (mvar.ValueIsInUI) { DO2_T = true; }
                        }
                        break;
                    case "VAR_DO2_HYSTERESIS":
                        // Hysteresis for output 2; DO2_HYS is one of the six flags the output
                        // completion block waits for.
                        if (!DO2_HYS)
                        {
                            mvar = _dws.Vars["VAR_DO2_HYSTERESIS"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                //DO2 HYSTERESI
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;
                                if (ucOutput.Visible)
                                {
                                    string hysteresis = _service.GetVarProp(_address, "VAR_DO2_HYSTERESIS", "Value").ToString();
                                    // The string is parsed with the current culture.
                                    // NumericUpDown.Value throws ArgumentOutOfRangeException if
                                    // the number lies outside the control's Minimum and Maximum.
                                    ucOutput.nuUpDownHysteresis_Output2.Value = Convert.ToDecimal(hysteresis);
                                }

                            }
                            if (mvar.ValueIsInUI) { DO2_HYS = true; }
                        }
                        break;
                    case "VAR_LOOP1_TYPE":
                        // Unlike the digital outputs, the loop flags are set only inside the
                        // visibility check. A value that arrives while the loop tab is hidden is
                        // marked as shown but does not latch, so it is applied again once the tab
                        // is visible.
                        if (!VAR_LOOP1_TYPE)
                        {
                            mvar = _dws.Vars["VAR_LOOP1_TYPE"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    string tempAnalog = null;
                                    VAR_LOOP1_TYPE = true;
                                    tempAnalog = _service.GetVarProp(_address, "VAR_LOOP1_TYPE", "Value").ToString();
                                    // Translates the device's output source into a combo item. For
                                    // example "PT100_OUT" and "T_OUT" both select "TEMP", and
                                    // "UR_OUT" selects "UR". Any other string leaves the combo
                                    // unchanged while the flag is still latched.
                                    switch (tempAnalog)
                                    {
                                        case "DISABLED":
                                            ucLoop.cbTypeLoop1.SelectedItem = "DISABLED";
                                            break;
                                        case "UR_OUT":
                                            ucLoop.cbTypeLoop1.SelectedItem = "UR";

                                            break;
                                        case "T_OUT":
                                        case "PT100_OUT":
                                            ucLoop.cbTypeLoop1.SelectedItem = "TEMP";
                                            break;
                                        case "DP_OUT":
                                            ucLoop.cbTypeLoop1.SelectedItem = "DEW POINT";
                                            break;

                                    }

                                    tempAnalog = null;
                                }

                            }

                        }
                        break;
                    case "VAR_LOOP1_LOW":
                        // The low end of loop 1, in the 4 mA numeric control.
                        if (!VAR_LOOP1_LOW)
                        {
                            mvar = _dws.Vars["VAR_LOOP1_LOW"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP1_LOW = true;
                                    object value = 0.0;
                                    value = _service.GetVarProp(_address, "VAR_LOOP1_LOW", "Value");
                                    // Depends on the loop 1 type combo text, which the
                                    // VAR_LOOP1_TYPE case may set earlier in this pass or in an
                                    // earlier one. If the type reads "DISABLED", a label is
                                    // brought in front of the numeric field and no value is
                                    // written.
                                    if (ucLoop.cbTypeLoop1.Text == "DISABLED")
                                    {
                                        ucLoop.lbMenoIn_nuUpDown4mA_Loop1.Visible = true;
                                        ucLoop.lbMenoIn_nuUpDown4mA_Loop1.BringToFront();
                                    }
                                    else
                                    {
                                        ucLoop.lbMenoIn_nuUpDown4mA_Loop1.Visible = false;
                                        // The same converted value is stored both in the control
                                        // and in the valorePrec field, so both hold the device's
                                        // current value.
                                        ucLoop.nuUpDown4mA_Loop1.Value = Convert.ToDecimal(value);
                                        ucLoop.valorePrec_nuUpDown4mA_Loop1 = Convert.ToDecimal(value);
                                    }


                                }
                            }

                        }
                        break;
                    case "VAR_LOOP1_HIGH":
                        // The high end of loop 1. Unlike the low end, it does not check for a
                        // disabled type and does not update a valorePrec field.
                        if (!VAR_LOOP1_HIGH)
                        {
                            mvar = _dws.Vars["VAR_LOOP1_HIGH"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP1_HIGH = true;
                                    // The value is initialised to 0.0 and then overwritten at once
                                    // by the service value, which Convert.ToDecimal turns into the
                                    // control's type.
                                    object value = 0.0;
                                    value = _service.GetVarProp(_address, "VAR_LOOP1_HIGH", "Value");
                                    ucLoop.nuUpDown20mA_Loop1.Value = Convert.ToDecimal(value);
                                }
                            }

                        }
                        break;
                    case "VAR_LOOP1_BREAK":
                        // Loop-break alarm choice for loop 1, selected by the raw device string in
                        // cbAlarmLoop1.
                        if (!VAR_LOOP1_BREAK)
                        {
                            mvar = _dws.Vars["VAR_LOOP1_BREAK"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP1_BREAK = true;
                                    ucLoop.cbAlarmLoop1.SelectedItem = _service.GetVarProp(_address, "VAR_LOOP1_BREAK", "Value").ToString();
                                }
                            }

                        }
                        break;
                    case "VAR_LOOP2_TYPE":
                        // Same type mapping as loop 1, written to the loop 2 combo. VAR_LOOP2_TYPE
                        // is one of the eight flags the loop completion block needs.
                        if (!VAR_LOOP2_TYPE)
                        {
                            mvar = _dws.Vars["VAR_LOOP2_TYPE"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    string tempAnalog = null;
                                    VAR_LOOP2_TYPE = true;
                                    tempAnalog = _service.GetVarProp(_address, "VAR_LOOP2_TYPE", "Value").ToString();
                                    switch (tempAnalog)
                                    {
                                        case "DISABLED":
                                            ucLoop.cbTypeLoop2.SelectedItem = "DISABLED";
                                            break;
                                        case "UR_OUT":
                                            ucLoop.cbTypeLoop2.SelectedItem = "UR";

                                            break;
                                        case "T_OUT":
                                        case "PT100_OUT":
                                            ucLoop.cbTypeLoop2.SelectedItem = "TEMP";
                                            break;
                                        case "DP_OUT":
                                            ucLoop.cbTypeLoop2.SelectedItem = "DEW POINT";
                                            break;

                                    }

                                    tempAnalog = null;
                                }

                            }

                        }
                        break;
                    case "VAR_LOOP2_MA":
                        // Writes the raw device string into cbTypeLoop2, the same combo that
                        // VAR_LOOP2_TYPE sets. Whichever case runs later in the pass decides the
                        // selection, and VAR_LOOP2_MA is not among the flags the loop completion
                        // block checks.
                        if (!VAR_LOOP2_MA)
                        {
                            mvar = _dws.Vars["VAR_LOOP2_MA"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP2_MA = true;
                                    ucLoop.cbTypeLoop2.SelectedItem = _service.GetVarProp(_address, "VAR_LOOP2_MA", "Value").ToString();
                                }
                            }

                        }
                        break;
                    case "VAR_LOOP2_LOW":
                        // The low end of loop 2. It has no "DISABLED" check, unlike loop 1, and it
                        // updates both the control and valorePrec_nuUpDown4mA_Loop2.
                        if (!VAR_LOOP2_LOW)
                        {
                            mvar = _dws.Vars["VAR_LOOP2_LOW"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP2_LOW = true;
                                    object value = 0.0;
                                    value = _service.GetVarProp(_address, "VAR_LOOP2_LOW", "Value");
                                    ucLoop.nuUpDown4mA_Loop2.Value = Convert.ToDecimal(value);
                                    ucLoop.valorePrec_nuUpDown4mA_Loop2 = Convert.ToDecimal(value);
                                }
                            }

                        }
                        break;
                    case "VAR_LOOP2_HIGH":
                        // The high end of loop 2; it keeps valorePrec_nuUpDown20mA_Loop2 in step
                        // with the control.
                        if (!VAR_LOOP2_HIGH)
                        {
                            mvar = _dws.Vars["VAR_LOOP2_HIGH"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP2_HIGH = true;
                                    object value = 0.0;
                                    value = _service.GetVarProp(_address, "VAR_LOOP2_HIGH", "Value");
                                    ucLoop.nuUpDown20mA_Loop2.Value = Convert.ToDecimal(value);
                                    ucLoop.valorePrec_nuUpDown20mA_Loop2 = Convert.ToDecimal(value);
                                }
                            }

                        }
                        break;
                    case "VAR_LOOP2_BREAK":
                        // Loop-break alarm for loop 2; it latches VAR_LOOP2_BREAK, the last of the
                        // eight loop flags.
                        if (!VAR_LOOP2_BREAK)
                        {
                            mvar = _dws.Vars["VAR_LOOP2_BREAK"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;

                                if (ucLoop.Visible)
                                {
                                    VAR_LOOP2_BREAK = true;
                                    ucLoop.cbAlarmLoop2.SelectedItem = _service.GetVarProp(_address, "VAR_LOOP2_BREAK", "Value").ToString();
                                }
                            }

                        }
                        break;
                    case "VAR_SENSOR_SN":
                        // The serial number label is written whatever tab is visible. SerialN is
                        // one of the six flags the overview completion block needs.
                        if (!SerialN)
                        {
                            mvar = _dws.Vars["VAR_SENSOR_SN"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;
                                ucOverView.lSensorSN_Value.Text = _service.GetVarProp(_address, "VAR_SENSOR_SN", "Value").ToString();
                            }
                            if (mvar.ValueIsInUI) { SerialN = true; }
                        }
                        break;
                    case "VAR_RS485_SLAVE_ADDR":
                        // Keeps re-reading while the overview is hidden, even after deviceID has
                        // latched. This lets the settings tab receive the address on every pass.
                        if (!deviceID || !ucOverView.Visible)
                        {
                            mvar = _dws.Vars["VAR_RS485_SLAVE_ADDR"];
                            if (_fromNetScan)
                            {
                                if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                                else
                                {
                                    _RetryCounter++;
                                }
                            }
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                mvar.ValueIsInUI = true;
                                if (ucOverView.Visible)
                                {
                                    // The overview shows the address as text. The settings tab
                                    // below receives the same value parsed as an integer.
                                    ucOverView.lDeviceID_Value.Text = _service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString();
                                }
                                if (ucSettings.Visible)
                                {
                                    devID_Settings = true;
                                    // Convert.ToInt32 on the string form throws if the text is not
                                    // a whole number. The int is widened implicitly to decimal
                                    // when it is assigned to nuUpSetDevID.
                                    _DeviceID = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString()); 
                                    ucSettings.nuUpSetDevID.Value = _DeviceID;
                                }
                            }
                            // deviceID latches only when the overview is visible, to match the
                            // guard above.
                            if (mvar.ValueIsInUI && ucOverView.Visible) { deviceID = true; }
                        }
                        break;
                    case "VAR_RS485_BAUDRATE":
                        // Baud rate has no guard flag, so it is handled on every pass while it
                        // stays in the list. Its completion flag baudR is set only when the
                        // settings tab is visible.
                        mvar = _dws.Vars["VAR_RS485_BAUDRATE"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            mvar.ValueIsInUI = true;

                            if (ucSettings.Visible)
                            {
                                baudR = true;
                                ucSettings.cbBuadrate.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_BAUDRATE", "Value").ToString();

                            }

                        }

                        break;
                    case "VAR_RS485_DATABITS":
                        // Data bits follow the same pattern as baud rate; the flag dataBits counts
                        // towards the settings completion block.
                        mvar = _dws.Vars["VAR_RS485_DATABITS"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            mvar.ValueIsInUI = true;

                            if (ucSettings.Visible)
                            {
                                dataBits = true;
                                ucSettings.cbDataBIT.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_DATABITS", "Value").ToString();
                            }
                        }

                        break;
                    case "VAR_RS485_PARITY":
                        mvar = _dws.Vars["VAR_RS485_PARITY"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Parity needs a non-null value rather than ValueIsValid. The cast to
                        // Object makes this a plain reference check on the boxed value.
                        if (mvar.ValueIsAcquired && (Object)mvar.Value != null)
                        {
                            _RetryCounter = 0;
                            mvar.ValueIsInUI = true;
                            if (ucSettings.Visible)
                            {
                                string tempParity = null;
                                parity = true;
                                tempParity = _service.GetVarProp(_address, "VAR_RS485_PARITY", "Value").ToString();
                                // Maps the device's parity names onto the combo items: "NO PARITY"
                                // becomes "NONE", "DISPARI" becomes "ODD" and "PARI" becomes
                                // "EVEN". Any other string leaves the selection unchanged, but the
                                // parity flag has already been set.
                                switch (tempParity)
                                {
                                    case "NO PARITY":
                                        ucSettings.cbParity.SelectedItem = "NONE";
                                        break;
                                    case "DISPARI":
                                        ucSettings.cbParity.SelectedItem = "ODD";
                                        break;
                                    case "PARI":
                                        ucSettings.cbParity.SelectedItem = "EVEN";
                                        break;
                                }

                            }

                        }

                        break;
                    case "VAR_RS485_STOPBIT":
                        // Stop bits are selected by their raw string; stopBit counts towards the
                        // settings completion block.
                        mvar = _dws.Vars["VAR_RS485_STOPBIT"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            mvar.ValueIsInUI = true;
                            if (ucSettings.Visible)
                            {
                                stopBit = true;
                                ucSettings.cbStopBit.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_STOPBIT", "Value").ToString();
                            }
                        }

                        break;
                    case "VAR_T_OUT":
                        mvar = _dws.Vars["VAR_T_OUT"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Handled only when no write is pending (_writeArg is null). Once
                        // acquired, even an invalid value ends the reading session below: controls
                        // come back on and the monitor stops.
                        if (_writeArg == null && mvar.ValueIsAcquired)
                        {
                            if (mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                FirmHardUpdatedInMonitor = true;
                                // Where the reading goes depends on ActionNow. In the calibration
                                // wizard it goes straight into a label; in real-time mode
                                // AggiornaRealTime is called. Any other action only sets the flag.
                                switch (ActionNow)
                                {
                                    case Action.CalWizard:
                                        ucCalWIZ_Urt.lbUrtReadingValue.Text = _service.GetVarProp(_address, "VAR_T_OUT", "Value").ToString();
                                        break;
                                    case Action.RealTime:
                                        AggiornaRealTime();

                                        break;
                                }

                            }
                            // DoEvents is called before and after the UI is re-enabled so that
                            // pending window messages are handled. The monitor is then switched
                            // off, so this variable is not read again until something turns the
                            // monitor back on.
                            Application.DoEvents();
                            SetUpdating(false, 3);
                            EnableCtls(true, 3);
                            Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                        }

                        break;
                    case "VAR_UR_OUT":
                        mvar = _dws.Vars["VAR_UR_OUT"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Without a pending write, a valid reading is shown just as for VAR_T_OUT,
                        // but the monitor keeps running and the controls are not re-enabled here.
                        if (_writeArg == null)
                        {
                            if (mvar.ValueIsAcquired && mvar.ValueIsValid)
                            {
                                _RetryCounter = 0;
                                FirmHardUpdatedInMonitor = true;
                                switch (ActionNow)
                                {
                                    case Action.CalWizard:
                                        ucCalWIZ_Urt.lbUrtReadingValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT", "Value").ToString();
                                        break;
                                    case Action.RealTime:
                                        AggiornaRealTime();
                                        break;
                                }

                            }
                        }
                        else
                        {
                            // With a write pending, a valid value clears _RTFaultTimes and
                            // refreshes the real-time view. ReadIfNotBusy is then called whether
                            // or not the value was valid, so the variable keeps being read while
                            // the write is outstanding.
                            if (mvar.ValueIsAcquired)
                            {
                                if (mvar.ValueIsValid)
                                {
                                    _RTFaultTimes = 0;
                                    AggiornaRealTime();
                                }

                                mvar.ReadIfNotBusy();
                            }
                        }

                        break;
                    case "VAR_UR_GAIN":
                        mvar = _dws.Vars["VAR_UR_GAIN"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Calibration gain for relative humidity. It is read only when no write is
                        // pending and the value is valid.
                        if (_writeArg == null && mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            UR_GAIN = true;
                            // The unboxing cast succeeds only if the service returns a boxed
                            // float; any other boxed type throws InvalidCastException. The float
                            // is kept in a field and shown as text.
                            URT_UR_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_UR_GAIN", "Value");
                            ucCalURT.tbUrGain.Text = URT_UR_GAIN_Value.ToString();
                        }

                        break;
                    case "VAR_UR_OFFSET":
                        mvar = _dws.Vars["VAR_UR_OFFSET"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Humidity offset, read in the same way as the gain; UR_OFFSET is one of
                        // the four calibration flags.
                        if (_writeArg == null && mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            UR_OFFSET = true;
                            URT_UR_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_UR_OFFSET", "Value");
                            ucCalURT.tbOffsetUR.Text = URT_UR_OFFSET_Value.ToString();
                        }

                        break;
                    case "VAR_T_GAIN":
                        mvar = _dws.Vars["VAR_T_GAIN"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) { if (TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Temperature gain. The text box shows the float's default ToString
                        // format, which follows the current culture.
                        if (_writeArg == null && mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            T_GAIN = true;
                            URT_T_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_T_GAIN", "Value");
                            ucCalURT.tbTempGain.Text = URT_T_GAIN_Value.ToString();
                        }

                        break;
                    case "VAR_T_OFFSET":
                        mvar = _dws.Vars["VAR_T_OFFSET"];
                        if (_fromNetScan)
                        {
                            if (_RetryCounter >= _netScanRetry) {if(TimeoutRequest(mvar)) { return; } }
                            else
                            {
                                _RetryCounter++;
                            }
                        }
                        // Temperature offset; setting T_OFFSET can complete the set of four that
                        // the calibration block waits for.
                        if (_writeArg == null && mvar.ValueIsAcquired && mvar.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            T_OFFSET = true;
                            URT_T_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_T_OFFSET", "Value");
                            ucCalURT.tbTempOffset.Text = URT_T_OFFSET_Value.ToString();
                        }

                        break;
                }
            }

            //SENSOR DEVICE INFO +++++++++++++++++++++++++++
            if (ucOverView.Visible)
            {
                // Runs only in a pass where the sensor type was just loaded, with FirmRev and
                // HadWareRev also set. It replaces the list with the serial number, the slave
                // address and one output variable chosen by sensor type, then restarts the monitor
                // and records _initTime.
                if (monitorCalLoaded && FirmRev && HadWareRev)
                {
                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                    _dws.Vars.Add("VAR_SENSOR_SN", new MonitoredVar("VAR_SENSOR_SN", _address, _service));
                    _dws.Vars.Add("VAR_RS485_SLAVE_ADDR", new MonitoredVar("VAR_RS485_SLAVE_ADDR", _address, _service));
                    if (_SensorType == "PT100")
                    {
                        // ContainsKey keeps Add from throwing on a duplicate key; only one of the
                        // two sensor-type branches can match.
                        if (!_dws.Vars.ContainsKey("VAR_PT100_OUT")) { _dws.Vars.Add("VAR_PT100_OUT", new MonitoredVar("VAR_PT100_OUT", _address, _service)); }
                    }
                    if (_SensorType == "Urt Singola" || _SensorType == "Urt Doppia")
                    {
                        if (!_dws.Vars.ContainsKey("VAR_UR_OUT")) { _dws.Vars.Add("VAR_UR_OUT", new MonitoredVar("VAR_UR_OUT", _address, _service)); }
                    }
                    _initTime = DateTime.Now;
                    _dws.MonitorEnabled = true;
                }

                // The overview counts as complete when all six identity flags are set and a T or
                // UR output was shown in this same pass. Clearing the flags lets a later overview
                // load start from zero.
                if ((FirmRev && HadWareRev && deviceID && SerialN && HardwareModel && uiID) && FirmHardUpdatedInMonitor)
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
                    // Stopping the monitor before emptying the list ends polling for the overview
                    // tab.
                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                }
            }

            //IF settings ++++++++++++++++++++++++++++++
            if (ucSettings.Visible)
            {
                // Needs all six settings flags. termResistor is not set anywhere in this method,
                // so this block runs only if it has been set to true elsewhere.
                if (devID_Settings && baudR && dataBits && parity && stopBit && termResistor)
                {
                    devID_Settings = false;
                    baudR = false;
                    dataBits = false;
                    parity = false;
                    stopBit = false;
                    termResistor = false;
                    Application.DoEvents();
                    // Same closing sequence as the other tabs: the updating state ends, controls
                    // come back, the window is enabled, and the monitor stops with an empty list.
                    SetUpdating(false, 1);
                    EnableCtls(true, 1);
                    Application.DoEvents();
                    Enabled = true;
                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                }
            }//IF settings END ++++++++++++++++++++++++++++++

            //IF output +++++++++++++++++++++++++++++++++
            if (ucOutput.Visible)
            {
                // Needs all six output flags. Only DO1_T, DO2_T and DO2_HYS are set in this
                // method, so DO1_THR, DO1_HYS and DO2_THR must already be true from elsewhere.
                if (DO1_T && DO1_THR && DO1_HYS && DO2_T && DO2_THR && DO2_HYS)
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
                    // Marks the setup data as loaded, as the loop block also does after its own
                    // completion.
                    DatiSetupLoaded = true;
                }

            }//IF output END +++++++++++++++++++++++++

            // IF { Loops
            if (ucLoop.Visible)
            {
                // All eight flags must be latched, covering type, low, high and break for both
                // loops, and each of them latches only while the loop tab is visible.
                if (VAR_LOOP1_TYPE && VAR_LOOP2_TYPE && VAR_LOOP1_LOW && VAR_LOOP2_LOW && VAR_LOOP1_HIGH && VAR_LOOP2_HIGH && VAR_LOOP1_BREAK && VAR_LOOP2_BREAK)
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

            if (ucCalURT.Visible)
            {
                // The calibration tab is complete once all four gain and offset values have been
                // shown.
                if (UR_GAIN && UR_OFFSET && T_GAIN && T_OFFSET)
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
                    // Stores the whole-seconds part of the difference between two reads of
                    // DateTime.Now into AddSecWriting.
                    AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                }
            }
        }
    }
}
