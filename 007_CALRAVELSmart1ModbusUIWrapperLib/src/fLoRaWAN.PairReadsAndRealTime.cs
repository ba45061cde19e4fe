/*
 * Handles the LoRaWAN device window's real-time reads, periodic polling and panel switching. A
 * request registers one monitored variable in _dws and turns the monitor on. Incoming values come
 * back through dws_UpdateUI_Vars2, which refreshes the real-time or PT100 calibration fields.
 * _writeArg separates a one-shot read (null) from polling (non-null), and _polling records whether
 * polling is on. The panel timers, chosen by LoopEnabled, pause the monitor and restart it after a
 * delay.
 */
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;
using ZabutLegacy.Adranon;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fLoRaWAN : DeviceWindow2, IDisposable
    {
        /// <summary>
        /// Called for monitor updates, it looks only at the first entry of _dws.Vars, so it assumes
        /// a single variable is being monitored. Any exception raised while reading values or
        /// updating controls is discarded by the empty catch.
        /// </summary>
        protected override void dws_UpdateUI_Vars2()
        {
            try
            {
                KeyValuePair<string, MonitoredVar> v = _dws.Vars[0];
                switch (v.Key)
                {
                    case "VAR_LOOP_TYPE":
                        {
                            MonitoredVar ml = _dws.Vars["VAR_LOOP_TYPE"];
                            // Refreshes the display only for a one-shot read (_writeArg null)
                            // whose value arrived and is valid; while polling, this variable is
                            // ignored.
                            if ((ml.ValueIsAcquired == true) && (ml.ValueIsValid == true) && (_writeArg == null))
                            {
                                _RetryCounter = 0;

                                AggiornaRealTime();
                            }

                        }

                        break;
                    case "VAR_LOOP1_MA":
                        {
                            MonitoredVar ml = _dws.Vars["VAR_LOOP1_MA"];
                            if ((ml.ValueIsAcquired == true) && (ml.ValueIsValid == true) && (_writeArg == null))
                            {
                                _RetryCounter = 0;
                                AggiornaRealTime();

                            }
                        }
                        break;
                    case "VAR_LOOP2_TYPE":
                        {
                            MonitoredVar ml = _dws.Vars["VAR_LOOP2_TYPE"];
                            if ((ml.ValueIsAcquired == true) && (ml.ValueIsValid == true) && (_writeArg == null))
                            {
                                _RetryCounter = 0;
                                AggiornaRealTime();
                            }

                        }

                        break;

                    // Serves both modes: a one-shot read refreshes once, while in polling mode
                    // every acquired value asks for another read.
                    case "VAR_PT100_OUT_RTD":
                        {
                            MonitoredVar ml = _dws.Vars["VAR_PT100_OUT_RTD"];
                            if ((_writeArg == null) && (ml.ValueIsAcquired == true) && (ml.ValueIsValid == true))
                            {
                                _RetryCounter = 0;
                                AggiornaRealTime();
                            }
                            else if ((_writeArg != null) && (ml.ValueIsAcquired == true))
                            {
                                // Only a valid value resets the fault and retry counters and
                                // refreshes the display, but the re-read below runs whether or not
                                // the value was valid.
                                if (ml.ValueIsValid == true)
                                {
                                    _RetryCounter = 0;
                                    _RTFaultTimes = 0;
                                    AggiornaRealTime();
                                }
                                ml.ReadIfNotBusy();
                            }

                        }

                        break;

                    case "VAR_PT100_GAIN":

                        {
                            MonitoredVar ml = _dws.Vars["VAR_PT100_GAIN"];
                            // Copies the device gain into the PT100 calibration text box, reading
                            // it through _service rather than from ml.
                            if ((_writeArg == null) && (ml.ValueIsAcquired == true) && (ml.ValueIsValid == true))
                            {
                                _RetryCounter = 0;
                                PT100_GAIN_Value = (float)_service.GetVarProp(_address, "VAR_PT100_GAIN", "Value");
                                this.ucCalPT100_Lora.tbGain_PT100.Text = PT100_GAIN_Value.ToString();
                            }

                        }


                        break;
                    case "VAR_PT100_OFFSET":

                        {
                            MonitoredVar ml = _dws.Vars["VAR_PT100_OFFSET"];
                            // Like the gain case: fills the offset text box from the value that
                            // _service reports for VAR_PT100_OFFSET.
                            if ((_writeArg == null) && (ml.ValueIsAcquired == true) && (ml.ValueIsValid == true))
                            {
                                _RetryCounter = 0;
                                PT100_OFFSET_Value = (float)_service.GetVarProp(_address, "VAR_PT100_OFFSET", "Value");
                                this.ucCalPT100_Lora.tbOffset_PT100.Text = PT100_OFFSET_Value.ToString();
                            }
                        }

                        break;
                }

                // Ends the calibration load only when the PT100 panel is shown and both PT100_GAIN
                // and PT100_OFFSET are true. Clearing the two flags first makes this block run
                // once per load.
                if ((this.ucCalPT100_Lora.Visible) && (PT100_GAIN) && (PT100_OFFSET))
                {
                    PT100_GAIN = false;
                    PT100_OFFSET = false;
                    System.Windows.Forms.Application.DoEvents();
                    SetUpdating(false, 3);
                    EnableCtls(true, 3);
                    System.Windows.Forms.Application.DoEvents();
                    base.Enabled = true;
                    // Turning the monitor off here stops further updates until another request
                    // enables it.
                    _dws.MonitorEnabled = false;

                    AddSecWriting = (DateTime.Now - DateTime.Now).Seconds;
                }
            }
            catch
            {

            }



        }

        /// <summary>
        /// Shows one named panel and hides the rest, pumping the message loop so the change
        /// repaints at once.
        /// </summary>
        public void SetUcVisible(string ucNameToView)
        {
            System.Windows.Forms.Application.DoEvents();

            // The manufacturer login request hides eight panels, shows and enables the login panel
            // and its password box, then returns. The two wizard panels keep their current
            // visibility.
            if (ucNameToView == "ucManufLogin")
            {
                System.Windows.Forms.Application.DoEvents();

                ucManufacturer_Lora.Visible = false;
                ucSettings_Lora.Visible = false;
                ucOverView_Lora.Visible = false;
                ucRealTime_Lora_LoopEnabled0.Visible = false;
                ucOutput_Lora.Visible = false;
                ucLoop_Lora.Visible = false;
                ucCalPT100_Lora.Visible = false;
                ucCalURT_Lora.Visible = false;
                System.Windows.Forms.Application.DoEvents();

                ucManufLogOn_Lora.Visible = true;
                ucManufLogOn_Lora.Enabled = true;
                ucManufLogOn_Lora.txtPwdURTBB.Enabled = true;


                System.Windows.Forms.Application.DoEvents();


                this.Enabled = true;



                System.Windows.Forms.Application.DoEvents();


                return;
            }

            // Each of the ten panels below is visible exactly when its Name equals ucNameToView.
            // For example "ucLoop_Lora" shows only the loop panel, and a name that matches none
            // hides all ten.
            if (ucNameToView == this.ucManufacturer_Lora.Name)
            {
                this.ucManufacturer_Lora.Visible = true;

            }
            else
            {
                this.ucManufacturer_Lora.Visible = false;

            }

            if (ucNameToView == this.ucSettings_Lora.Name)
            {
                this.ucSettings_Lora.Visible = true;

            }
            else
            {
                this.ucSettings_Lora.Visible = false;

            }
            if (ucNameToView == this.ucOverView_Lora.Name)
            {
                this.ucOverView_Lora.Visible = true;

            }
            else
            {
                this.ucOverView_Lora.Visible = false;

            }
            if (ucNameToView == this.ucRealTime_Lora_LoopEnabled0.Name)
            {
                this.ucRealTime_Lora_LoopEnabled0.Visible = true;

            }
            else
            {
                this.ucRealTime_Lora_LoopEnabled0.Visible = false;

            }
            if (ucNameToView == this.ucOutput_Lora.Name)
            {
                this.ucOutput_Lora.Visible = true;

            }
            else
            {
                this.ucOutput_Lora.Visible = false;

            }
            if (ucNameToView == this.ucLoop_Lora.Name)
            {
                this.ucLoop_Lora.Visible = true;

            }
            else
            {
                this.ucLoop_Lora.Visible = false;

            }
            if (ucNameToView == this.ucCalPT100_Lora.Name)
            {
                this.ucCalPT100_Lora.Visible = true;

            }
            else
            {
                this.ucCalPT100_Lora.Visible = false;

            }
            if (ucNameToView == this.ucCalURT_Lora.Name)
            {
                this.ucCalURT_Lora.Visible = true;

            }
            else
            {
                this.ucCalURT_Lora.Visible = false;

            }
            if (ucNameToView == this.ucCalWIZ_PT100_Lora.Name)
            {
                this.ucCalWIZ_PT100_Lora.Visible = true;

            }
            else
            {
                this.ucCalWIZ_PT100_Lora.Visible = false;

            }
            if (ucNameToView == this.ucCalWIZ_Urt_Lora.Name)
            {
                this.ucCalWIZ_Urt_Lora.Visible = true;

            }
            else
            {
                this.ucCalWIZ_Urt_Lora.Visible = false;

            }
            System.Windows.Forms.Application.DoEvents();

        }



        /// <summary>
        /// Clears the fields of the given panel before starting a single real-time read.
        /// </summary>
        public void BReadRealTimeClick(string ucName)
        {
            ResettaCampi(ucName);

            ReadRealTime();
        }

        /// <summary>
        /// Starts a one-shot read: _writeArg set to null makes the update handler refresh once
        /// without asking for another read.
        /// </summary>
        private void ReadRealTime()
        {
            System.Windows.Forms.Application.DoEvents();


            SetUpdating(true, 3);
            Update();
            System.Windows.Forms.Application.DoEvents();


            // The list is emptied first so that the read variable is the only entry, as
            // dws_UpdateUI_Vars2 reads entry zero.
            _dws.Vars.Clear();
            try
            {
                _writeArg = null;
                _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));

                // The form stays disabled until some other code re-enables it; _initTime marks
                // when the request began.
                Enabled = false;
                _initTime = DateTime.Now;
                _dws.MonitorEnabled = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, Text + " error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                // The branch taken depends on _polling: the call stops polling when it is on and
                // starts it otherwise.
                bStopPollingClick();
            }
        }
        /// <summary>
        /// Toggles polling, so a single button serves as both start and stop.
        /// </summary>
        public void bStopPollingClick()
        {
            if (_polling)
            {
                StopPolling();
            }
            else
            {
                PollingRT();
            }
        }


        /// <summary>
        /// Stops the timers and the monitor before clearing the variable list, so no update can
        /// arrive for an empty list.
        /// </summary>
        private void StopPolling()
        {
            ResetRealTimerX(false);
            _dws.MonitorEnabled = false;

            _dws.Vars.Clear();

            _polling = false;
            _writeArg = null;

            // Resets the labels on the real-time panel that LoopEnabled selects, using "Attiva" as
            // the loop-enabled value.
            if (LoopEnabled == "Attiva")
            {
                ucRealTime_Lora_LoopEnabled1.bStopPolling.Text = "Start Polling";
                ucRealTime_Lora_LoopEnabled1.bReadRealTime.Enabled = true;
            }
            else
            {
                ucRealTime_Lora_LoopEnabled0.bStopPolling.Text = "Start Polling";
                ucRealTime_Lora_LoopEnabled0.bReadRealTime.Enabled = true;
            }

            _RTFaultTimes = 0;

        }

        /// <summary>
        /// Drives the timer of the panel in use according to LoopEnabled; the other panel's timer is stopped.
        /// </summary>
        private void ResetRealTimerX(bool enable)
        {
            // With enable true and LoopEnabled "Attiva", the timer of the LoopEnabled1 panel runs
            // and the LoopEnabled0 timer stops; with enable false, both stop.
            ucRealTime_Lora_LoopEnabled1.timerX.Enabled = enable && (LoopEnabled == "Attiva");
            ucRealTime_Lora_LoopEnabled0.timerX.Enabled = enable && (LoopEnabled != "Attiva");
        }

        /// <summary>
        /// Starts continuous polling. Unlike ReadRealTime, the form stays enabled so that Stop
        /// Polling can be pressed.
        /// </summary>
        private void PollingRT()
        {
            ResetRealTimerX(true);

            // While polling, the read button is disabled; ResetTimerX_ActionTime uses this state
            // to tell polling from a single read.
            if (LoopEnabled == "Attiva")
            {
                ucRealTime_Lora_LoopEnabled1.bReadRealTime.Enabled = false;
                ucRealTime_Lora_LoopEnabled1.bStopPolling.Enabled = true;
                ucRealTime_Lora_LoopEnabled1.bStopPolling.Text = "Stop Polling";
            }
            else
            {
                ucRealTime_Lora_LoopEnabled0.bReadRealTime.Enabled = false;
                ucRealTime_Lora_LoopEnabled0.bStopPolling.Enabled = true;
                ucRealTime_Lora_LoopEnabled0.bStopPolling.Text = "Stop Polling";
            }
            _polling = true;

            Update();
            _dws.Vars.Clear();
            try
            {
                // A non-null _writeArg puts the update handler into polling mode, where
                // VAR_PT100_OUT_RTD is read again after each value.
                _writeArg = "polling";

                _dws.Vars.Add("VARS_FD_REALTIME1", new MonitoredVar("VARS_FD_REALTIME1", _address, _service));

                _initTime = DateTime.Now;
                _dws.MonitorEnabled = true;
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, Text + " error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                bStopPollingClick();
            }

        }

        /// <summary>
        /// Timer handler. If the active panel's read button is enabled, no polling is running, so
        /// it only stops the monitor and the timers. Otherwise it pauses polling, waits, and then
        /// resumes it.
        /// </summary>
        public async void ResetTimerX_ActionTime()
        {
            if (LoopEnabled == "Attiva" ? ucRealTime_Lora_LoopEnabled1.bReadRealTime.Enabled : ucRealTime_Lora_LoopEnabled0.bReadRealTime.Enabled)
            {
                _dws.MonitorEnabled = false;
                ResetRealTimerX(false);
            }
            else
            {
                _dws.MonitorEnabled = false;
                // Waits 15 s without blocking the UI thread; the timer is paused meanwhile.
                ResetRealTimerX(false);
                await System.Threading.Tasks.Task.Delay(15000);
                // Polling may have been stopped, or the form closed, during the wait; in that case
                // nothing is restarted.
                if (!_polling || IsDisposed)
                {
                    return;
                }
                // Clearing _writeArg means the next response goes through the one-shot path of the
                // update handler, not the re-read path.
                _writeArg = null;

                _initTime = DateTime.Now;

                _dws.MonitorEnabled = true;
                // The timers restart only after the monitor is on again, so the next tick begins
                // another pause-and-resume cycle.
                ResetRealTimerX(true);
            }
        }



    }
}
