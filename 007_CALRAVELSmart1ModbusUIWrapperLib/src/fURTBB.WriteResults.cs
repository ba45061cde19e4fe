/*
 * Handles the outcome of a pending device write for the fURTBB device window. dws_UpdateUI_Vars0
 * takes the name of the variable last written (_writeVariable) and the state of the write result
 * _tar. From these it updates the retry counter, the writing indicator, the monitored variable set
 * in _dws and the messages shown to the user. Writes started from a network scan share a retry
 * step: an error hands _tar to TimeoutRequestWrite, and a pass with no error increments
 * _RetryCounter. On a successful write every branch stops monitoring and empties _dws.Vars, and
 * two branches then restart monitoring on a single follow-up variable.
 */
namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    using System;
    using System.Windows.Forms;
    using CALRAVEL.Nodes;
    using CALRAVEL;
    using CALRAVEL.Nodes.Devices;
    using System.Runtime.CompilerServices;
    using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

    public partial class fURTBB : DeviceWindow2
    {
        /// <summary>
        /// Override of the DeviceWindow2 hook that takes no arguments and works only on shared
        /// fields, so _writeVariable and _tar must be set before it runs. It checks
        /// _tar.IsCompleted itself, so it can be called while the write is still pending; most
        /// branches then only run the retry step and wait for a later call. A name that matches no
        /// case leaves every field as it was.
        /// </summary>
        protected override void dws_UpdateUI_Vars0()
        {
            // The empty catch swallows every exception, so a throw ends the method quietly and
            // leaves any steps already taken in effect.
            try
            {
                // Each case string is the variable name assigned to _writeVariable when a write
                // starts; the match is exact and case-sensitive.
                switch (_writeVariable)
                {
                    // Password-control write. Unlike the other branches, it checks completion
                    // first and runs the net-scan retry step only after a failure. On success it
                    // chains into monitoring VAR_PASSWORD_SET instead of just stopping.
                    case "VAR_PASSWORD_CTRL":
                        // While the write is still pending this branch does nothing at all, not
                        // even the retry step.
                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success)
                            {
                                _RetryCounter = 0;
                                // Monitoring is switched off before the variable set is rebuilt
                                // and switched back on only after the new entry and _initTime are
                                // in place.
                                _dws.MonitorEnabled = false;
                                // After Clear the set holds only the follow-up variable, so the
                                // restarted monitor reads nothing else.
                                _dws.Vars.Clear();
                                if (!_dws.Vars.ContainsKey("VAR_PASSWORD_SET"))
                                    _dws.Vars.Add("VAR_PASSWORD_SET", new MonitoredVar("VAR_PASSWORD_SET", _address, _service));
                                // _initTime is restamped just before monitoring resumes, so it
                                // marks the start of the VAR_PASSWORD_SET monitoring.
                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;
                            }
                            else
                            {
                                // A failure whose error message is exactly this text is handled on
                                // its own path. The user is warned, ActionNow becomes ManufLogin
                                // and the manufacturer login is shown. Writing and monitoring are
                                // both stopped and the variable set is emptied.
                                if (_tar.Error.Message == "PWD Manufactorer Errata")
                                {
                                    MessageBox.Show("Password Manufactorer errata!", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                                    ActionNow = Action.ManufLogin;
                                    this.ShowManuLogin();
                                    this.SetWriting(false);
                                    this._dws.MonitorEnabled = false;
                                    this._dws.Vars.Clear();
                                }
                                else
                                {
                                    // Every other failure gets the retry step, and only for
                                    // net-scan sessions. Outside a net scan the failure is not
                                    // acted on here, and the writing state stays set.
                                    if (_fromNetScan)
                                    {
                                        if (_tar.Error != null)
                                        {
                                            // A true result from TimeoutRequestWrite ends the
                                            // method at once, skipping the break and anything
                                            // after it.
                                            if (this.TimeoutRequestWrite(_tar))
                                                return;
                                        }
                                        else
                                            this._RetryCounter++;
                                    }
                                }
                            }
                        }
                        break;
                    // Here the retry step runs on every call, before completion is known. For a
                    // net-scan write with no error, _RetryCounter grows on each pass until a
                    // success resets it. Example: two pending passes raise it from 0 to 2, and a
                    // successful third pass raises it to 3 and then sets it to 0.
                    case "VAR_LOOP_ENABLED":
                        if (_fromNetScan)
                        {
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;
                        }
                        // Only a completed and successful write acts here; a completed failure
                        // leaves the writing flag and monitoring untouched.
                        if (_tar.IsCompleted && _tar.Success)
                        {
                            _RetryCounter = 0;
                            // The writing indicator is cleared only on success in this branch.
                            this.SetWriting(false);
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            // No ContainsKey check is needed here, because the Clear just before
                            // leaves no existing key for Add to meet.
                            _dws.Vars.Add("VAR_LOOP_ENABLED", new MonitoredVar("VAR_LOOP_ENABLED", _address, _service));
                            // As in the password branch, _initTime is restamped just before
                            // monitoring restarts on the single variable.
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        break;
                    // Sensor type write: _RetryCounter is reset on any completion, whether it
                    // succeeded or not, and SetWriting is never called in this branch.
                    case "VAR_SENSOR_TYPE":
                        if (_fromNetScan)
                        {
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;
                        }
                        if (_tar.IsCompleted)
                        {
                            _RetryCounter = 0;
                            if (_tar.Success == true)
                            {
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // The message is keyed by the manufacturer panel's control name
                                // plus the variable name; a failure shows no message here.
                                this.Warning_Error_Messages(this.ucManufacturer.Name, "VAR_SENSOR_TYPE", false);

                            }

                        }
                        break;

                    // Password set write: SetWriting(false) runs on any completion, while the
                    // counter reset, monitoring stop, message and button update happen only on
                    // success.
                    case "VAR_PASSWORD_SET":

                        // Without braces, the else belongs to the inner if. The counter therefore
                        // rises only for net-scan writes that have no error, and non-net-scan
                        // writes skip the whole step.
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);

                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // The message key is "PASSWORD_SET", without the "VAR_" prefix
                                // used by the case label.
                                this.Warning_Error_Messages(this.ucManufacturer.Name, "PASSWORD_SET", false);
                                AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                                // After a successful password write, the manufacturer buttons are
                                // turned on again via PulsantiManufactorer(true).
                                PulsantiManufactorer(true);
                            }
                        }
                        break;

                    // Serial-settings branches (slave address, baud rate, data bits, parity, stop
                    // bit, terminator) share one shape. The writing flag is cleared on any
                    // completion. On success the counter is reset, monitoring stops, the vars are
                    // cleared and the settings panel gets a message with a readable label.
                    case "VAR_RS485_SLAVE_ADDR":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;

                        // A failed completion clears only the writing flag, leaving monitoring and
                        // the counter as they were.
                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Settings-panel messages pass ucSettings.Name plus a
                                // human-readable label such as "Device ID" rather than the
                                // variable name.
                                this.Warning_Error_Messages(this.ucSettings.Name, "Device ID", false);
                            }
                        }
                        break;
                    // Same shape as the slave-address branch; success reports with the "Baud Rate"
                    // label.
                    case "VAR_RS485_BAUDRATE":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {

                            this.SetWriting(false);

                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucSettings.Name, "Baud Rate", false);
                            }
                        }
                        break;
                    // Same shape; success reports with the "Data BIT" label.
                    case "VAR_RS485_DATABITS":

                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucSettings.Name, "Data BIT", false);
                            }
                        }
                        break;
                    // Same shape; success reports with the "Parity" label.
                    case "VAR_RS485_PARITY":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);

                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucSettings.Name, "Parity", false);
                            }
                        }
                        break;
                    // Same shape; success reports with the "Stop Bit" label.
                    case "VAR_RS485_STOPBIT":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucSettings.Name, "Stop Bit", false);
                            }
                        }
                        break;
                    // Same shape as the other serial settings, with one addition on success.
                    case "VAR_RS485_TERM_EN":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucSettings.Name, "Terminal Resistor", false);
                                // Only this branch sets this.Enabled = true, so a form disabled
                                // elsewhere is re-enabled here only after a successful terminator
                                // write.
                                this.Enabled = true;
                            }
                        }
                        break;

                    // Output and loop block writes key their message by panel name plus channel
                    // number: output 1 passes ucOutput.Name + "1" and an empty label.
                    case "VARS_FD_SETUP_OUTPUT1_WRITE":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            // Output branches clear the writing flag on any completion, as the
                            // serial settings do.
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucOutput.Name + "1", String.Empty, false);
                            }
                        }
                        break;

                    // Same as output 1 but for channel 2, keyed ucOutput.Name + "2".
                    case "VARS_FD_SETUP_OUTPUT2_WRITE":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucOutput.Name + "2", String.Empty, false);
                            }
                        }
                        break;

                    // Loop and calibration block writes clear the writing flag only on success, so
                    // a failed completion leaves the writing state set.
                    case "VARS_FD_SETUP_LOOP1_WRITE":

                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                this.SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Loop 1 reports with ucLoop.Name + "1" and an empty label.
                                this.Warning_Error_Messages(this.ucLoop.Name + "1", String.Empty, false);
                            }
                        }
                        break;

                    // Same as loop 1 but for channel 2, keyed ucLoop.Name + "2".
                    case "VARS_FD_SETUP_LOOP2_WRITE":

                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                this.SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages(this.ucLoop.Name + "2", String.Empty, false);
                            }
                        }
                        break;

                    // Full URT calibration block write; success reports with the fixed key
                    // "SetCalUrt_Full" rather than a control name.
                    case "VARS_FD_CAL_URT_WRITE":

                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;
                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                this.SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // This key is spelled like the Action.SetCalUrt_Full enum name,
                                // which the offset branches below build with ToString().
                                this.Warning_Error_Messages("SetCalUrt_Full", String.Empty, false);
                            }


                        }

                        break;

                    // PT100 calibration block write; success reports with "SetCalParams_PT100",
                    // the same key the PT100 offset branch builds.
                    case "VARS_FD_CAL_PT100_WRITE":

                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                this.SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                this.Warning_Error_Messages("SetCalParams_PT100", String.Empty, false);
                            }
                        }
                        break;

                    // Settings block write; follows the block-write shape with success-only
                    // SetWriting(false).
                    case "VARS_FD_SETTINGS_WRITE":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                this.SetWriting(false);
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // This is the only call in the method that passes true as the
                                // third argument of Warning_Error_Messages.
                                this.Warning_Error_Messages("VARS_FD_SETTINGS_WRITE", String.Empty, true);
                            }
                        }
                        break;

                    // PT100 gain write: it clears state on success but shows no message; only the
                    // matching offset branch below reports.
                    case "VAR_PT100_GAIN":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            // SetWriting(false) runs on any completion here, before the success
                            // check.
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                            }
                        }
                        break;

                    // PT100 offset write: state handling is the same as for the gain, and a
                    // message is shown only for one specific action.
                    case "VAR_PT100_OFFSET":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Reports only when ActionNow is SetCalParams. The key is
                                // ActionNow.ToString() + "_PT100", which gives
                                // "SetCalParams_PT100", the same key as the PT100 block write;
                                // other actions complete silently.
                                if (ActionNow == Action.SetCalParams)
                                    this.Warning_Error_Messages(ActionNow.ToString() + "_PT100", String.Empty, false);
                            }
                        }
                        break;

                    // UR gain write: success clears monitoring and vars but shows no message.
                    case "VAR_UR_GAIN":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                            }
                        }
                        break;

                    // UR offset write: same state handling as the gain, with a message only for
                    // one action.
                    case "VAR_UR_OFFSET":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Reports only when ActionNow is SetCalUrt_UR, using the enum name
                                // itself as the key.
                                if (ActionNow == Action.SetCalUrt_UR)
                                    this.Warning_Error_Messages(ActionNow.ToString(), String.Empty, false);
                            }
                        }
                        break;

                    // T gain write: no message on success.
                    case "VAR_T_GAIN":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;

                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            // Here _RetryCounter is reset on any completion, before the success
                            // check, unlike the UR and PT100 gain branches.
                            _RetryCounter = 0;
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                            }
                        }
                        break;

                    // T offset write: the message depends on the current action.
                    case "VAR_T_OFFSET":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            this.SetWriting(false);
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // Both SetCalUrt_T and SetCalUrt_Full report with the
                                // "SetCalUrt_T" key, so a full calibration reports its T step the
                                // same way a T-only one does. Any other action shows nothing.
                                switch (ActionNow)
                                {
                                    case Action.SetCalUrt_T:
                                        this.Warning_Error_Messages(ActionNow.ToString(), String.Empty, false);
                                        break;
                                    case Action.SetCalUrt_Full:
                                        this.Warning_Error_Messages(Action.SetCalUrt_T.ToString(), String.Empty, false);

                                        break;
                                }
                            }

                        }

                        break;

                    // Sensor serial number write: SetWriting is not called in this branch, so the
                    // writing state is left as it was.
                    case "VAR_SENSOR_SN":
                        if (_fromNetScan)
                            if (_tar.Error != null)
                            {
                                if (this.TimeoutRequestWrite(_tar))
                                    return;
                            }
                            else
                                this._RetryCounter++;

                        if (_tar.IsCompleted)
                        {
                            if (_tar.Success == true)
                            {
                                _RetryCounter = 0;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                                // Success reports with the manufacturer panel name and the
                                // variable name, as the sensor-type branch does.
                                this.Warning_Error_Messages(this.ucManufacturer.Name,  "VAR_SENSOR_SN", false);
                            }

                        }
                        break;
                }
            }
            catch
            {
            }

        }

        /// <summary>
        /// Shows a modal warning that the values were already saved, so nothing needs writing. With
        /// RegistroSingolo true the text is singular ("Valore già salvato.", value already saved);
        /// with the default false it is plural ("Valori già salvati."). Both use the title
        /// "Attenzione!" and block until the user presses OK.
        /// </summary>
        public void ValoriNonCambiati(bool RegistroSingolo = false)
        {
            if (RegistroSingolo)
            {
                MessageBox.Show("Valore già salvato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
            else
            {
                MessageBox.Show("Valori già salvati.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
            }
        }
    }
}
