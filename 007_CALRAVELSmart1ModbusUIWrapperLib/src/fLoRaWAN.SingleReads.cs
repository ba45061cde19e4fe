/*
 * Handles each completed register or register-group read for the device window: it fills the
 * matching panel controls from the service values and decides which read comes next. The monitor
 * callback dispatches only on the key at position 0 of _dws.Vars. Most steps therefore stop the
 * monitor, clear Vars, add the next MonitoredVar, stamp _initTime and restart monitoring, which
 * builds chains such as overview group, unique ID, serial number, address. Shared state steers
 * each case: ActionNow separates plain reads from read-backs after a write, _writeArg and _polling
 * select single or repeating real-time reads, and _fromNetScan with _RetryCounter counts
 * unfinished callbacks. A chain usually ends by closing the update state, re-enabling the form,
 * stopping the monitor and emptying Vars. Write read-backs compare device values with what was
 * written and show a success or error box; VarDiffersFromCheck serves the digital I/O check.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Drawing.Text;
using System.Windows.Forms;
using CALRAVEL.Nodes.Devices;
using ZabutLegacy.Adranon;
using MessageBox = System.Windows.Forms.MessageBox;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    partial class fLoRaWAN : DeviceWindow2
    {
        /// <summary>
        /// Called for each read completion. It handles only the first entry in _dws.Vars, so each
        /// step clears Vars and adds the next register to keep exactly one var in the queue. The
        /// read chain is VAR_HW_UUID, VAR_SENSOR_SN, VAR_RS485_SLAVE_ADDR for the overview, and
        /// VAR_SENSOR_TYPE, VAR_LOOP_ENABLED, VARS_FD_OVERVIEW for the startup sequence.
        /// </summary>
        protected override void dws_UpdateUI_Vars1()
        {
            MonitoredVar varSensorType;

            // Indexing position 0 assumes the caller never enables the monitor with an empty Vars
            // collection.
            KeyValuePair<string, MonitoredVar> firstVar = _dws.Vars[0];

            // Only the key at position 0 is dispatched, so any further entries in Vars never reach
            // this switch. A key with no case falls to default and changes nothing. The monitor
            // keeps its current state and the entry stays queued, so the same key arrives again on
            // the next callback.
            switch (firstVar.Key)
            {
                // The password register gates both the manufacturer login and the calibration
                // writes. What a match leads to depends only on ActionNow, not on which page is
                // visible.
                case "VAR_PASSWORD_SET":
                    // Looking the entry up by name returns the same entry the switch just found at
                    // position 0. Every case below does the same with its own key before testing
                    // ValueIsAcquired and ValueIsValid.
                    MonitoredVar varPwd = _dws.Vars["VAR_PASSWORD_SET"];
                    // Every case repeats this retry block. During a net scan, each callback that
                    // arrives before the value is valid counts one retry. Once _netScanRetry is
                    // reached, TimeoutRequest decides whether to abandon the handler. Successful
                    // reads reset _RetryCounter to 0.
                    if (_fromNetScan)
                    {
                        // Worked example with _netScanRetry at 3: the first three callbacks raise
                        // _RetryCounter from 0 to 1, 2 and 3. The fourth finds 3 >= 3 and hands
                        // over to TimeoutRequest. Outside a net scan the counter is neither tested
                        // nor raised here, so only a valid read can reset it.
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            // When TimeoutRequest returns false the handler goes on to the value
                            // test below, so a read that completes late can still succeed. The
                            // counter is not raised again on this path, so each later callback
                            // asks TimeoutRequest once more until the value arrives or the request
                            // is abandoned.
                            if (TimeoutRequest(varPwd)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            // The count is raised before the value test below. A callback whose
                            // value is already valid is therefore counted first and then reset to
                            // 0 in the same pass.
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }
                    // The value is compared only when no write is pending and the read-back is
                    // both acquired and valid. Otherwise the callback just consumes a retry.
                    if ((_writeArg == null) && (varPwd.ValueIsAcquired) && varPwd.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        // Both sides go through Convert.ToInt32, so leading zeros make no
                        // difference: if the typed text is "0042" and the register holds 42, they
                        // match. Typed text that is not a number makes Convert.ToInt32 throw, and
                        // nothing in this handler catches it.
                        PWD_Manufactorer_Reading = Convert.ToInt32(_service.GetVarProp(_address, "VAR_PASSWORD_SET", "Value"));

                        // Se la password digitata corrisponde a quella del costruttore ==> abilitazione controlli
                        if (PWD_Manufactorer_Reading.Equals(Convert.ToInt32(PWD_Manufactorer_Digit)))
                        {
                            // Reached only on a match. A wrong password falls through with no
                            // message, and this case then leaves the monitor and Vars exactly as
                            // they were.
                            switch (ActionNow)
                            {
                                // The login path clears the manufacturer page and switches the
                                // visible tab and panel. It fills the page from values stored by
                                // earlier reads: SensorType, _SensorSN, LoopEnabled and the
                                // password just read. Then it starts timerUrtBB and clears the
                                // writing state.
                                case Action.ManufLogin:
                                    // LoginOkManufactorer is only ever set here; no case in this
                                    // handler clears it.
                                    LoginOkManufactorer = true;
                           
                                    // Resetta valori precedenti dei campi di UC Manuf
                                    ResettaCampi(ucManufacturer_Lora.Name);
                                    // The accepted password is cleared from the login box, so the
                                    // next login starts with an empty field.
                                    ucManufLogOn_Lora.txtPwdURTBB.Text = string.Empty;

                                    // DoEvents before and after SetUpdating/EnableCtls lets
                                    // pending paint and input messages run while the monitor is
                                    // still active. The same pattern closes most cases below.
                                    System.Windows.Forms.Application.DoEvents();
                                    SetUpdating(false, Types.RealTime);
                                    EnableCtls(true, Types.RealTime);
                                    System.Windows.Forms.Application.DoEvents();
                                    Enabled = true;
                                    // The monitor is stopped and the queue emptied before the tabs
                                    // are rebuilt, so no further callback arrives while the UI is
                                    // switching.
                                    _dws.MonitorEnabled = false;
                                    _dws.Vars.Clear();

                                    // Spegne la pagina di login
                                    selectedTab = 8;
                                    // Tabs is indexed by position. selectedTab moves to 8 to hide
                                    // that tab and then to 5 further down, so the case ends with
                                    // it pointing at the tab that was made visible.
                                    Tabs[selectedTab].Visible = false;
                                    Tabs[5].Enabled = true;

                                    // ManageUserControls is given the basic manufacturer panel
                                    // first. The advanced panel may replace it at the end of this
                                    // case, depending on the tree selection.
                                    ManageUserControls(ucManufacturer_Lora);

                                    Enabled = true;

                                    // Accende pagina abilitazione costruttore
                                    selectedTab = 5;
                                    Tabs[selectedTab].Visible = true;
                                    Tabs[selectedTab].Enabled = true;
                                    // This is the second EnableCtls call in the case, now for
                                    // Types.Manufacturer after the one for Types.RealTime above.
                                    // Both control groups end up enabled.
                                    EnableCtls(true, Types.Manufacturer);

                                    // The output panel is hidden after the panel switch, whatever
                                    // ManageUserControls left visible.
                                    ucOutput_Lora.Visible = false;

                                    // Any sensor type other than "Urt Singola", including "Urt
                                    // Doppia", preselects "PT100" in the combo.
                                    if (SensorType == "Urt Singola") // Singola
                                    {
                                        ucManufacturer_Lora.cbSensorType.SelectedItem = "Urt";
                                    }
                                    else // PT100
                                    {
                                        ucManufacturer_Lora.cbSensorType.SelectedItem = "PT100";
                                    }
                                    // _SensorSN is the serial stored by the plain VAR_SENSOR_SN
                                    // read in the overview chain. The login page shows that stored
                                    // text and does not read the register again.
                                    ucManufacturer_Lora.tbSensorSN.Text = _SensorSN;

                                    // Elimina eventuali spazi da SensorSN
                                    ucManufacturer_Lora.tbSensorSN.Text = ucManufacturer_Lora.tbSensorSN.Text.TrimStart().TrimEnd().Trim();

                                    // previousSensorSN is the fallback the SN write check restores
                                    // on a mismatch. It therefore starts from the trimmed text
                                    // shown in the box, not from the raw stored serial.
                                    previousSensorSN = ucManufacturer_Lora.tbSensorSN.Text;
                                    // Only the exact text "Attiva" ticks the loop box.
                                    // "Disattiva", an empty string or any other text leaves it
                                    // unticked.
                                    ucManufacturer_Lora.chbLoopEnabled.Checked = (LoopEnabled == "Attiva") ? true : false;

                                    // Setting NumericUpDown.Value throws
                                    // ArgumentOutOfRangeException when the password read lies
                                    // outside the control's Minimum and Maximum. The throw would
                                    // leave the timer below not started.
                                    ucManufacturer_Lora.nuUpPwdRegister.Value = PWD_Manufactorer_Reading;

                                    // A new timer is created before it is enabled and started.
                                    // This order must stay.
                                    NewTimer();
                                    timerUrtBB.Enabled = true;
                                    timerUrtBB.Start();

                                    // The writing state is cleared only after the page is filled
                                    // and the timer is running.
                                    SetWriting(false);

                                    // The advanced manufacturer page is shown only when the tree
                                    // selection already points at it. Otherwise the basic
                                    // manufacturer control stays visible.
                                    if (tvMenu.SelectedNode.FullPath == "Configuration\\Manufacturer\\Advanced")
                                        ManageUserControls(ucManufactorerAdv_Lora);
                                    break;

                                // All five calibration actions share one path: a matching password
                                // starts the calibration write for the current sensor type.
                                // Neither the monitor nor Vars is touched here, so the password
                                // entry stays queued while WriteVARS runs.
                                case Action.SetCalParams:
                                case Action.SetCalUrt_UR:
                                case Action.SetCalUrt_T:
                                case Action.SetCalUrt_Full:
                                case Action.SetCalParams_PT100:

                                    // CALIBRAZIONE UNIVERSALE
                                    if (SensorType == "PT100") // PT100
                                    {
                                        WriteVARS("VARS_FD_CAL_PT100_WRITE");
                                    }

                                    // The two tests are separate ifs, but one SensorType text can
                                    // match at most one of them. Any other text starts no write at
                                    // all, for example a raw code the startup sensor-type read
                                    // stored.
                                    if ((SensorType == "Urt Singola") || (SensorType == "Urt Doppia")) // Urt
                                    {
                                        WriteVARS("VARS_FD_CAL_URT_WRITE");
                                    }
                                    break;
                                case Action.CalWizard:
                                case Action.Calibration:
                                    // The calibration controls are re-enabled only if they are
                                    // visible, so a hidden panel stays disabled.
                                    Enabled = true;
                                    if (ucCalURT_Lora.Visible) ucCalURT_Lora.Enabled = true;
                                    if (ucCalPT100_Lora.Visible) ucCalPT100_Lora.Enabled = true;
                                    // The monitor is stopped but Vars is not cleared, so the
                                    // password entry stays queued until another read replaces it.
                                    _dws.MonitorEnabled = false;
                                    SetWriting(false);
                                    break;
                                // A real-time action ends the password case without doing
                                // anything, even on a match.
                                case Action.RealTime:
                                    break;

                            }
                        }
                    }
                    break;
                // VAR_LORA_ACK REGISTER
                case "VAR_LORA_ACK":    // **************************************************************************************
                    // The ACK read is the first step of the advanced radio read. VAR_LORA_RETRIES
                    // follows, and that step fills the page and closes the chain.
                    MonitoredVar varLoRaAck = _dws.Vars["VAR_LORA_ACK"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaAck)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // When the ACK read completes, VAR_LORA_RETRIES is queued next. Its handler
                    // reads both values and fills the advanced radio page.
                    if ((_writeArg == null) && (varLoRaAck.ValueIsAcquired))
                    {

                        // Only ValueIsAcquired is tested, so an acquired but invalid ACK still
                        // moves the chain on. _RetryCounter is not reset here, so during a net
                        // scan its count carries into the retries step.
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // Vars was just cleared, so this ContainsKey check always passes.
                        if (!_dws.Vars.ContainsKey("VAR_LORA_RETRIES"))
                            _dws.Vars.Add("VAR_LORA_RETRIES", new MonitoredVar("VAR_LORA_RETRIES", _address, _service));
                        // _initTime is stamped just before monitoring restarts on the new entry,
                        // the same as at every chain step in this handler.
                        _initTime = DateTime.Now;
                        // Monitoring is switched back on last, after the new entry is in place.
                        // The next callback therefore finds it at position 0.
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VAR_LORA_RETRIES REGISTER
                case "VAR_LORA_RETRIES":    // **************************************************************************************
                    // The retries read is the closing step of the advanced radio read. It also
                    // sets the ACK box, taking that value from the service by name.
                    MonitoredVar varLoRaRetry = _dws.Vars["VAR_LORA_RETRIES"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaRetry)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // As in the ACK step, validity is not tested here and _RetryCounter is never
                    // reset on this path.
                    if ((_writeArg == null) && (varLoRaRetry.ValueIsAcquired))
                    {
                        // Any value other than the exact string "OFF" checks the ACK box.
                        if (_service.GetVarProp(_address, "VAR_LORA_ACK", "Value").ToString() == "OFF")
                        {
                            // The ACK value comes from the service by name, because the ACK entry
                            // was removed from Vars in the previous step.
                            ucLoRaTx_Adv_Lora.cb_LORA_ACK.Checked = false;
                        }
                        else
                        {
                            ucLoRaTx_Adv_Lora.cb_LORA_ACK.Checked = true;
                        }

                        // Retries outside 1..8 are shown as 1. For example, a read of 0 or 12
                        // displays 1. This also keeps the value inside the range the numeric
                        // control is expected to accept.
                        if ((Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_RETRIES", "Value").ToString()) < 1) || (Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_RETRIES", "Value").ToString()) > 8))
                        {
                            ucLoRaTx_Adv_Lora.nudRetries.Value = 1;
                        }
                        else
                        {
                            // Convert.ToInt32 throws FormatException when the register text is not
                            // an integer. The exception leaves the handler before the update state
                            // is closed and the page is re-enabled.
                            ucLoRaTx_Adv_Lora.nudRetries.Value = Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_RETRIES", "Value").ToString());
                        }

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        // With the monitor off and the queue empty, no further callback arrives
                        // until some other code starts a read.
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                    }
                    break;

                // VAR_LORA_RTC REGISTER
                case "VAR_LORA_RTC":    // **************************************************************************************
                    // The device clock read is the last step of the settings chain queued by
                    // VARS_FD_SETTINGS.
                    MonitoredVar varLoRaRTC = _dws.Vars["VAR_LORA_RTC"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaRTC)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // Only ValueIsAcquired is tested, so an invalid clock read still closes the
                    // settings chain and still sets DatiSettingsLoaded. _RetryCounter is not reset
                    // on this path either.
                    if ((_writeArg == null) && (varLoRaRTC.ValueIsAcquired))
                    {
                        // The device clock is the last read in the settings chain that begins at
                        // VARS_FD_SETTINGS. DatiSettingsLoaded is set only here and after a
                        // terminal-resistor write-back.
                        ucSettings_Lora.lbDevTime.Text = _service.GetVarProp(_address, "VAR_LORA_RTC", "Value").ToString();
                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        DatiSettingsLoaded = true;
                    }
                    break;
                // This case has no net-scan retry block and no ValueIsValid test. A read that
                // never completes is not counted toward _netScanRetry, and an acquired but invalid
                // one is still used. On a plain read it is the last step of the transmit chain
                // that starts at VARS_FD_ANALOG_INPUT.
                case "VARS_FD_SAMPLING_TRANSMISSION":    // **************************************************************************************
                    // As the cases around it, the values are taken once the read has completed.
                    if (!_dws.Vars["VARS_FD_SAMPLING_TRANSMISSION"].ValueIsAcquired)
                        break;
                    // Lora_SamplTrans_AfterW marks this read as a write check. It is cleared
                    // first, so a later plain read repopulates the controls instead of checking
                    // them again.
                    if (Lora_SamplTrans_AfterW)
                    {
                        Lora_SamplTrans_AfterW = false;

                        // The check compares the decimal text of the numeric control with the
                        // register text. Both values must match for success. For example, 60 on
                        // the control and "60" from the register match.
                        if (ucLoRaTx_Lora.nudSampTime.Value.ToString() == _service.GetVarProp(_address, "VAR_LORA_SAMPLING_TIME", "Value").ToString())
                        {
                            // Reached only when the sampling time matched. A mismatch in either
                            // value gives the same error box, so the message does not say which
                            // one differed.
                            if (ucLoRaTx_Lora.nudTransTime.Value.ToString() == _service.GetVarProp(_address, "VAR_LORA_TX_TIME", "Value").ToString())
                            {
                                // _RetryCounter is reset only on a fully matching check; an error
                                // leaves its count as it was.
                                _RetryCounter = 0;
                                MessageBox.Show("Scrittura Sampling And Transmission avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore di Scrittura Sampling And Transmission.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else
                        {
                            MessageBox.Show("Errore di Scrittura Sampling And Transmission.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        }
                        // The update state is closed and the monitor stopped whatever the check
                        // result, so the page is usable again after an error box.
                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                    }
                    else
                    {
                        // GetVarProp returns an object. Convert.ToInt32 turns it into an int
                        // separately for each range test and for the assignment, and it throws if
                        // the value is not numeric.
                        var sampTime = _service.GetVarProp(_address, "VAR_LORA_SAMPLING_TIME", "Value");
                        // A sampling time outside 10..65535 is displayed as 10. For example, a
                        // read of 5 shows 10.
                        if ((Convert.ToInt32(sampTime) < 10) || (Convert.ToInt32(sampTime) > 65535))
                        {
                            ucLoRaTx_Lora.nudSampTime.Value = 10;
                        }
                        else
                        {
                            // A value inside the range is shown unchanged, for example a read of
                            // 300 shows 300.
                            ucLoRaTx_Lora.nudSampTime.Value = Convert.ToInt32(sampTime);
                        }

                        var transTime = _service.GetVarProp(_address, "VAR_LORA_TX_TIME", "Value");
                        // Only the lower bound is enforced here. A transmission time below 1 shows
                        // as 1, and any larger value is passed straight to the control.
                        if ((Convert.ToInt32(transTime) < 1))
                        {
                            ucLoRaTx_Lora.nudTransTime.Value = 1;
                        }
                        else
                        {
                            // Any value from 1 up is passed on unchanged: a read of 0 shows 1, and
                            // a read of 120 shows 120.
                            ucLoRaTx_Lora.nudTransTime.Value = Convert.ToInt32(transTime);
                        }

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // DatiLoRaTx is set only on a plain read, not after a write check.
                        DatiLoRaTx = true;
                    }
                    break;

                // VAR_SENSOR_SN REGISTER
                case "VAR_SENSOR_SN":    // *******
                    // The serial number read serves two flows, chosen by ActionNow. In the
                    // overview chain it queues the address read; after an SN write it checks the
                    // written text.
                    MonitoredVar varSensorSN = _dws.Vars["VAR_SENSOR_SN"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varSensorSN)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // This case does not test _writeArg, so it runs for both plain reads and write
                    // checks.
                    if ((varSensorSN.ValueIsAcquired) && varSensorSN.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore

                        // ValueIsInUI is set before the switch, so SerialN below becomes true in
                        // both branches.
                        varSensorSN.ValueIsInUI = true;

                        // Manufactorer means this read follows an SN write. Every other action is
                        // treated as the overview chain, which moves on to the address read.
                        switch (ActionNow)
                        {
                            case Action.Manufactorer:
                                // Example of the trimmed comparison: a read-back of " AB12 "
                                // equals a box text of "AB12". Leading or trailing spaces on
                                // either side never cause an error box.
                                string varSensorSN_Lettura = _service.GetVarProp(_address, "VAR_SENSOR_SN", "Value").ToString();
                                SetWriting(false);

                                // The SN write is checked by comparing trimmed texts. On a
                                // mismatch, the text box goes back to the last confirmed SN.
                                if (varSensorSN_Lettura.TrimStart().TrimEnd().Trim() == ucManufacturer_Lora.tbSensorSN.Text.TrimStart().TrimEnd().Trim())
                                {
                                    MessageBox.Show("Scrittura SENSOR_SN avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                    // On success the read-back is stored untrimmed in
                                    // previousSensorSN, SensorSN and the overview label.
                                    previousSensorSN = varSensorSN_Lettura;
                                    SensorSN = varSensorSN_Lettura;
                                    ucOverView_Lora.lSensorSN_Value.Text = varSensorSN_Lettura;
                                }
                                else
                                {
                                    MessageBox.Show("Errore di Scrittura SENSOR_SN.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                    ucManufacturer_Lora.tbSensorSN.Text = previousSensorSN;
                                }
                                // Both outcomes stop the monitor and empty the queue, so the check
                                // runs once per write.
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // After the check, the action returns to ManufLogin so that later
                                // callbacks are treated as logged-in manufacturer reads.
                                ActionNow = Action.ManufLogin;
                                // The manufacturer buttons are restored on both outcomes, after
                                // ActionNow has returned to ManufLogin.
                                PulsantiManufactorer(true);
                                break;
                            default:
                                // On a plain read, the SN is shown and the device address read is
                                // queued next.
                                ucOverView_Lora.lSensorSN_Value.Text = _service.GetVarProp(_address, "VAR_SENSOR_SN", "Value").ToString() ;
                                // _SensorSN keeps the text just shown, and the manufacturer login
                                // later copies it into the SN box.
                                _SensorSN = ucOverView_Lora.lSensorSN_Value.Text;

                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();

                                // The address read comes next. Its case below ends the overview
                                // chain when the overview page is visible.
                                _dws.Vars.Add("VAR_RS485_SLAVE_ADDR", new MonitoredVar("VAR_RS485_SLAVE_ADDR", _address, _service));
                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;
                                break;
                        }
                    }

                    if (varSensorSN.ValueIsInUI)
                    {
                        // SerialN is only ever set here; no case in this handler clears it.
                        SerialN = true;
                    }
                    break;
                case "VAR_RS485_SLAVE_ADDR":    // *******
                    // The address read is the closing step of the overview chain and also fills
                    // the settings page.
                    MonitoredVar varRS485_SLAVE_ADDR = _dws.Vars["VAR_RS485_SLAVE_ADDR"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varRS485_SLAVE_ADDR)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // Only the overview branch stops the monitor and clears Vars. If only the
                    // settings page is visible, or neither page, the entry stays queued and
                    // monitoring goes on after the values are copied.
                    if ((varRS485_SLAVE_ADDR.ValueIsAcquired) && varRS485_SLAVE_ADDR.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore

                        varRS485_SLAVE_ADDR.ValueIsInUI = true;

                        // The same read serves two pages. The overview gets the address label and
                        // ends the chain, while the settings page gets the numeric field. If both
                        // pages are visible, both are updated.
                        if (ucOverView_Lora.Visible)
                        {
                            ucOverView_Lora.lDeviceID_Value.Text = _service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString();
                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }

                        if (ucSettings_Lora.Visible)
                        {
                            // devID_Settings is raised only while the settings page is visible.
                            devID_Settings = true;
                            // Convert.ToInt32 throws if the register text is not numeric.
                            _DeviceID = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value").ToString());
                            // Setting Value throws ArgumentOutOfRangeException when _DeviceID lies
                            // outside the control's range.
                            ucSettings_Lora.nuUpSetDevID.Value = _DeviceID;
                        }

                        // _model is rebuilt on every valid address read.
                        _model = "Smart1 Modbus "+ varModelTitle;
                    }

                    // deviceID is raised only when the overview page is visible.
                    if ((varRS485_SLAVE_ADDR.ValueIsInUI) && ucOverView_Lora.Visible)
                    {
                        // deviceID is only ever set here; no case in this handler clears it.
                        deviceID = true;
                    }
                    break;

                // VAR_UR_OUT_URT REGISTER
                case "VAR_UR_OUT_URT":
                    // The humidity output read serves the URT calibration wizard and single
                    // real-time reads. While _writeArg is set it also serves the repeating read.
                    MonitoredVar varUrOut = _dws.Vars["VAR_UR_OUT_URT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varUrOut)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // With no pending write, the value is routed by ActionNow. With a pending
                    // write, the value refreshes real time and another read is requested through
                    // ReadIfNotBusy, keeping the loop going.
                    if (_writeArg == null)
                    {
                        // In this plain-read path only the calibration wizard and real-time
                        // actions use the value. Other actions ignore it and leave the monitor
                        // running on the same entry.
                        if ((varUrOut.ValueIsAcquired) && varUrOut.ValueIsValid)
                        {
                            _RetryCounter = 0; //azzera il contatore
                            switch (ActionNow)
                            {
                                case Action.CalWizard:
                                    // The wizard label gets the service text as read, with no
                                    // scaling or formatting.
                                    ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT_URT", "Value").ToString();
                                    break;
                                case Action.RealTime:
                                    AggiornaRealTime();
                                    break;
                            }
                        }
                    }
                    else if (varUrOut.ValueIsAcquired)
                    {
                        if (varUrOut.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            // _RTFaultTimes is reset only on a valid read during the write loop.
                            // An acquired but invalid read still requests another read without
                            // resetting it.
                            _RTFaultTimes = 0;
                            AggiornaRealTime();
                        }
                        varUrOut.ReadIfNotBusy();
                    }
                    break;

                // VAR_RS485_TERM_EN REGISTER
                case "VAR_RS485_TERM_EN":
                    // The terminal resistor read matters only when it checks a terminal-resistor
                    // write; a plain read just marks the entry as shown.
                    MonitoredVar varTermEn = _dws.Vars["VAR_RS485_TERM_EN"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varTermEn)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varTermEn.ValueIsAcquired) && varTermEn.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varTermEn.ValueIsInUI = true;

                        // Only a write of the terminal resistor triggers a check. A plain read of
                        // this register updates nothing.
                        if (ActionNow == Action.SettingsWritingTermRes)
                        {
                            // ActionNow returns to Settings before the check, so a later callback
                            // for the same entry skips it.
                            ActionNow = Action.Settings;
                            // _TerminalResistor is the same field VARS_FD_SETTINGS fills. Both
                            // places treat any value above 0 as on, so their checkbox states
                            // agree.
                            _TerminalResistor = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_TERM_EN", "Value").ToString());
                            // Any value above 0 counts as enabled. For example, 1 or 2 both mean
                            // checked.
                            bool termResReading = _TerminalResistor > 0;
                            if (termResReading == ucSettings_Lora.chbTerminalResistor.Checked)
                            {
                                MessageBox.Show("Scrittura RS485_TERM_EN avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                // chbTerminalResistorChecked takes the confirmed state on both
                                // outcomes: the read-back on success, the reset checkbox on error.
                                chbTerminalResistorChecked = termResReading;
                            }
                            else
                            {
                                MessageBox.Show("Errore di Scrittura RS485_TERM_EN.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                // On a mismatch, the checkbox is reset to the device state so the
                                // UI never shows a value the device rejected.
                                ucSettings_Lora.chbTerminalResistor.Checked = _TerminalResistor > 0;
                                chbTerminalResistorChecked = ucSettings_Lora.chbTerminalResistor.Checked;
                            }
                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            // DatiSettingsLoaded is raised after this check even though only this
                            // one register was read.
                            DatiSettingsLoaded = true;
                        }
                    }
                    break;

                // VAR_DP_OUT_URT REGISTER
                case "VAR_DP_OUT_URT":
                    // The dew point read serves the overview, the URT calibration wizard and
                    // real-time reads, in that order of precedence.
                    MonitoredVar varDpOut = _dws.Vars["VAR_DP_OUT_URT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varDpOut)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((_writeArg == null) && (varDpOut.ValueIsAcquired) && varDpOut.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        // With the overview visible, this read only closes the update state. The
                        // value is not shown there.
                        if (ucOverView_Lora.Visible)
                        {
                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }
                        else
                        {
                            // Outside the overview the value goes to the URT wizard label or to
                            // the real-time refresh. Neither branch stops the monitor or clears
                            // Vars.
                            switch (ActionNow)
                            {
                                case Action.CalWizard:
                                    // Dew point shares lbUrtReadingValue with the humidity and
                                    // temperature reads, so the label shows whichever of them
                                    // arrived last.
                                    ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = _service.GetVarProp(_address, "VAR_DP_OUT_URT", "Value").ToString();
                                    break;
                                case Action.RealTime:
                                    AggiornaRealTime();
                                    break;
                            }
                        }
                    }
                    break;

                // VAR_PT100_OUT_RTD REGISTER
                case "VAR_PT100_OUT_RTD":
                    // The PT100 temperature read splits on _writeArg like the humidity read:
                    // routing by ActionNow when it is null, a repeating read otherwise.
                    MonitoredVar varPt100Out = _dws.Vars["VAR_PT100_OUT_RTD"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varPt100Out)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if (_writeArg == null)
                    {
                        if ((varPt100Out.ValueIsAcquired) && varPt100Out.ValueIsValid)
                        {
                            _RetryCounter = 0; //azzera il contatore
                            // With the overview visible the temperature is not displayed; the read
                            // only closes the update state.
                            if (ucOverView_Lora.Visible)
                            {
                                System.Windows.Forms.Application.DoEvents();
                                SetUpdating(false, Types.Overview);
                                EnableCtls(true, Types.Overview);
                                System.Windows.Forms.Application.DoEvents();
                                Enabled = true;
                                _dws.MonitorEnabled = false;
                                _dws.Vars.Clear();
                            }
                            else
                            {
                                switch (ActionNow)
                                {
                                    case Action.CalWizard:
                                        // The PT100 wizard has its own label, lbTempReadingValue,
                                        // separate from the URT wizard label.
                                        ucCalWIZ_PT100_Lora.lbTempReadingValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT_RTD", "Value").ToString();
                                        break;
                                    case Action.RealTime:
                                        // In real-time mode, the PT100 and T reads end the update
                                        // state, but Vars is not cleared. The var stays queued for
                                        // the next cycle.
                                        AggiornaRealTime();
                                        System.Windows.Forms.Application.DoEvents();
                                        SetUpdating(false, Types.RealTime);
                                        EnableCtls(true, Types.RealTime);
                                        System.Windows.Forms.Application.DoEvents();
                                        Enabled = true;
                                        _dws.MonitorEnabled = false;
                                        break;
                                }
                            }
                        }
                    }
                    else if (varPt100Out.ValueIsAcquired)
                    {
                        // dws_UpdateUI_Vars2 handles the same key with the same polling logic: it
                        // resets both counters on a valid value and calls ReadIfNotBusy either
                        // way.
                        if (varPt100Out.ValueIsValid)
                        {
                            _RetryCounter = 0;
                            _RTFaultTimes = 0;
                            AggiornaRealTime();
                        }
                        varPt100Out.ReadIfNotBusy();
                    }
                    break;

                // VAR_T_OUT_URT REGISTER
                case "VAR_T_OUT_URT":
                    // The URT temperature read serves the calibration wizard and real-time reads.
                    MonitoredVar varTOut = _dws.Vars["VAR_T_OUT_URT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varTOut)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((_writeArg == null) && (varTOut.ValueIsAcquired) && varTOut.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        // Unlike the humidity, dew-point and PT100 cases, this one does not check
                        // whether the overview is visible. It has no repeating path for a non-null
                        // _writeArg, so such a read changes nothing.
                        switch (ActionNow)
                        {
                            case Action.CalWizard:
                                // The temperature also lands in lbUrtReadingValue, the same label
                                // as humidity and dew point.
                                ucCalWIZ_Urt_Lora.lbUrtReadingValue.Text = _service.GetVarProp(_address, "VAR_T_OUT_URT", "Value").ToString();
                                break;
                            case Action.RealTime:
                                AggiornaRealTime();
                                System.Windows.Forms.Application.DoEvents();
                                SetUpdating(false, Types.RealTime);
                                EnableCtls(true, Types.RealTime);
                                System.Windows.Forms.Application.DoEvents();
                                Enabled = true;
                                _dws.MonitorEnabled = false;
                                break;
                        }
                    }
                    break;

                // VAR_SENSOR_TYPE REGISTER
                case "VAR_SENSOR_TYPE":
                    // varSensorType is declared at method level. No other case uses it.
                    varSensorType = _dws.Vars["VAR_SENSOR_TYPE"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varSensorType)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varSensorType.ValueIsAcquired) && varSensorType.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varSensorType.ValueIsInUI = true;

                        // SensorType holds the raw register text from here on. The readable names
                        // are set only in the Manufactorer branch. Other code compares against
                        // "Urt Singola" and "PT100", so it will not match a raw "0" or "2" left
                        // here.
                        _SensorType = _service.GetVarProp(_address, "VAR_SENSOR_TYPE", "Value").ToString();
                        SensorType = _SensorType;

                        // Code "1" has no case here, so previousSensorType keeps the raw "1".
                        switch (SensorType)
                        {
                            case "0":
                                previousSensorType = "Urt Singola";
                                break;
                            case "2":
                                previousSensorType = "PT100";
                                break;
                            default:
                                previousSensorType = SensorType;
                                break;
                        }

                        // Manufactorer marks a read-back after a sensor-type write. Any other
                        // action belongs to the startup chain, which queues VAR_LOOP_ENABLED next.
                        if (ActionNow == Action.Manufactorer)
                        {
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();

                            // Codes 0, 1 and 2 become the readable names used elsewhere in the
                            // window; any other code stays as raw text.
                            switch (SensorType)
                            {
                                case "0":
                                    SensorType = "Urt Singola";
                                    break;
                                case "1":
                                    SensorType = "Urt Doppia";
                                    break;
                                case "2":
                                    SensorType = "PT100";
                                    break;
                            }

                            string sensorTypeItem = null;
                            // The combo offers only "Urt" and "PT100", so "Urt Doppia" is checked
                            // against "PT100".
                            if (SensorType == "Urt Singola")
                            {
                                sensorTypeItem = "Urt";
                            }
                            else
                            {
                                sensorTypeItem = "PT100";
                            }

                            // The combo's Text, as the user sees it, is compared with the item
                            // mapped from the read-back.
                            if (sensorTypeItem == ucManufacturer_Lora.cbSensorType.Text)
                            {
                                // DatiSetupLoaded is cleared so the setup pages reload for the new
                                // sensor type.
                                DatiSetupLoaded = false;
                                MessageBox.Show("Scrittura SENSOR_TYPE avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                                // SensorTypeManu and previousSensorType take the readable name
                                // only on this success path.
                                SensorTypeManu = SensorType;
                                previousSensorType = SensorType;
                                System.Windows.Forms.Application.DoEvents();
                                // On success ViewManuLogin is called, and focus is then moved to
                                // the login password box below.
                                ViewManuLogin();
                                System.Windows.Forms.Application.DoEvents();
                                Enabled = true;
                                PulsantiManufactorer(true);
                                // SendKeys.Send throws when there is no active window to receive
                                // keys. The empty catch lets the success path finish anyway.
                                try
                                {
                                    System.Windows.Forms.Application.DoEvents();
                                    // SendKeys.Send queues a Tab keystroke to the active window.
                                    // The DoEvents after it lets the keystroke be processed before
                                    // Focus is called.
                                    SendKeys.Send("{TAB}");
                                    System.Windows.Forms.Application.DoEvents();
                                    ucManufLogOn_Lora.txtPwdURTBB.Focus();
                                }
                                catch
                                {
                                }
                            }
                            else
                            {
                                MessageBox.Show("Errore di Scrittura SENSOR_TYPE.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                // The combo is reset to previousSensorType, which may be a
                                // readable name or a raw code, as set above.
                                ucManufacturer_Lora.cbSensorType.Text = previousSensorType;
                                AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                                Enabled = true;
                                // The failure path returns ActionNow to ManufLogin and clears the
                                // writing state. The success path leaves ActionNow at
                                // Manufactorer.
                                ActionNow = Action.ManufLogin;
                                PulsantiManufactorer(true);
                                SetWriting(false);
                            }
                        }
                        else
                        {
                            // On the startup path the loop-enabled state is read next, then the
                            // overview group.
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            _dws.Vars.Add("VAR_LOOP_ENABLED", new MonitoredVar("VAR_LOOP_ENABLED", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                    }
                    break;

                // VAR_LOOP_ENABLED REGISTER
                case "VAR_LOOP_ENABLED":
                    // After a loop write, the loop-enabled read only syncs the manufacturer
                    // checkbox. During startup it stores the state and queues the overview group.
                    MonitoredVar varLoopEnabled = _dws.Vars["VAR_LOOP_ENABLED"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoopEnabled)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // This case tests Value against null instead of ValueIsValid.
                    if ((varLoopEnabled.ValueIsAcquired) && (varLoopEnabled.Value != null))
                    {
                        _RetryCounter = 0; //azzera il contatore

                        // In the Manufactorer branch, the read-back only syncs the loop checkbox
                        // and returns to ManufLogin. No success or failure check is made here.
                        if (ActionNow == Action.Manufactorer)
                        {
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            varLoopEnabled.ValueIsInUI = true;
                            // The raw text goes to both _LoopEnabled and LoopEnabled. LoopEnabled
                            // decides which real-time panel and timer the window uses.
                            _LoopEnabled = _service.GetVarProp(_address, "VAR_LOOP_ENABLED", "Value").ToString();
                            LoopEnabled = _LoopEnabled;
                            DatiSetupLoaded = false;
                            // Only the exact text "Attiva" counts as enabled. Any other text,
                            // including an unexpected one, counts as disabled.
                            if (_LoopEnabled == "Attiva")
                            {
                                ucManufacturer_Lora.chbLoopEnabled.Checked = true;
                                bool_chbLoopEnabled = true;
                            }
                            else
                            {
                                ucManufacturer_Lora.chbLoopEnabled.Checked = false;
                                bool_chbLoopEnabled = false;
                            }
                            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                            Enabled = true;
                            Warning_Error_Messages(ucManufacturer_Lora.Name, "LOOP_ENABLED", false);
                            ActionNow = Action.ManufLogin;
                            PulsantiManufactorer(true);
                        }
                        else
                        {
                            varLoopEnabled.ValueIsInUI = true;
                            // In the startup branch only _LoopEnabled and bool_chbLoopEnabled are
                            // set; LoopEnabled itself is not changed here.
                            _LoopEnabled = _service.GetVarProp(_address, "VAR_LOOP_ENABLED", "Value").ToString();
                            if (_LoopEnabled == "Attiva")
                            {
                                bool_chbLoopEnabled = true;
                            }
                            else
                            {
                                bool_chbLoopEnabled = false;
                            }
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            // Outside manufacturer mode, the startup chain continues with the
                            // overview block.
                            _dws.Vars.Add("VARS_FD_OVERVIEW", new MonitoredVar("VARS_FD_OVERVIEW", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                    }
                    break;

                // VARS_FD_OVERVIEW REGISTER
                case "VARS_FD_OVERVIEW":
                    // The overview group read fills the model and the firmware and hardware
                    // revisions. The unique ID, serial number and address follow in turn.
                    MonitoredVar varOverview = _dws.Vars["VARS_FD_OVERVIEW"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varOverview)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varOverview.ValueIsAcquired) && varOverview.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varOverview.ValueIsInUI = true;

                        string revision = string.Empty;
                        // The model and both revisions are taken from the service by name once the
                        // group read is valid. None of them has its own MonitoredVar.
                        ucOverView_Lora.lModuloNameValue.Text = _service.GetVarProp(_address, "VAR_HW_MODEL", "Value").ToString();

                        revision = _service.GetVarProp(_address, "VAR_FW_REVISION", "Value").ToString();
                        // The raw text is shown first and replaced only when the trimmed length is
                        // 3 or 4, so "12" stays "12".
                        ucOverView_Lora.lFirmwareRevisionValue.Text = revision;
                        // Revisions are formatted as dotted numbers. Three digits "123" become
                        // "01.23", and four digits "1234" become "12.34". Other lengths are shown
                        // as read. The length test uses the trimmed text, but Substring works on
                        // the raw text.
                        if (revision.Trim().Length == 3)
                        {
                            ucOverView_Lora.lFirmwareRevisionValue.Text = "0" + revision.Substring(0, 1) + "." + revision.Substring(1);
                        }
                        if (revision.Trim().Length == 4)
                        {
                            ucOverView_Lora.lFirmwareRevisionValue.Text = revision.Substring(0, 2) + "." + revision.Substring(2);
                        }

                        // The hardware revision uses the same formatting, for example "205" shows
                        // "02.05".
                        revision = _service.GetVarProp(_address, "VAR_HW_REVISION", "Value").ToString();
                        ucOverView_Lora.lHardwareRevisionValue.Text = revision;
                        if (revision.Trim().Length == 3)
                        {
                            ucOverView_Lora.lHardwareRevisionValue.Text = "0" + revision.Substring(0, 1) + "." + revision.Substring(1);
                        }
                        if (revision.Trim().Length == 4)
                        {
                            ucOverView_Lora.lHardwareRevisionValue.Text = revision.Substring(0, 2) + "." + revision.Substring(2);
                        }

                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // The next read is queued before the warning check. The check below uses
                        // only values already read, so this order is harmless.
                        _dws.Vars.Add("VAR_HW_UUID", new MonitoredVar("VAR_HW_UUID", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;

                        // Segnala incongruenza tra tipo sensore e modulo
                        ucOverView_Lora.pbWarning.Visible = false;
                        // String.Contains compares ordinally and case-sensitively, so the model
                        // text must contain RTD-BB in upper case to raise the warning.
                        if ((SensorType == "Urt Singola") && ucOverView_Lora.lModuloNameValue.Text.Contains("RTD-BB"))
                        {
                            ucOverView_Lora.pbWarning.Visible = true;
                        }
                        // A raw code or "Urt Doppia" in SensorType raises no warning.
                        if ((SensorType == "PT100") && ucOverView_Lora.lModuloNameValue.Text.Contains("URT-BB"))
                        {
                            ucOverView_Lora.pbWarning.Visible = true;
                        }
                    }
                    break;

                // VARS_LORA_INFORMATION REGISTER
                case "VARS_LORA_INFORMATION":
                    // The advanced overview is one group read. Every value is then taken from the
                    // service by name, and the chain ends here.
                    MonitoredVar varLoRaInfo = _dws.Vars["VARS_LORA_INFORMATION"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaInfo)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoRaInfo.ValueIsAcquired) && varLoRaInfo.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoRaInfo.ValueIsInUI = true;

                        ucOvervAdvSet_Lora.lFirmwareRevValue.Text = _service.GetVarProp(_address, "VARS_LORA_FW_REVISION", "Value").ToString();
                        ucOvervAdvSet_Lora.lDevEUIValue.Text = _service.GetVarProp(_address, "VARS_LORA_DEVEUI", "Value").ToString();
                        ucOvervAdvSet_Lora.lAppEUIValue.Text = _service.GetVarProp(_address, "VARS_LORA_APPEUI", "Value").ToString();
                        ucOvervAdvSet_Lora.lNetworkID_Value.Text = _service.GetVarProp(_address, "VARS_LORA_NET_ID", "Value").ToString();
                        ucOvervAdvSet_Lora.lDeviceStateValue.Text = _service.GetVarProp(_address, "VARS_LORA_DEV_STATUS", "Value").ToString();
                        ucOvervAdvSet_Lora.lExecutionStatusValue.Text = _service.GetVarProp(_address, "VARS_LORA_EXEC_STATUS", "Value").ToString();

                        // RSSI con segno
                        try
                        {
                            // RSSI arrives as an unsigned 16-bit word and is reinterpreted as
                            // signed. For example, 65446 becomes -90. If parsing fails, the catch
                            // shows the raw text instead.
                            short rssi = (short)Convert.ToUInt16(_service.GetVarProp(_address, "VARS_LORA_RSSI", "Value").ToString());
                            ucOvervAdvSet_Lora.lRSSI_Value.Text = rssi.ToString();
                        }
                        catch
                        {
                            // Convert.ToUInt16 throws on text that is not a number or lies outside
                            // 0..65535. Such a value is shown here as plain text.
                            ucOvervAdvSet_Lora.lRSSI_Value.Text = _service.GetVarProp(_address, "VARS_LORA_RSSI", "Value").ToString();
                        }

                        // This ends the update state without calling EnableCtls. Only this panel
                        // is re-enabled.
                        SetUpdating(false, Types.RealTime);
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // Only the advanced panel is re-enabled; the form's own Enabled state is
                        // not changed here.
                        ucOvervAdvSet_Lora.Enabled = true;
                    }
                    break;

                // VAR_HW_UUID REGISTER
                case "VAR_HW_UUID":
                    // The unique ID read is queued after the overview group and moves the chain on
                    // to the serial number.
                    MonitoredVar varHwUuid = _dws.Vars["VAR_HW_UUID"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varHwUuid)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varHwUuid.ValueIsAcquired) && varHwUuid.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varHwUuid.ValueIsInUI = true;

                        // The unique ID is shown as the service text, unformatted.
                        ucOverView_Lora.lUniqueID_Value.Text = _service.GetVarProp(_address, "VAR_HW_UUID", "Value").ToString();
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();

                        // SetUpdating(true) keeps the overview in the updating state while the SN
                        // and address reads follow.
                        SetUpdating(true, Types.RealTime);
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // The serial number is read next, then the address, which ends the
                        // overview chain when that page is visible.
                        _dws.Vars.Add("VAR_SENSOR_SN", new MonitoredVar("VAR_SENSOR_SN", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VARS_FD_REALTIME1 REGISTER
                case "VARS_FD_REALTIME1":
                    // The real-time group read fills the panel for the current SensorType and
                    // LoopEnabled. It then branches to the output or loop reads, or loops or ends.
                    MonitoredVar varRealTime1 = _dws.Vars["VARS_FD_REALTIME1"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varRealTime1)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    // An invalid or pending read changes nothing. The monitor keeps running on the
                    // same entry, and the next callback tests it again.
                    if ((varRealTime1.ValueIsAcquired) && varRealTime1.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varRealTime1.ValueIsInUI = true;

                        // The real-time layout depends on SensorType and LoopEnabled. LoopEnabled1
                        // is the control for the loop-enabled layout and LoopEnabled0 for the
                        // loop-disabled one. A PT100 hides the humidity and dew-point fields on
                        // both.
                        if (SensorType == "Urt Singola")
                        {
                            if (LoopEnabled == "Attiva")
                            {
                                // Visibility is set here on the loop-enabled panel only. For a
                                // non-PT100 sensor, the block further down sets the labels on both
                                // panels.
                                ucRealTime_Lora_LoopEnabled1.lURValue.Visible = true;
                                ucRealTime_Lora_LoopEnabled1.lTempValue.Visible = true;
                                ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Visible = true;
                                ucRealTime_Lora_LoopEnabled1.lURValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lTempValue.Text = _service.GetVarProp(_address, "VAR_T_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Text = _service.GetVarProp(_address, "VAR_DP_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lDI1StatusValue.Text = _service.GetVarProp(_address, "VAR_DI1_ST_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lDI2StatusValue.Text = _service.GetVarProp(_address, "VAR_DI2_ST_URT", "Value").ToString();
                            }
                            else
                            {
                                ucRealTime_Lora_LoopEnabled0.lTempValue.Text = _service.GetVarProp(_address, "VAR_T_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lURValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lDewPoint_Value.Text = _service.GetVarProp(_address, "VAR_DP_OUT_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lDI1StatusValue.Text = _service.GetVarProp(_address, "VAR_DI1_ST_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lDI2StatusValue.Text = _service.GetVarProp(_address, "VAR_DI2_ST_URT", "Value").ToString();
                            }
                        }

                        // This is a separate if, not else-if. For "Urt Singola", the else branch
                        // below runs and makes the humidity fields visible again.
                        if (SensorType == "PT100")
                        {
                            if (LoopEnabled == "Attiva")
                            {
                                // lbLoopScaledUM is shown for a PT100 with the loop enabled and
                                // hidden for a PT100 without it. Other sensor types leave it as it
                                // was.
                                ucRealTime_Lora_LoopEnabled1.lbLoopScaledUM.Visible = true;
                                ucRealTime_Lora_LoopEnabled1.lURValue.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lTempValue.Visible = true;
                                ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lTempValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT_RTD", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lDI1StatusValue.Text = _service.GetVarProp(_address, "VAR_DI1_ST_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lDI2StatusValue.Text = _service.GetVarProp(_address, "VAR_DI2_ST_URT", "Value").ToString();
                            }
                            else
                            {
                                // Both panels' humidity and dew-point labels are hidden here. The
                                // loop-enabled branch above hides only the two value labels on its
                                // own panel.
                                ucRealTime_Lora_LoopEnabled1.lbLoopScaledUM.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lUR.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lURValue.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lDewPoint.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lDewPoint_Value.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lUmDewPoint.Visible = false;
                                ucRealTime_Lora_LoopEnabled0.lTempValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT_RTD", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled1.lUR.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lURValue.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lDewPoint.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Visible = false;
                                ucRealTime_Lora_LoopEnabled1.lUmDewPoint.Visible = false;
                                // The temperature text is assigned twice with the same register
                                // value.
                                ucRealTime_Lora_LoopEnabled0.lTempValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT_RTD", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lDI1StatusValue.Text = _service.GetVarProp(_address, "VAR_DI1_ST_URT", "Value").ToString();
                                ucRealTime_Lora_LoopEnabled0.lDI2StatusValue.Text = _service.GetVarProp(_address, "VAR_DI2_ST_URT", "Value").ToString();
                            }
                        }
                        else
                        {
                            // Any SensorType other than PT100, raw codes included, restores all
                            // humidity and dew-point labels on both panels.
                            ucRealTime_Lora_LoopEnabled0.lUR.Visible = true;
                            ucRealTime_Lora_LoopEnabled0.lURValue.Visible = true;
                            ucRealTime_Lora_LoopEnabled0.lDewPoint.Visible = true;
                            ucRealTime_Lora_LoopEnabled0.lDewPoint_Value.Visible = true;
                            ucRealTime_Lora_LoopEnabled0.lUmDewPoint.Visible = true;
                            ucRealTime_Lora_LoopEnabled1.lUR.Visible = true;
                            ucRealTime_Lora_LoopEnabled1.lURValue.Visible = true;
                            ucRealTime_Lora_LoopEnabled1.lDewPoint.Visible = true;
                            ucRealTime_Lora_LoopEnabled1.lDewPoint_Value.Visible = true;
                            ucRealTime_Lora_LoopEnabled1.lUmDewPoint.Visible = true;
                        }

                        // After REALTIME1, the chain branches. "Disattiva" goes to REALTIME2 for
                        // the outputs, and "Attiva" goes to LOOP_TYPE and then LOOP1_MA. Any other
                        // value either restarts REALTIME1 while polling or ends.
                        if (LoopEnabled == "Disattiva")
                        {
                            // The DO type labels are filled by REALTIME2, so on the first pass
                            // these checks see the labels' initial text.
                            if (ucRealTime_Lora_LoopEnabled0.lDo1TypeValue.Text == "DISABLED")
                            {
                                ucRealTime_Lora_LoopEnabled0.lDo1StatusValue.Text = " - ";
                            }
                            else
                            {
                                ucRealTime_Lora_LoopEnabled0.lDo1StatusValue.Text = _service.GetVarProp(_address, "VAR_DO1_ST_RTD", "Value").ToString();
                            }

                            if (ucRealTime_Lora_LoopEnabled0.lDo2TypeValue.Text == "DISABLED")
                            {
                                ucRealTime_Lora_LoopEnabled0.lDo2StatusValue.Text = " - ";
                            }
                            else
                            {
                                ucRealTime_Lora_LoopEnabled0.lDo2StatusValue.Text = _service.GetVarProp(_address, "VAR_DO2_ST_RTD", "Value").ToString();
                            }

                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            // REALTIME2 refreshes the DO type labels, which the next REALTIME1
                            // pass uses in the DISABLED tests above.
                            _dws.Vars.Add("VARS_FD_REALTIME2", new MonitoredVar("VARS_FD_REALTIME2", _address, _service));
                            // While polling, the form stays enabled across the repeating chain.
                            // Without polling, it is disabled until the chain closes.
                            if (_polling)
                            {
                                Enabled = true;
                            }
                            else
                            {
                                Enabled = false;
                            }
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        else if (LoopEnabled == "Attiva")
                        {
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            // The loop chain runs LOOP_TYPE, then LOOP1_MA, which either returns
                            // to REALTIME1 while polling or ends the cycle.
                            _dws.Vars.Add("VAR_LOOP_TYPE", new MonitoredVar("VAR_LOOP_TYPE", _address, _service));
                            if (_polling)
                            {
                                Enabled = true;
                            }
                            else
                            {
                                Enabled = false;
                            }
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        else if (_polling)
                        {
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        else
                        {
                            Enabled = false;
                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }
                    }
                    break;

                // VARS_FD_REALTIME2 REGISTER
                case "VARS_FD_REALTIME2":
                    // The output group read is queued after REALTIME1 when the loop is Disattiva.
                    MonitoredVar varRealTime2 = _dws.Vars["VARS_FD_REALTIME2"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varRealTime2)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varRealTime2.ValueIsAcquired) && varRealTime2.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varRealTime2.ValueIsInUI = true;

                        // The type labels are filled only on the loop-disabled panel; nothing on
                        // the loop-enabled panel changes here.
                        ucRealTime_Lora_LoopEnabled0.lDo1TypeValue.Text = _service.GetVarProp(_address, "VAR_DO1_TYPE", "Value").ToString();
                        ucRealTime_Lora_LoopEnabled0.lDo2TypeValue.Text = _service.GetVarProp(_address, "VAR_DO2_TYPE", "Value").ToString();
                        // The status is blanked only for DISABLED. For other types it keeps the
                        // text set during the REALTIME1 step.
                        if (ucRealTime_Lora_LoopEnabled0.lDo1TypeValue.Text == "DISABLED")
                        {
                            ucRealTime_Lora_LoopEnabled0.lDo1StatusValue.Text = " - ";
                        }
                        if (ucRealTime_Lora_LoopEnabled0.lDo2TypeValue.Text == "DISABLED")
                        {
                            ucRealTime_Lora_LoopEnabled0.lDo2StatusValue.Text = " - ";
                        }

                        // The update state is closed on every pass, including each polling cycle.
                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();

                        // While polling, the read loops back to REALTIME1. Otherwise the cycle
                        // ends here.
                        if (_polling)
                        {
                            // Polling queues REALTIME1 again without setting Enabled here; the
                            // REALTIME1 step already set it to true while polling.
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        else
                        {
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }
                    }
                    break;

                // VAR_LOOP_TYPE REGISTER
                case "VAR_LOOP_TYPE":
                    // The loop type read is the first loop step after REALTIME1 when the loop is
                    // Attiva.
                    MonitoredVar varLoopType = _dws.Vars["VAR_LOOP_TYPE"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoopType)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoopType.ValueIsAcquired) && varLoopType.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoopType.ValueIsInUI = true;

                        // The loop type text is kept on the label. The LOOP1_MA step then tests
                        // that label to decide whether to blank the mA value.
                        ucRealTime_Lora_LoopEnabled1.lLoopTypeValue.Text = _service.GetVarProp(_address, "VAR_LOOP_TYPE", "Value").ToString();
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        _dws.Vars.Add("VAR_LOOP1_MA", new MonitoredVar("VAR_LOOP1_MA", _address, _service));
                        if (_polling)
                        {
                            Enabled = true;
                        }
                        else
                        {
                            Enabled = false;
                        }
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VAR_LOOP1_MA REGISTER
                case "VAR_LOOP1_MA":
                    // The loop current read is the last loop step of a real-time cycle.
                    MonitoredVar varLoop1mA = _dws.Vars["VAR_LOOP1_MA"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoop1mA)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoop1mA.ValueIsAcquired) && varLoop1mA.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoop1mA.ValueIsInUI = true;

                        // A DISABLED loop shows " - " instead of the mA value.
                        if (ucRealTime_Lora_LoopEnabled1.lLoopTypeValue.Text == "DISABLED")
                        {
                            ucRealTime_Lora_LoopEnabled1.lLoopScaledValue.Text = " - ";
                        }
                        else
                        {
                            // The mA value is shown as the service text, with no scaling.
                            ucRealTime_Lora_LoopEnabled1.lLoopScaledValue.Text = _service.GetVarProp(_address, "VAR_LOOP1_MA", "Value").ToString();
                        }

                        if (_polling)
                        {
                            // Polling goes straight back to REALTIME1, and the update state is not
                            // closed on this path.
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                        else
                        {
                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }
                    }
                    break;

                // VARS_FD_SETTINGS REGISTER
                case "VARS_FD_SETTINGS":
                    // The settings group read covers the RS485 parameters and the terminal
                    // resistor; the device clock read is queued after it.
                    MonitoredVar varSettings = _dws.Vars["VARS_FD_SETTINGS"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varSettings)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varSettings.ValueIsAcquired) && varSettings.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varSettings.ValueIsInUI = true;

                        // Settings are mirrored into backing fields such as _DeviceID and
                        // _BaudRate, taken from the controls after assignment.
                        ucSettings_Lora.nuUpSetDevID.Value = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_SLAVE_ADDR", "Value"));
                        // _DeviceID is parsed back from the control, so it holds the value the
                        // control accepted.
                        _DeviceID = int.Parse(ucSettings_Lora.nuUpSetDevID.Value.ToString());

                        // SelectedItem is set from the service text. The combo items must be the
                        // same strings the service returns, or the selection does not change.
                        ucSettings_Lora.cbBuadrate.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_BAUDRATE", "Value").ToString();
                        // If the device text is not one of the combo items, SelectedItem stays
                        // unchanged. The cast and int.Parse then use the previous item, or throw
                        // if nothing is selected.
                        _BaudRate = (string)ucSettings_Lora.cbBuadrate.SelectedItem;

                        ucSettings_Lora.cbDataBIT.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_DATABITS", "Value").ToString();
                        // When nothing is selected, the cast gives null and int.Parse throws
                        // ArgumentNullException.
                        _DataBits = int.Parse((string)ucSettings_Lora.cbDataBIT.SelectedItem);

                        string parity = null;
                        parity = _service.GetVarProp(_address, "VAR_RS485_PARITY", "Value").ToString();
                        // The device parity labels are mapped to the combo items NONE, ODD and
                        // EVEN. An unknown label leaves the previous selection.
                        switch (parity)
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
                        _Parity = (string)ucSettings_Lora.cbParity.SelectedItem;

                        ucSettings_Lora.cbStopBit.SelectedItem = _service.GetVarProp(_address, "VAR_RS485_STOPBIT", "Value").ToString();
                        // SelectedItem.ToString throws NullReferenceException when no item is
                        // selected.
                        _StopBit = ucSettings_Lora.cbStopBit.SelectedItem.ToString();

                        _TerminalResistor = Convert.ToInt32(_service.GetVarProp(_address, "VAR_RS485_TERM_EN", "Value").ToString());
                        ucSettings_Lora.chbTerminalResistor.Checked = _TerminalResistor > 0;
                        // chbTerminalResistorChecked is the stored state that the
                        // terminal-resistor write check also updates.
                        chbTerminalResistorChecked = ucSettings_Lora.chbTerminalResistor.Checked;

                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // The settings chain continues with the device clock, which closes it.
                        _dws.Vars.Add("VAR_LORA_RTC", new MonitoredVar("VAR_LORA_RTC", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VARS_FD_SETUP_LOOP REGISTER
                case "VARS_FD_SETUP_LOOP":
                    // The loop setup group read covers the type, the low and high limits and the
                    // break alarm. A write check follows when ActionNow is Setup1Writing.
                    MonitoredVar varSetupLoop = _dws.Vars["VARS_FD_SETUP_LOOP"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varSetupLoop)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varSetupLoop.ValueIsAcquired) && varSetupLoop.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varSetupLoop.ValueIsInUI = true;
                        // The values just written (4 and 20 mA in tenths, as sent), kept for the
                        // write check below: the read refreshes the stored ones.
                        string writtenType = LOOP1_TYPE_Value;
                        decimal writtenLow = LOOP1_LOW_Value, writtenHigh = LOOP1_HIGH_Value;

                        string loopType = _service.GetVarProp(_address, "VAR_LOOP_TYPE", "Value").ToString();
                        // Several device labels map to one combo item. T_OUT, PT100_OUT and TEMP
                        // show as TEMP, and DP_OUT and DEW POINT show as DEW POINT.
                        switch (loopType)
                        {
                            case "DISABLED":
                                ucLoop_Lora.cbTypeLoop1.SelectedItem = "DISABLED";
                                break;
                            case "UR":
                                ucLoop_Lora.cbTypeLoop1.SelectedItem = "UR";
                                break;
                            case "T_OUT":
                            case "PT100_OUT":
                            case "TEMP":
                                ucLoop_Lora.cbTypeLoop1.SelectedItem = "TEMP";
                                break;
                            case "DP_OUT":
                            case "DEW POINT":
                                ucLoop_Lora.cbTypeLoop1.SelectedItem = "DEW POINT";
                                break;
                        }
                        // LOOP1_TYPE_Value is taken from the combo text after the mapping. An
                        // unknown loop type leaves the previous selection in place.
                        LOOP1_TYPE_Value = ucLoop_Lora.cbTypeLoop1.Text;

                        string loopLow = _service.GetVarProp(_address, "VAR_LOOP_LOW", "Value").ToString();
                        // When the loop is DISABLED, a label is shown over the numeric control and
                        // its value is left unchanged.
                        if (LOOP1_TYPE_Value == "DISABLED")
                        {
                            ucLoop_Lora.lbMenoInNumCtlr1.Visible = true;
                            ucLoop_Lora.lbMenoInNumCtlr1.BringToFront();
                        }
                        else
                        {
                            ucLoop_Lora.lbMenoInNumCtlr1.Visible = false;
                            // The register word goes through ConvertWord2Short, then a float round
                            // trip, and is divided by 10 for one decimal place. For example, a
                            // result of 250 shows as 25.0.
                            ucLoop_Lora.nuUpDown4mA_Loop1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(loopLow))) / 10;
                            ucLoop_Lora.valorePrec_nuUpDown4mA_Loop1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(loopLow))) / 10;
                        }
                        // LOOP1_LOW_Value is taken from the control in both branches. With a
                        // DISABLED loop it keeps the control's earlier value.
                        LOOP1_LOW_Value = ucLoop_Lora.nuUpDown4mA_Loop1.Value;

                        string loopHigh = _service.GetVarProp(_address, "VAR_LOOP_HIGH", "Value").ToString();
                        if (LOOP1_TYPE_Value == "DISABLED")
                        {
                            ucLoop_Lora.lbMenoInNumCtlr2.Visible = true;
                            ucLoop_Lora.lbMenoInNumCtlr2.BringToFront();
                        }
                        else
                        {
                            ucLoop_Lora.lbMenoInNumCtlr2.Visible = false;
                            // This is the same conversion as the low limit: if ConvertWord2Short
                            // returns 200, the control shows 20.0.
                            ucLoop_Lora.nuUpDown20mA_Loop1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(loopHigh))) / 10;
                            ucLoop_Lora.valorePrec_nuUpDown20mA_Loop1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(loopHigh))) / 10;
                        }
                        LOOP1_HIGH_Value = ucLoop_Lora.nuUpDown20mA_Loop1.Value;

                        string loopBreak = _service.GetVarProp(_address, "VAR_LOOP_BREAK", "Value").ToString();
                        // The combo text is tested directly, and at this point it equals
                        // LOOP1_TYPE_Value.
                        if (ucLoop_Lora.cbTypeLoop1.Text == "DISABLED")
                        {
                            ucLoop_Lora.lbMenoInNumCtlr3.Visible = true;
                            ucLoop_Lora.cbAlarmLoop1.Enabled = false;
                            ucLoop_Lora.cbAlarmLoop1.Enabled = false;
                        }
                        else
                        {
                            ucLoop_Lora.lbMenoInNumCtlr3.Visible = false;
                            ucLoop_Lora.cbAlarmLoop1.Enabled = true;
                            ucLoop_Lora.cbAlarmLoop1.Enabled = true;
                        }
                        // Break values other than "0" and "1" leave the alarm combo unchanged.
                        switch (loopBreak)
                        {
                            case "0":
                                ucLoop_Lora.cbAlarmLoop1.SelectedIndex = 0;
                                break;
                            case "1":
                                ucLoop_Lora.cbAlarmLoop1.SelectedIndex = 1;
                                break;
                        }

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        DatiSetupLoaded = true;

                        // This is the write check: the controls just refreshed from the device are
                        // compared with the values written.
                        if (ActionNow == Action.Setup1Writing)
                        {
                            ActionNow = Action.Setup;
                            // Limits are compared in tenths: the control value times 10 must equal
                            // the value written, so 4.0 on the control gives 40. The type is
                            // compared after Get_VAR_LOOP_VALUE maps the written type, and the
                            // alarm text is compared with LOOP1_BREAK_Value.
                            if ((ucLoop_Lora.cbTypeLoop1.Text == Get_VAR_LOOP_VALUE(writtenType)) && (ucLoop_Lora.nuUpDown4mA_Loop1.Value * 10 == writtenLow) && (ucLoop_Lora.nuUpDown20mA_Loop1.Value * 10 == writtenHigh) && (ucLoop_Lora.cbAlarmLoop1.Text == LOOP1_BREAK_Value))
                            {
                                MessageBox.Show("Scrittura LOOP avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                // The error box is shown, but the controls keep the device values
                                // just read.
                                MessageBox.Show("Errore di Scrittura LOOP.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                    break;

                // VARS_FD_SETUP_OUTPUT REGISTER
                case "VARS_FD_SETUP_OUTPUT":
                    // The output setup group read covers DO1 and DO2. The action decides which
                    // output's controls are refreshed and checked.
                    MonitoredVar varSetupOutput = _dws.Vars["VARS_FD_SETUP_OUTPUT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varSetupOutput)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varSetupOutput.ValueIsAcquired) && varSetupOutput.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varSetupOutput.ValueIsInUI = true;
                        // The values just written (threshold and hysteresis in tenths, as sent), kept
                        // for the write check below: the read refreshes the stored ones.
                        bool output2Written = ActionNow == Action.Setup2Writing;
                        string writtenType = output2Written ? DO2_TYPE_Value : DO1_TYPE_Value;
                        decimal writtenThreshold = output2Written ? DO2_THRESHOLD_Value : DO1_THRESHOLD_Value;
                        decimal writtenHysteresis = output2Written ? DO2_HYSTERESIS_Value : DO1_HYSTERESIS_Value;

                        // Setup1Writing refreshes only output 1, Setup2Writing only output 2, and
                        // Setup refreshes both. This keeps the other output's edited values in
                        // place.
                        if ((ActionNow == Action.Setup1Writing) || (ActionNow == Action.Setup))
                        {
                            // A device text that matches no item leaves the previous selection,
                            // and DO1_TYPE_Value then copies that selection.
                            ucOutput_Lora.cbTypeOutput1.SelectedItem = _service.GetVarProp(_address, "VAR_DO1_TYPE", "Value").ToString();
                            DO1_TYPE_Value = ucOutput_Lora.cbTypeOutput1.Text;
                        }
                        if ((ActionNow == Action.Setup2Writing) || (ActionNow == Action.Setup))
                        {
                            ucOutput_Lora.cbTypeOutput2.SelectedItem = _service.GetVarProp(_address, "VAR_DO2_TYPE", "Value").ToString();
                            DO2_TYPE_Value = ucOutput_Lora.cbTypeOutput2.Text;
                        }

                        // The DO1 threshold is read for every action, but it is applied only for
                        // Setup1Writing or Setup.
                        string doThreshold = _service.GetVarProp(_address, "VAR_DO1_THRESHOLD", "Value").ToString();
                        if ((ActionNow == Action.Setup1Writing) || (ActionNow == Action.Setup))
                        {
                            // For example, if ConvertWord2Short returns 155, the control shows
                            // 15.5 and DO1_THRESHOLD_Value takes 15.5 from the control.
                            ucOutput_Lora.nuUpDownThreshold_Output1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doThreshold))) / 10;
                            DO1_THRESHOLD_Value = ucOutput_Lora.nuUpDownThreshold_Output1.Value;
                            ucOutput_Lora.valorePrec_nuUpDownThreshold_Output1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doThreshold))) / 10;
                        }
                        if ((ActionNow == Action.Setup2Writing) || (ActionNow == Action.Setup))
                        {
                            doThreshold = _service.GetVarProp(_address, "VAR_DO2_THRESHOLD", "Value").ToString();
                            ucOutput_Lora.nuUpDownThreshold_Output2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doThreshold))) / 10;
                            DO2_THRESHOLD_Value = ucOutput_Lora.nuUpDownThreshold_Output2.Value;
                            ucOutput_Lora.valorePrec_nuUpDownThreshold_Output2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doThreshold))) / 10;
                        }

                        // Hysteresis follows the same pattern as the threshold: the DO1 text is
                        // read every time, the DO2 text only when output 2 is refreshed.
                        string doHysteresis = _service.GetVarProp(_address, "VAR_DO1_HYSTERESIS", "Value").ToString();
                        if ((ActionNow == Action.Setup1Writing) || (ActionNow == Action.Setup))
                        {
                            ucOutput_Lora.nuUpDownHysteresis_Output1.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doHysteresis))) / 10;
                            DO1_HYSTERESIS_Value = ucOutput_Lora.nuUpDownHysteresis_Output1.Value;
                            ucOutput_Lora.valorePrec_nuUpDownHysteresis_Output1 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doHysteresis))) / 10;
                        }
                        if ((ActionNow == Action.Setup2Writing) || (ActionNow == Action.Setup))
                        {
                            doHysteresis = _service.GetVarProp(_address, "VAR_DO2_HYSTERESIS", "Value").ToString();
                            ucOutput_Lora.nuUpDownHysteresis_Output2.Value = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doHysteresis))) / 10;
                            DO2_HYSTERESIS_Value = ucOutput_Lora.nuUpDownHysteresis_Output2.Value;
                            ucOutput_Lora.valorePrec_nuUpDownHysteresis_Output2 = Convert.ToDecimal(ConvertWord2Short((ushort)Convert.ToSingle(doHysteresis))) / 10;
                        }

                        if ((ActionNow == Action.Setup1Writing) || (ActionNow == Action.Setup))
                        {
                            // A DISABLED output covers its threshold and hysteresis with labels
                            // and disables both controls. Their values were still updated above.
                            if (ucOutput_Lora.cbTypeOutput1.Text == "DISABLED")
                            {
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output1.Visible = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output1.BringToFront();
                                ucOutput_Lora.nuUpDownThreshold_Output1.Enabled = false;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output1.Visible = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output1.BringToFront();
                                ucOutput_Lora.nuUpDownHysteresis_Output1.Enabled = false;
                            }
                            else
                            {
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output1.Visible = false;
                                ucOutput_Lora.nuUpDownThreshold_Output1.Enabled = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output1.Visible = false;
                                ucOutput_Lora.nuUpDownHysteresis_Output1.Enabled = true;
                            }
                        }
                        if ((ActionNow == Action.Setup2Writing) || (ActionNow == Action.Setup))
                        {
                            if (ucOutput_Lora.cbTypeOutput2.Text == "DISABLED")
                            {
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output2.Visible = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output2.BringToFront();
                                ucOutput_Lora.nuUpDownThreshold_Output2.Enabled = false;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output2.Visible = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output2.BringToFront();
                                ucOutput_Lora.nuUpDownHysteresis_Output2.Enabled = false;
                            }
                            else
                            {
                                ucOutput_Lora.lbMenoIn_nuUpDownThreshold_Output2.Visible = false;
                                ucOutput_Lora.nuUpDownThreshold_Output2.Enabled = true;
                                ucOutput_Lora.lbMenoIn_nuUpDownHysteresis_Output2.Visible = false;
                                ucOutput_Lora.nuUpDownHysteresis_Output2.Enabled = true;
                            }
                        }

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        DatiSetupLoaded = true;

                        // ActionNow is set back to Setup before each check, so the next output
                        // read refreshes both outputs.
                        if (ActionNow == Action.Setup1Writing)
                        {
                            ActionNow = Action.Setup;
                            // SelectedItem throws here if the device type matched no combo item.
                            if ((ucOutput_Lora.cbTypeOutput1.SelectedItem.ToString() == writtenType) && (ucOutput_Lora.nuUpDownThreshold_Output1.Value * 10 == writtenThreshold) && (ucOutput_Lora.nuUpDownHysteresis_Output1.Value * 10 == writtenHysteresis))
                            {
                                MessageBox.Show("Scrittura DO1_TYPE, DO1_THRESHOLD e DO1_HYSTERESIS avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore di Scrittura DO1_TYPE, DO1_THRESHOLD e DO1_HYSTERESIS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                        else if (ActionNow == Action.Setup2Writing)
                        {
                            ActionNow = Action.Setup;
                            // Output 2 uses the same tenths comparison, so 2.5 on the hysteresis
                            // control must match a written 25.
                            if ((ucOutput_Lora.cbTypeOutput2.SelectedItem.ToString() == writtenType) && (ucOutput_Lora.nuUpDownThreshold_Output2.Value * 10 == writtenThreshold) && (ucOutput_Lora.nuUpDownHysteresis_Output2.Value * 10 == writtenHysteresis))
                            {
                                MessageBox.Show("Scrittura DO2_TYPE, DO2_THRESHOLD e DO2_HYSTERESIS avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore di Scrittura dei DO2_TYPE, DO2_THRESHOLD e DO2_HYSTERESIS.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                        }
                    }
                    break;

                // VARS_FD_ANALOG_INPUT REGISTER
                case "VARS_FD_ANALOG_INPUT":
                    // The analog input group read is the first step of the transmit chain: analog
                    // flags, then digital I/O, then sampling and transmission.
                    MonitoredVar varAnalogInput = _dws.Vars["VARS_FD_ANALOG_INPUT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varAnalogInput)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varAnalogInput.ValueIsAcquired) && varAnalogInput.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varAnalogInput.ValueIsInUI = true;

                        // Only the transmit flags for the current sensor type are loaded. "Urt
                        // Doppia" loads neither set.
                        if (SensorType == "Urt Singola")
                        {
                            // A sensor that is not "Urt Singola" leaves cbUrtValue and cbDpValue
                            // untouched.
                            if (_service.GetVarProp(_address, "VAR_URT_TX_ENABLE", "Value").ToString() == "ON")
                            {
                                ucLoRaTx_Lora.cbUrtValue.Checked = true;
                            }
                            else
                            {
                                ucLoRaTx_Lora.cbUrtValue.Checked = false;
                            }

                            if (_service.GetVarProp(_address, "VAR_DP_TX_ENABLE", "Value").ToString() == "ON")
                            {
                                ucLoRaTx_Lora.cbDpValue.Checked = true;
                            }
                            else
                            {
                                ucLoRaTx_Lora.cbDpValue.Checked = false;
                            }
                        }

                        if (SensorType == "PT100")
                        {
                            if (_service.GetVarProp(_address, "VAR_PT100_TX_ENABLE", "Value").ToString() == "ON")
                            {
                                ucLoRaTx_Lora.cbPt100Value.Checked = true;
                            }
                            else
                            {
                                ucLoRaTx_Lora.cbPt100Value.Checked = false;
                            }
                        }

                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // The radio transmit chain continues with digital I/O, then sampling and
                        // transmission.
                        _dws.Vars.Add("VARS_FD_DIGITAL_INPUT_OUTPUT", new MonitoredVar("VARS_FD_DIGITAL_INPUT_OUTPUT", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VARS_FD_LORA_MODULE REGISTER
                case "VARS_FD_LORA_MODULE":
                    // The module settings come in three groups read in turn; only the third fills
                    // the page and ends the chain.
                    MonitoredVar varLoRaModule = _dws.Vars["VARS_FD_LORA_MODULE"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaModule)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoRaModule.ValueIsAcquired) && varLoRaModule.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoRaModule.ValueIsInUI = true;

                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        _dws.Vars.Add("VARS_FD_LORA_MODULE2", new MonitoredVar("VARS_FD_LORA_MODULE2", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VARS_FD_LORA_MODULE2 REGISTER
                case "VARS_FD_LORA_MODULE2":
                    // The second module group shows nothing and only queues the third.
                    MonitoredVar varLoRaModule2 = _dws.Vars["VARS_FD_LORA_MODULE2"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaModule2)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoRaModule2.ValueIsAcquired) && varLoRaModule2.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoRaModule2.ValueIsInUI = true;

                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        _dws.Vars.Add("VARS_FD_LORA_MODULE3", new MonitoredVar("VARS_FD_LORA_MODULE3", _address, _service));
                        _initTime = DateTime.Now;
                        _dws.MonitorEnabled = true;
                    }
                    break;

                // VARS_FD_LORA_MODULE3 REGISTER
                case "VARS_FD_LORA_MODULE3":
                    // The third module group fills the module page and ends the chain.
                    MonitoredVar varLoRaModule3 = _dws.Vars["VARS_FD_LORA_MODULE3"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varLoRaModule3)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varLoRaModule3.ValueIsAcquired) && varLoRaModule3.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varLoRaModule3.ValueIsInUI = true;

                        // The encryption key text is copied into the box exactly as read.
                        ucLoRaModule_Lora.tbLoRaEncryptKey.Text = _service.GetVarProp(_address, "VAR_LORA_ENCRYPT_KEY", "Value").ToString();

                        // Security codes 1..3 map to indexes 0..2. Any other code shows index 0.
                        switch (_service.GetVarProp(_address, "VAR_LORA_NET_SECURITY", "Value").ToString())
                        {
                            case "1":
                                ucLoRaModule_Lora.cbNetworkSecurityID.SelectedIndex = 0;
                                break;
                            case "2":
                                ucLoRaModule_Lora.cbNetworkSecurityID.SelectedIndex = 1;
                                break;
                            case "3":
                                ucLoRaModule_Lora.cbNetworkSecurityID.SelectedIndex = 2;
                                break;
                            default:
                                ucLoRaModule_Lora.cbNetworkSecurityID.SelectedIndex = 0;
                                break;
                        }

                        // Output power outside 0..14 is shown as 0.
                        if ((Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_OUT_PWR", "Value").ToString()) < 0) || (Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_OUT_PWR", "Value").ToString()) > 14))
                        {
                            // For example, 20 or -1 shows 0, while 14 shows 14.
                            ucLoRaModule_Lora.nudOutputPower.Value = 0;
                        }
                        else
                        {
                            ucLoRaModule_Lora.nudOutputPower.Value = Convert.ToInt32(_service.GetVarProp(_address, "VAR_LORA_OUT_PWR", "Value").ToString());
                        }

                        // Any text other than "OFF" ticks the box, which is the opposite default
                        // to the exact "ON" tests used for the transmit flags.
                        if (_service.GetVarProp(_address, "VAR_LORA_AUTO_JOIN", "Value").ToString() == "OFF")
                        {
                            ucLoRaModule_Lora.cbAutoJoin.Checked = false;
                        }
                        else
                        {
                            ucLoRaModule_Lora.cbAutoJoin.Checked = true;
                        }

                        if (_service.GetVarProp(_address, "VAR_LORA_ADAPTIVE_RATE", "Value").ToString() == "OFF")
                        {
                            ucLoRaModule_Lora.cbAdaptiveRate.Checked = false;
                        }
                        else
                        {
                            ucLoRaModule_Lora.cbAdaptiveRate.Checked = true;
                        }

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        // DatiLoRaModule is set once the third group is shown.
                        DatiLoRaModule = true;
                    }
                    break;

                // VARS_FD_DIGITAL_INPUT_OUTPUT REGISTER
                case "VARS_FD_DIGITAL_INPUT_OUTPUT":
                    // The digital I/O group read is either the check after a write or the middle
                    // step of the transmit chain.
                    MonitoredVar varDigitalIO = _dws.Vars["VARS_FD_DIGITAL_INPUT_OUTPUT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varDigitalIO)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varDigitalIO.ValueIsAcquired) && varDigitalIO.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varDigitalIO.ValueIsInUI = true;

                        // After a write, the read-back is checked against the checkboxes. The DO
                        // flags are checked only when the loop is "Disattiva".
                        if (Lora_Digit_I_O_AfterW)
                        {
                            Lora_Digit_I_O_AfterW = false;

                            // Verifica che i valori letti corrispondano a quelli scritti
                            bool configError = VarDiffersFromCheck("VAR_DI1_TX_ENABLE", ucLoRaTx_Lora.cb_DI1_TX_ENABLE.Checked)
                                || VarDiffersFromCheck("VAR_DI1_RISE_EDGE", ucLoRaTx_Lora.cb_DI1_RISE_EDGE.Checked)
                                || VarDiffersFromCheck("VAR_DI1_FALLING_EDGE", ucLoRaTx_Lora.cb_DI1_FALLING_EDGE.Checked)
                                || VarDiffersFromCheck("VAR_DI2_TX_ENABLE", ucLoRaTx_Lora.cb_DI2_TX_ENABLE.Checked)
                                || VarDiffersFromCheck("VAR_DI2_RISE_EDGE", ucLoRaTx_Lora.cb_DI2_RISE_EDGE.Checked)
                                || VarDiffersFromCheck("VAR_DI2_FALLING_EDGE", ucLoRaTx_Lora.cb_DI2_FALLING_EDGE.Checked)
                                || ((_LoopEnabled == "Disattiva")
                                    && (VarDiffersFromCheck("VAR_DO1_TX_ENABLE", ucLoRaTx_Lora.cb_DO1_TX_ENABLE.Checked)
                                        || VarDiffersFromCheck("VAR_DO1_RISE_EDGE", ucLoRaTx_Lora.cb_DO1_RISE_EDGE.Checked)
                                        || VarDiffersFromCheck("VAR_DO1_FALLING_EDGE", ucLoRaTx_Lora.cb_DO1_FALLING_EDGE.Checked)
                                        || VarDiffersFromCheck("VAR_DO2_TX_ENABLE", ucLoRaTx_Lora.cb_DO2_TX_ENABLE.Checked)
                                        || VarDiffersFromCheck("VAR_DO2_RISE_EDGE", ucLoRaTx_Lora.cb_DO2_RISE_EDGE.Checked)
                                        || VarDiffersFromCheck("VAR_DO2_FALLING_EDGE", ucLoRaTx_Lora.cb_DO2_FALLING_EDGE.Checked)));

                            // The checks are chained with ||, so they stop at the first
                            // difference. For example, a mismatch on DI1 TX enable skips every
                            // later read.
                            if (!configError)
                            {
                                MessageBox.Show("Configurazione Digital Input\\Output avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore nella Configurazione Digital Input\\Output.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }

                            System.Windows.Forms.Application.DoEvents();
                            SetUpdating(false, Types.Overview);
                            EnableCtls(true, Types.Overview);
                            System.Windows.Forms.Application.DoEvents();
                            Enabled = true;
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                        }
                        else
                        {
                            // Only the exact text "ON" checks a box.
                            ucLoRaTx_Lora.cb_DI1_TX_ENABLE.Checked = _service.GetVarProp(_address, "VAR_DI1_TX_ENABLE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DI1_RISE_EDGE.Checked = _service.GetVarProp(_address, "VAR_DI1_RISE_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DI1_FALLING_EDGE.Checked = _service.GetVarProp(_address, "VAR_DI1_FALLING_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DI2_TX_ENABLE.Checked = _service.GetVarProp(_address, "VAR_DI2_TX_ENABLE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DI2_RISE_EDGE.Checked = _service.GetVarProp(_address, "VAR_DI2_RISE_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DI2_FALLING_EDGE.Checked = _service.GetVarProp(_address, "VAR_DI2_FALLING_EDGE", "Value").ToString() == "ON";
                            // The DO flags are loaded whatever the loop state. The write check
                            // compares them only when the loop is Disattiva.
                            ucLoRaTx_Lora.cb_DO1_TX_ENABLE.Checked = _service.GetVarProp(_address, "VAR_DO1_TX_ENABLE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DO1_RISE_EDGE.Checked = _service.GetVarProp(_address, "VAR_DO1_RISE_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DO1_FALLING_EDGE.Checked = _service.GetVarProp(_address, "VAR_DO1_FALLING_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DO2_TX_ENABLE.Checked = _service.GetVarProp(_address, "VAR_DO2_TX_ENABLE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DO2_RISE_EDGE.Checked = _service.GetVarProp(_address, "VAR_DO2_RISE_EDGE", "Value").ToString() == "ON";
                            ucLoRaTx_Lora.cb_DO2_FALLING_EDGE.Checked = _service.GetVarProp(_address, "VAR_DO2_FALLING_EDGE", "Value").ToString() == "ON";

                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            _dws.Vars.Add("VARS_FD_SAMPLING_TRANSMISSION", new MonitoredVar("VARS_FD_SAMPLING_TRANSMISSION", _address, _service));
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                    }
                    break;

                // VARS_FD_CAL_PT100 REGISTER
                case "VARS_FD_CAL_PT100":
                    // The PT100 calibration group read runs a check after a calibration write when
                    // ActionNow asks for it, then loads the gain and offset.
                    MonitoredVar varCalPT100 = _dws.Vars["VARS_FD_CAL_PT100"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varCalPT100)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varCalPT100.ValueIsAcquired) && varCalPT100.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varCalPT100.ValueIsInUI = true;

                        // The PT100 check compares the text boxes with values stored before this
                        // read. The fresh values are loaded after the check.
                        if (ActionNow == Action.SetCalParams_PT100)
                        {
                            ActionNow = Action.Calibration;
                            if ((ucCalPT100_Lora.tbGain_PT100.Text == PT100_GAIN_Value.ToString()) && (ucCalPT100_Lora.tbOffset_PT100.Text == PT100_OFFSET_Value.ToString()))
                            {
                                MessageBox.Show("Calibrazione Sensore Umidità correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore Calibrazione Sensore Umidità.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            // Vars is emptied before the gain and offset below are read. They come
                            // from the service by name, so emptying the queue does not affect
                            // them.
                            _dws.Vars.Clear();
                            _dws.MonitorEnabled = false;
                            ucCalPT100_Lora.Enabled = true;
                            Enabled = true;
                            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                        }

                        // The direct (float) cast unboxes the value, so the service must return a
                        // boxed float here, or the cast throws.
                        PT100_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_PT100_GAIN", "Value");
                        // float.ToString uses the current culture, the same culture the check
                        // above uses on both sides.
                        ucCalPT100_Lora.tbGain_PT100.Text = PT100_GAIN_Value.ToString();
                        PT100_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_PT100_OFFSET", "Value");
                        ucCalPT100_Lora.tbOffset_PT100.Text = PT100_OFFSET_Value.ToString();

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                    }
                    break;

                // VARS_FD_CAL_URT REGISTER
                case "VARS_FD_CAL_URT":
                    // The URT calibration group read runs one of three checks depending on the
                    // action, then loads all four gains and offsets.
                    MonitoredVar varCalURT = _dws.Vars["VARS_FD_CAL_URT"];
                    if (_fromNetScan)
                    {
                        if (_RetryCounter >= _netScanRetry)  // Timeout comunicazione ==> stampa messaggio
                        {
                            if (TimeoutRequest(varCalURT)) // se è timed out esce
                                return;
                        }
                        else
                        {
                            _RetryCounter = _RetryCounter + 1; // incrementa il contatore
                        }
                    }

                    if ((varCalURT.ValueIsAcquired) && varCalURT.ValueIsValid)
                    {
                        _RetryCounter = 0; //azzera il contatore
                        varCalURT.ValueIsInUI = true;

                        // Each URT calibration action checks its own pair of fields. Each block
                        // sets ActionNow to Calibration, so at most one of the three runs per
                        // read.
                        if (ActionNow == Action.SetCalUrt_Full)
                        {
                            ActionNow = Action.Calibration;
                            // The temperature check compares against _URT_T_* fields, while the
                            // read below assigns URT_T_* properties.
                            if ((ucCalURT_Lora.tbUrGain.Text.Replace(',', '.') == URT_UR_GAIN_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)) && (ucCalURT_Lora.tbOffsetUR.Text.Replace(',', '.') == URT_UR_OFFSET_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)) && (ucCalURT_Lora.tbTempGain.Text.Replace(',', '.') == _URT_T_GAIN_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)) && (ucCalURT_Lora.tbTempOffset.Text.Replace(',', '.') == _URT_T_OFFSET_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                            {
                                MessageBox.Show("Calibrazione Sensore Umidità e Sensore Temperatura eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore Calibrazione Sensore Umidità e Sensore Temperatura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            _dws.Vars.Clear();
                            _dws.MonitorEnabled = false;
                            ucCalURT_Lora.Enabled = true;
                            Enabled = true;
                            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                        }

                        if (ActionNow == Action.SetCalUrt_UR)
                        {
                            ActionNow = Action.Calibration;
                            // Commas in the box text become dots before the comparison with the
                            // invariant-culture text of the stored value. For example, "1,05"
                            // becomes "1.05" and matches 1.05f.
                            if ((ucCalURT_Lora.tbUrGain.Text.Replace(',', '.') == URT_UR_GAIN_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)) && (ucCalURT_Lora.tbOffsetUR.Text.Replace(',', '.') == URT_UR_OFFSET_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                            {
                                MessageBox.Show("Calibrazione Sensore Umidità eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore Calibrazione Sensore Umidità.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            _dws.Vars.Clear();
                            _dws.MonitorEnabled = false;
                            ucCalURT_Lora.Enabled = true;
                            Enabled = true;
                            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                        }

                        if (ActionNow == Action.SetCalUrt_T)
                        {
                            ActionNow = Action.Calibration;
                            if ((ucCalURT_Lora.tbTempGain.Text.Replace(',', '.') == _URT_T_GAIN_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)) && (ucCalURT_Lora.tbTempOffset.Text.Replace(',', '.') == _URT_T_OFFSET_Value.ToString(System.Globalization.CultureInfo.InvariantCulture)))
                            {
                                MessageBox.Show("Calibrazione Sensore Temperatura eseguita correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            else
                            {
                                MessageBox.Show("Errore Calibrazione Sensore Temperatura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            }
                            _dws.Vars.Clear();
                            _dws.MonitorEnabled = false;
                            ucCalURT_Lora.Enabled = true;
                            Enabled = true;
                            AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                        }

                        // The values are loaded after the checks, so each check compares against
                        // the values stored before this read. The boxes receive current-culture
                        // text.
                        URT_UR_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_UR_GAIN", "Value");
                        ucCalURT_Lora.tbUrGain.Text = URT_UR_GAIN_Value.ToString();
                        URT_UR_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_UR_OFFSET", "Value");
                        ucCalURT_Lora.tbOffsetUR.Text = URT_UR_OFFSET_Value.ToString();
                        URT_T_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_T_GAIN", "Value");
                        ucCalURT_Lora.tbTempGain.Text = URT_T_GAIN_Value.ToString();
                        URT_T_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_T_OFFSET", "Value");
                        ucCalURT_Lora.tbTempOffset.Text = URT_T_OFFSET_Value.ToString();

                        System.Windows.Forms.Application.DoEvents();
                        SetUpdating(false, Types.Overview);
                        EnableCtls(true, Types.Overview);
                        System.Windows.Forms.Application.DoEvents();
                        Enabled = true;
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                    }
                    break;

                default:
                    break;
            }
        }

        // True se il valore letto ("ON"/"OFF") non corrisponde allo stato della checkbox
        private bool VarDiffersFromCheck(string varName, bool isChecked)
        {
            // A value other than "ON" or "OFF" always counts as different.
            string value = _service.GetVarProp(_address, varName, "Value").ToString();
            // A match is "ON" with a ticked box or "OFF" with an empty one. For example, "ON" with
            // an empty box returns true.
            return !(((value == "ON") && isChecked) || ((value == "OFF") && !isChecked));
        }
    }
}
