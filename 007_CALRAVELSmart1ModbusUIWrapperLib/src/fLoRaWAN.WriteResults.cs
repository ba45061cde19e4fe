/*
 * Reacts to the outcome of the Modbus write request held in _tar, choosing a branch by the
 * variable name in _writeVariable. In most branches a net-scan write first goes through a shared
 * timeout-or-retry step, and then a finished request clears the writing state. On success the
 * branch resets the retry counter, stops monitoring, empties the monitored variables and shows a
 * confirmation message. Some branches instead start the next write, which forms chains such as URT
 * tx enable, then DP tx enable, then Write_Digital_I_O. The password and loop-enable branches
 * restart monitoring on one variable instead of stopping it. Any exception is swallowed.
 */
#region Using directives

using System;
using System.Windows.Forms;
using CALRAVEL.Nodes.Devices;

#endregion

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    partial class fLoRaWAN
    {
        /// <summary>
        /// Runs each time the base class asks for a UI update, so the same branch can run several
        /// times for one write: first while _tar is still pending, then once it has completed. A
        /// branch that does nothing until IsCompleted is true simply waits for a later call. The
        /// branches read _fromNetScan, _tar, _dws, _RetryCounter and ActionNow, which this partial
        /// class shares with the code that starts the writes.
        /// </summary>
        protected override void dws_UpdateUI_Vars0()
        {
            // The whole switch sits inside a try with an empty catch. An exception in any branch
            // ends the call silently, and any steps already done stay done: SetWriting(false) may
            // have run while the message or the chained write after it did not.
            try
            {
                // _writeVariable holds the name of the variable written last. A name with no
                // matching case falls through the switch, so the call does nothing.
                switch (_writeVariable)
                {
                    #region Manufacturer (advanced)
                    // The pattern below recurs in almost every case. When _fromNetScan is set, an
                    // errored request is passed to TimeoutRequestWrite, and a true result ends the
                    // whole call before the completion check. A request with no error adds one to
                    // _RetryCounter instead.
                    case "VAR_LORA_TYPE":

                        // The timeout and retry step only applies to writes started from a network
                        // scan. Outside a scan, errors are not inspected here, and the code goes
                        // straight to the completion check.
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                // TimeoutRequestWrite decides whether an errored request ends this
                                // update. When it returns false, control continues to the
                                // IsCompleted check below, so a completed but failed request still
                                // clears the writing state.
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // Nothing below runs while the request is still pending. The next call
                        // will reach this point again once _tar reports completion.
                        if (_tar.IsCompleted)
                        {
                            // Writing is switched off on any completion, successful or not. This
                            // way a failed write does not leave the UI stuck in the writing state.
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                // _RetryCounter goes back to 0 only on success. Failures and
                                // pending polls keep the count that earlier calls built up.
                                _RetryCounter = 0;
                                // Monitoring is turned off before the monitored variable list is
                                // cleared. This order keeps the monitor from being active while
                                // its list is emptied.
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // The message key is the control's Name followed by a fixed
                                // suffix. For example, "_LoraType" is appended to
                                // ucManufactorerAdv_Lora.Name. The empty second argument and false
                                // third argument are the same as in most other branches.
                                Warning_Error_Messages(ucManufactorerAdv_Lora.Name + "_LoraType", string.Empty, false);
                                // The form is re-enabled only on success. A failed LoRa type write
                                // leaves this.Enabled as it was before the write.
                                this.Enabled = true;
                            }
                        }
                        break;
                    #endregion

                    #region Settings(advanced)
                    // Success on the PT100 tx enable write does not show a message. Instead it
                    // starts the next step of the transmission setup by calling Write_Digital_I_O.
                    case "VAR_PT100_TX_ENABLE_WRITE":

                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // DoEvents processes pending window messages around
                                // SetWriting(true). As a result, the writing indicator is applied
                                // before the thread is blocked by the sleep that follows.
                                Application.DoEvents();
                                SetWriting(true);
                                Application.DoEvents();
                                // Blocks the UI thread for 1000 ms before the next write is
                                // issued. The form does not process input or repaint during this
                                // time.
                                System.Threading.Thread.Sleep(1000);
                                // Control passes to Write_Digital_I_O while the writing state is
                                // still true. That call is expected to start the next request that
                                // this method will handle on a later update.
                                Write_Digital_I_O();
                            }
                        }
                        break;

                    // The DP tx enable write behaves like the PT100 one. It sets writing back on,
                    // waits 1000 ms and then calls Write_Digital_I_O, so both tx-enable paths end
                    // in the same step.
                    case "VAR_DP_TX_ENABLE_WRITE":

                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                Application.DoEvents();
                                SetWriting(true);
                                Application.DoEvents();
                                System.Threading.Thread.Sleep(1000);
                                Write_Digital_I_O();
                            }
                        }
                        break;
                    // The URT tx enable write is the first link of a chain. On success it issues
                    // the DP tx enable write, whose own case below then calls Write_Digital_I_O.
                    case "VAR_URT_TX_ENABLE_WRITE":

                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                Application.DoEvents();
                                SetWriting(true);
                                Application.DoEvents();
                                System.Threading.Thread.Sleep(1000);
                                // The checkbox state becomes the written value: checked writes 1
                                // and unchecked writes 0. Because of the conditional, the value is
                                // always one of these two numbers.
                                WriteInit("VAR_DP_TX_ENABLE_WRITE", ucLoRaTx_Lora.cbDpValue.Checked ? 1 : 0);

                            }
                        }
                        break;
                    // Writing the device clock ends with the "_PC_Time" message keyed on
                    // ucSettings_Lora. The form's Enabled state is not changed here.
                    case "VAR_LORA_RTC_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();


                                Warning_Error_Messages(ucSettings_Lora.Name + "_PC_Time", string.Empty, false);
                            }
                        }
                        break;

                    // The reset-style cases here share one sequence. On success the form is
                    // disabled, the message is shown, the thread sleeps for 4000 ms and the form
                    // is enabled again.
                    case "VAR_DEVICE_RESET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // The form is disabled before the message so that its controls
                                // cannot be used during the pause below. Re-enabling happens only
                                // after the sleep returns.
                                this.Enabled = false;


                                Warning_Error_Messages(ucSettingsAdv_Lora.Name + "_LoraDeviceReset", string.Empty, false);
                                // The 4000 ms sleep runs on the UI thread, so the disabled form is
                                // also not repainted during that time. this.Enabled = true is
                                // reached only after the full 4 seconds.
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;
                    // The factory reset uses exactly the same steps and the same
                    // "_LoraDeviceReset" message key as the plain device reset above. The user
                    // sees the same confirmation for both.
                    case "VAR_DEVICE_FACTORY_RESET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Enabled = false;


                                Warning_Error_Messages(ucSettingsAdv_Lora.Name + "_LoraDeviceReset", string.Empty, false);
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;

                    // The LoRa send-data command uses the same disable, message, 4-second sleep
                    // and re-enable sequence as the reset cases. Its message key is built from
                    // ucLoRaTx_Adv_Lora.
                    case "VAR_LORA_SEND_DATA":
                        if (_fromNetScan)
                        {
                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Enabled = false;


                                Warning_Error_Messages(ucLoRaTx_Adv_Lora.Name + "_LoraSendData", string.Empty, false);
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;
                    // The LoRa radio reset gives the "_LoraReset" message keyed on
                    // ucLoRaTx_Adv_Lora. The surrounding 4-second disabled pause matches the
                    // device reset.
                    case "VAR_LORA_RESET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Enabled = false;


                                Warning_Error_Messages(ucLoRaTx_Adv_Lora.Name + "_LoraReset", string.Empty, false);
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;
                    // The LoRa factory reset differs from the LoRa reset only in its message
                    // suffix, "_LoraDevFactoryReset".
                    case "VAR_LORA_FACTORY_RESET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Enabled = false;


                                Warning_Error_Messages(ucLoRaTx_Adv_Lora.Name + "_LoraDevFactoryReset", string.Empty, false);
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;

                    // Deleting stored data follows the same disabled 4-second pause. Its message
                    // key is based on ucSettingsAdv_Lora and ends in "_LoraDelStoredData".
                    case "VAR_DELETE_STORED_DATA":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Enabled = false;


                                Warning_Error_Messages(ucSettingsAdv_Lora.Name + "_LoraDelStoredData", string.Empty, false);
                                System.Threading.Thread.Sleep(4000);
                                this.Enabled = true;
                            }
                        }
                        break;

                    // VAR_LORA_RETRIES is the second write of the ACK/retries pair started in
                    // VAR_LORA_ACK below. Its success ends the pair with the "_AdvSettings"
                    // message.
                    case "VAR_LORA_RETRIES":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucLoRaTx_Adv_Lora.Name + "_AdvSettings", string.Empty, false);
                            }
                        }
                        break;
                    // The ACK write is the first write of a two-step pair. On success it leaves
                    // monitoring and the variable list untouched and goes straight to the retries
                    // write.
                    case "VAR_LORA_ACK":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;

                                // The NumericUpDown value is a decimal and is cast to float for
                                // WriteInit. For example, a Value of 3 is sent as 3.0f under the
                                // name VAR_LORA_RETRIES.
                                WriteInit("VAR_LORA_RETRIES", (float)this.ucLoRaTx_Adv_Lora.nudRetries.Value);
                            }
                        }
                        break;
                    #endregion

                    #region LoRA tx
                    // The sampling and transmission block write ends with the "_SamplTrans"
                    // message. No further write is chained.
                    case "VARS_FD_SAMPLING_TRANSMISSION_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                Warning_Error_Messages(ucLoRaTx_Lora.Name + "_SamplTrans", string.Empty, false);


                            }
                        }
                        break;
                    // The digital I/O block write is the endpoint reached from the tx-enable
                    // writes that call Write_Digital_I_O.
                    case "VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // SetWriting(true) runs after SetWriting(false) on the success
                                // path. This branch therefore leaves the writing state switched on
                                // when it shows the "_Digit_I_O" message.
                                SetWriting(true);
                                Warning_Error_Messages(ucLoRaTx_Lora.Name + "_Digit_I_O", string.Empty, false);

                            }
                        }
                        break;
                    #endregion

                    #region LoRA Module
                    // The LoRa module settings take up to three writes. On success, this first one
                    // chains to VARS_FD_LORA_MODULE_WRITE2, carrying the output power value.
                    case "VARS_FD_LORA_MODULE_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // nudOutputPower.Value is a decimal cast to float. For example, a
                                // setting of 14 is written as 14.0f under the name
                                // VARS_FD_LORA_MODULE_WRITE2.
                                WriteInit("VARS_FD_LORA_MODULE_WRITE2", (float)ucLoRaModule_Lora.nudOutputPower.Value);
                            }
                        }
                        break;
                    // On success, the second module write neither clears monitoring nor shows a
                    // message. It hands over at once to Write_ModuleTransmission3.
                    case "VARS_FD_LORA_MODULE_WRITE2":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;

                                // Any further request comes from Write_ModuleTransmission3. The
                                // confirmation for the module group is shown only in the
                                // VARS_FD_LORA_MODULE_WRITE3 case below.
                                Write_ModuleTransmission3();

                            }
                        }
                        break;
                    // The third module write is the last one in the module group and shows the
                    // "_Module" message keyed on ucLoRaModule_Lora.
                    case "VARS_FD_LORA_MODULE_WRITE3":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                Warning_Error_Messages(ucLoRaModule_Lora.Name + "_Module", string.Empty, false);

                            }
                        }
                        break;
                    #endregion

                    #region Password change
                    // A successful password check does not end the operation. It restarts
                    // monitoring with VAR_PASSWORD_SET as the only variable, so a later update
                    // reaches the VAR_PASSWORD_SET case.
                    case "VAR_PASSWORD_CTRL":

                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }
                        // SetWriting(false) is not called on this branch's success path. Writing
                        // stays on while VAR_PASSWORD_SET is being monitored.
                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Right after Clear the key is absent, so the new MonitoredVar for
                                // VAR_PASSWORD_SET is added. It carries the same _address and
                                // _service as the write.
                                if (!_dws.Vars.ContainsKey("VAR_PASSWORD_SET"))
                                    _dws.Vars.Add("VAR_PASSWORD_SET", new MonitoredVar("VAR_PASSWORD_SET", _address, _service));
                                // _initTime is stamped just before monitoring is switched back on.
                                // It records when monitoring of the new variable starts.
                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;
                            }
                            else
                            {
                                // The failure is sorted by the exact text of the error message.
                                // Only "PWD Manufactorer Errata" leads to the manufacturer login,
                                // and any other text falls to the else branch.
                                if (_tar.Error.Message == "PWD Manufactorer Errata")
                                {
                                    MessageBox.Show("Password Manufactorer errata!", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                                    // ActionNow is set to Action.ManufLogin before ShowManuLogin
                                    // is called. After that, the writing state is cleared and
                                    // monitoring is stopped and emptied.
                                    ActionNow = Action.ManufLogin;
                                    ShowManuLogin();
                                    SetWriting(false);
                                    _dws.MonitorEnabled = false;
                                    _dws.Vars.Clear();
                                }
                                else
                                {
                                    // Any other failure goes through the same net-scan timeout and
                                    // retry step used at the top of each case.
                                    if (_fromNetScan)
                                    {

                                        if (_tar.Error != null)
                                        {
                                            if (TimeoutRequestWrite(_tar))
                                                return;
                                        }
                                        else
                                            _RetryCounter++;
                                    }
                                }
                            }
                        }
                        break;
                    // On a successful loop-enable write, VAR_LOOP_ENABLED is monitored again
                    // instead of a message being shown. Because the Add follows Clear, it cannot
                    // hit a duplicate key.
                    case "VAR_LOOP_ENABLED":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            // In this branch SetWriting(false) is inside the success block. A
                            // completed but failed loop-enable write leaves the writing state
                            // unchanged.
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                _dws.Vars.Add("VAR_LOOP_ENABLED", new MonitoredVar("VAR_LOOP_ENABLED", _address, _service));
                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;
                            }
                        }
                        break;

                    // The sensor type write shows its message under ucManufacturer_Lora.Name, with
                    // the variable name passed as the second argument instead of a suffix.
                    case "VAR_SENSOR_TYPE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                Warning_Error_Messages(ucManufacturer_Lora.Name, "VAR_SENSOR_TYPE", false);
                            }
                        }
                        break;
                    // VAR_PASSWORD_SET is the variable monitored after VAR_PASSWORD_CTRL succeeds.
                    // Its success completes the password change.
                    case "VAR_PASSWORD_SET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucManufacturer_Lora.Name, "PASSWORD_SET", false);
                                // Subtracting two back-to-back reads of DateTime.Now gives a span
                                // whose Seconds part is 0 unless the reads are a whole second
                                // apart. In practice this sets AddSecWriting to 0.
                                AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                                // PulsantiManufactorer is called with true only after the password
                                // is set.
                                PulsantiManufactorer(true);
                            }
                        }
                        break;
                    #endregion

                    #region RS485 group
                    // The RS485 cases differ only in their message argument: "Device ID", "Baud
                    // Rate", "Data BIT", "Parity", "Stop Bit" or "Terminal Resistor". All of them
                    // are keyed on ucSettings_Lora.Name.
                    case "VAR_RS485_SLAVE_ADDR":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Device ID", false);
                            }
                        }
                        break;
                    case "VAR_RS485_BAUDRATE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Baud Rate", false);
                            }
                        }
                        break;
                    case "VAR_RS485_DATABITS":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Data BIT", false);
                            }
                        }
                        break;
                    case "VAR_RS485_PARITY":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Parity", false);
                            }
                        }
                        break;
                    case "VAR_RS485_STOPBIT":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Stop Bit", false);
                            }
                        }
                        break;
                    case "VAR_RS485_TERM_EN":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucSettings_Lora.Name, "Terminal Resistor", false);
                                // Of the RS485 cases, only the terminal resistor write sets
                                // this.Enabled to true on success.
                                this.Enabled = true;
                            }
                        }
                        break;
                    #endregion

                    #region Output grup
                    // Each output gets its own write. The message key is ucOutput_Lora.Name with
                    // "1" or "2" appended.
                    case "VARS_FD_SETUP_OUTPUT1_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucOutput_Lora.Name + "1", string.Empty, false);
                            }
                        }
                        break;
                    case "VARS_FD_SETUP_OUTPUT2_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucOutput_Lora.Name + "2", string.Empty, false);
                            }
                        }
                        break;
                    #endregion

                    #region Loop grup
                    // From here through VARS_FD_SETTINGS_WRITE, completion and success are tested
                    // together. A failed request skips SetWriting(false) and leaves the writing
                    // state on.
                    case "VARS_FD_SETUP_LOOP_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted && _tar.Success)
                        {
                            _RetryCounter = 0;
                            SetWriting(false);
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            Warning_Error_Messages(ucLoop_Lora.Name + "1", string.Empty, false);
                        }
                        break;
                    #endregion

                    #region Calibrazione grup
                    // The URT calibration block ends with the fixed "SetCalUrt_Full" key, not one
                    // built from a control name.
                    case "VARS_FD_CAL_URT_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted && _tar.Success)
                        {
                            _RetryCounter = 0;
                            SetWriting(false);
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            Warning_Error_Messages("SetCalUrt_Full", string.Empty, false);
                        }
                        break;

                    case "VARS_FD_CAL_PT100_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted && _tar.Success)
                        {
                            _RetryCounter = 0;
                            SetWriting(false);
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            Warning_Error_Messages("SetCalParams_PT100", string.Empty, false);

                        }
                        break;
                    #endregion

                    #region Reset group - Equicalizzatore
                    // This is the only case that passes true as the third argument of
                    // Warning_Error_Messages, under the key "VARS_FD_SETTINGS_WRITE".
                    case "VARS_FD_SETTINGS_WRITE":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted && _tar.Success)
                        {
                            _RetryCounter = 0;
                            SetWriting(false);
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();

                            Warning_Error_Messages("VARS_FD_SETTINGS_WRITE", string.Empty, true);

                        }
                        break;
                    #endregion

                    #region Tarature
                    // The gain writes for PT100, UR and T only clear the state and show nothing.
                    // Each message waits for the matching offset write.
                    case "VAR_PT100_GAIN":

                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                            }
                        }
                        break;

                    // The PT100 offset shows the "SetCalParams_PT100" message only when ActionNow
                    // is SetCalParams. Any other action finishes silently.
                    case "VAR_PT100_OFFSET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Action.SetCalParams.ToString() gives the enum member name, so
                                // the key here is "SetCalParams" + "_PT100".
                                if (ActionNow == Action.SetCalParams)
                                {
                                    Warning_Error_Messages(Action.SetCalParams.ToString() + "_PT100", string.Empty, false);
                                }
                            }
                        }
                        break;
                    case "VAR_UR_GAIN":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                            }
                        }
                        break;
                    case "VAR_UR_OFFSET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // The UR offset message is shown only when ActionNow is
                                // SetCalUrt_UR, and the key used is that enum member's name.
                                if (ActionNow == Action.SetCalUrt_UR)
                                {
                                    Warning_Error_Messages(Action.SetCalUrt_UR.ToString(), string.Empty, false);
                                }
                            }
                        }
                        break;

                    case "VAR_T_GAIN":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                            }
                        }
                        break;
                    case "VAR_T_OFFSET":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        if (_tar.IsCompleted)
                        {
                            SetWriting(false);
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // ActionNow decides the message after a T offset write. Actions
                                // other than the two listed show nothing.
                                switch (ActionNow)
                                {
                                    case Action.SetCalUrt_T:
                                        Warning_Error_Messages(Action.SetCalUrt_T.ToString(), string.Empty, false);
                                        break;
                                    // A full URT calibration also uses the SetCalUrt_T name as its
                                    // key, so both actions show the same message at this step.
                                    case Action.SetCalUrt_Full:
                                        Warning_Error_Messages(Action.SetCalUrt_T.ToString(), string.Empty, false);
                                        break;
                                }
                            }
                        }
                        break;
                    #endregion

                    #region Manufactorer
                    // The serial number write never calls SetWriting. It only clears monitoring
                    // and shows the message on success.
                    case "VAR_SENSOR_SN":
                        if (_fromNetScan)
                        {

                            if (_tar.Error != null)
                            {
                                if (TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                _RetryCounter++;
                        }

                        // A completed but failed serial number write does nothing here, so the
                        // writing state is left as it was.
                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                Warning_Error_Messages(ucManufacturer_Lora.Name, "VAR_SENSOR_SN", false);
                            }
                        }
                        break;
                        #endregion
                }
            }
            catch { }

        }
    }
}
