/*
 * Device window for URTBB units that drives reading, writing and calibration pages through a
 * shared DeviceWindowState (_dws) whose monitor polls named vars. The Read_* methods reset that
 * monitor to poll one output var and restamp _initTime, and _dws_UpdateUI treats any update
 * arriving more than 60 seconds after that stamp as a timeout, with a recovery chosen by
 * ActionNow. Errors found by TimeoutRequest or TimeoutRequestWrite are stored in
 * CalraVelProtocolMessError and shown by ShowMessageTmr. A five-minute countdown is set by
 * NewTimer and drawn by AggiornaContatoreMinuti on the lbTimer5Minuti label of the manufacturer
 * and calibration pages. When the countdown ends, the code returns to the login page, ends the
 * manufacturer session or starts a new countdown, depending on ActionNow and LoginOkManufactorer.
 */
using System;
using CALRAVEL;
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Exceptions;
using System.Windows.Forms;
using System.Threading;
using System.Drawing;
using System.Security.Cryptography;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System.ComponentModel;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fURTBB : DeviceWindow2, IDisposable
    {
        #region Declarations/Variables/Const

        private const int TAB_REALTIME = 3;
        private const int TAB_SETUP = 4;
        private const int TAB_SETTINGS = 5;
        /// <summary>
        /// Page controls shown by this window; AggiornaContatoreMinuti, ViewManuLogin and the error
        /// handlers use them directly, so they must be assigned before the countdown or monitoring
        /// runs.
        /// </summary>
        public ucManufactorer ucManufacturer;
        public ucGeneric_Settings ucSettings;
        public ucGeneric_Overview ucOverView;
        public ucGeneric_RealTime ucRealTime;
        public ucSetupOutput ucOutput;
        public ucSetupLoop ucLoop;
        public ucManufLogin ucManufLogOn;
        public ucCalibration_PT100 ucCalPT100;
        public ucCalibration_URT ucCalURT;
        public ucCalWizard_PT100 ucCalWIZ_PT100;
        public ucCalWizard_Urt ucCalWIZ_Urt;
        /// <summary>
        /// Read by ShowMessageTmr: when true during a RealTime action, an error also stops polling
        /// through bStopPollingClick.
        /// </summary>
        protected bool _polling;
        protected int _RTFaultTimes;
        /// <summary>
        /// Only ever cleared here, by _dws_UpdateUI when the manufacturer page is visible after a
        /// timeout.
        /// </summary>
        public bool loopEnableClick;
        /// <summary>
        /// Toggled on each net-scan error, so ShowMessageTmr shows the dialog on every other call:
        /// false shows it and sets true, true skips it and sets false.
        /// </summary>
        public bool bTimeOutErrShown;
        private bool DatiSetupLoaded;
        private bool DatiSettingsLoaded;
        public bool chbTerminalResistorChecked;
        /// <summary>
        /// Written by TimeoutRequest and TimeoutRequestWrite just before they call ShowMessageTmr,
        /// which maps it to the dialog text.
        /// </summary>
        private CALRAVEL_ERR CalraVelProtocolMessError;
        /// <summary>
        /// Chooses the ShowMessageTmr branch: false always gives a plain "Timeout Error", true maps
        /// CalraVelProtocolMessError to a specific text.
        /// </summary>
        private bool _fromNetScan;
        /// <summary>
        /// Reset to zero by both error checks whenever they report an error.
        /// </summary>
        private Int16 _RetryCounter;
        private Int16 _netScanRetry;
        private string varModelTitle;
        /// <summary>
        /// Set to true by _dws_UpdateUI once the 60-second window after _initTime has passed.
        /// </summary>
        public bool TimeOutError;
        public bool bool_chbLoopEnabled;
        /// <summary>
        /// Deadline of the five-minute countdown, set by NewTimer and read on each
        /// AggiornaContatoreMinuti call.
        /// </summary>
        private DateTime finoa_piuCinqueMinuti;
        private string newDate;
        /// <summary>
        /// Seconds taken off the remaining time on the next AggiornaContatoreMinuti call only; that
        /// call resets it to zero.
        /// </summary>
        private long AddSecWriting;
        private DateTime _startDateWriting;
        /// <summary>
        /// True while a manufacturer login is active; the countdown's end checks it to decide
        /// between ending the session and restarting the countdown.
        /// </summary>
        private bool LoginOkManufactorer;
        private string PWD_Manufactorer_Digit;
        /// <summary>
        /// The operation in progress; ShowMessageTmr, AggiornaContatoreMinuti and _dws_UpdateUI
        /// branch on it, and _dws_UpdateUI sometimes moves it back to Settings or ManufLogin.
        /// </summary>
        public Action ActionNow;
        private bool VAR_LOOP1_LOW;
        private bool VAR_LOOP2_LOW;
        private bool VAR_LOOP2_MA;
        private bool VAR_LOOP1_HIGH;
        private bool VAR_LOOP2_HIGH;
        private bool VAR_LOOP1_BREAK;
        private bool VAR_LOOP2_BREAK;
        private bool VAR_LOOP1_TYPE;
        private bool VAR_LOOP2_TYPE;
        private bool DO1_T;
        private bool DO1_THR;
        private bool DO1_HYS;
        private bool DO2_T;
        private bool DO2_THR;
        private bool DO2_HYS;
        private bool FirmRev;
        private bool HardwareModel;
        private bool HadWareRev;
        private bool SerialN;
        private bool deviceID;
        private bool uiID;
        private bool devID_Settings;
        private bool baudR;
        private bool dataBits;
        private bool parity;
        private bool stopBit;
        private bool termResistor;
        /// <summary>
        /// Sensor type put back into ucManufacturer.cbSensorType when a Manufactorer operation
        /// times out.
        /// </summary>
        public string previousSensorType;
        public string previousSensorSN;
        private bool PT100_GAIN;
        private bool PT100_OFFSET;
        /// <summary>
        /// Public fields that also back PT100_OFFSET_Value, URT_UR_OFFSET_Value and
        /// URT_T_OFFSET_Value, so writing a field or its property changes the same value.
        /// </summary>
        public float _PT100_OFFSET_Value;
        public float _URT_UR_OFFSET_Value;
        public float _URT_T_OFFSET_Value;
        private bool UR_GAIN;
        private bool UR_OFFSET;
        private bool T_GAIN;
        private bool T_OFFSET;
        private IContainer components;
        /// <summary>
        /// Countdown timer: AggiornaContatoreMinuti stops it when time runs out and restarts it in
        /// the calibration branch, ViewManuLogin and Dispose stop it.
        /// </summary>
        private System.Windows.Forms.Timer timerUrtBB;

        #endregion

        #region Properties

        /// <summary>
        /// Plain pass-through properties over backing fields, with no checks or conversions, so
        /// readers get whatever value was last stored.
        /// </summary>
        public string SensorType
        {
            get { return _SensorType; }
            set { _SensorType = value; }
        }

        public int DeviceID
        {
            get { return _DeviceID; }
            set { _DeviceID = value; }
        }

        public string BaudRate
        {
            get { return _BaudRate; }
            set { _BaudRate = value; }
        }

        public int DataBits
        {
            get { return _DataBits; }
            set { _DataBits = value; }
        }

        public string Parity
        {
            get { return _Parity; }
            set { _Parity = value; }
        }

        public string StopBit
        {
            get { return _StopBit; }
            set { _StopBit = value; }
        }

        public int TerminalResistor
        {
            get { return _TerminalResistor; }
            set { _TerminalResistor = value; }
        }

        public string DO1_TYPE_Value
        {
            get { return _DO1_TYPE_Value; }
            set { _DO1_TYPE_Value = value; }
        }

        public decimal DO1_THRESHOLD_Value
        {
            get { return _DO1_THRESHOLD_Value; }
            set { _DO1_THRESHOLD_Value = value; }
        }

        public decimal DO1_HYSTERESIS_Value
        {
            get { return _DO1_HYSTERESIS_Value; }
            set { _DO1_HYSTERESIS_Value = value; }
        }

        public string DO2_TYPE_Value
        {
            get { return _DO2_TYPE_Value; }
            set { _DO2_TYPE_Value = value; }
        }

        public decimal DO2_THRESHOLD_Value
        {
            get { return _DO2_THRESHOLD_Value; }
            set { _DO2_THRESHOLD_Value = value; }
        }

        public decimal DO2_HYSTERESIS_Value
        {
            get { return _DO2_HYSTERESIS_Value; }
            set { _DO2_HYSTERESIS_Value = value; }
        }

        public string SensorSN
        {
            get { return _SensorSN; }
            set { _SensorSN = value; }
        }

        public string LoopEnabled
        {
            get { return _LoopEnabled; }
            set { _LoopEnabled = value; }
        }

        public int PASSWORD_SET_Value
        {
            get { return _PASSWORD_SET_Value; }
            set { _PASSWORD_SET_Value = value; }
        }

        /// <summary>
        /// Backed by _startDateWriting, declared with the fields above.
        /// </summary>
        public DateTime StartDateWriting
        {
            get { return _startDateWriting; }
            set { _startDateWriting = value; }
        }

        public float PT100_GAIN_Value
        {
            get { return _PT100_GAIN_Value; }
            set { _PT100_GAIN_Value = value; }
        }

        public float PT100_OFFSET_Value
        {
            get { return _PT100_OFFSET_Value; }
            set { _PT100_OFFSET_Value = value; }
        }

        /// <summary>
        /// Makes VAR_PT100_OUT the only monitored var, or with stopReading true just halts
        /// monitoring and empties the var list; the wizard path of _dws_UpdateUI calls the stop
        /// form then the start form to restart a reading.
        /// </summary>
        public void Read_PT100_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
                return;
            }

            // Monitoring is turned off before the var list changes and on again only at the end,
            // so the monitor restarts with exactly this one var.
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();

            if (!_dws.Vars.ContainsKey("VAR_PT100_OUT"))
            {
                _dws.Vars.Add("VAR_PT100_OUT", new MonitoredVar("VAR_PT100_OUT", _address, _service));
            }

            // Restamping _initTime gives the new reading a fresh 60-second window before
            // _dws_UpdateUI reports a timeout.
            _initTime = DateTime.Now;
            _dws.MonitorEnabled = true;
        }

        public float URT_UR_GAIN_Value
        {
            get { return _URT_UR_GAIN_Value; }
            set { _URT_UR_GAIN_Value = value; }
        }

        public float URT_UR_OFFSET_Value
        {
            get { return _URT_UR_OFFSET_Value; }
            set { _URT_UR_OFFSET_Value = value; }
        }

        public float URT_T_GAIN_Value
        {
            get { return _URT_T_GAIN_Value; }
            set { _URT_T_GAIN_Value = value; }
        }

        public float URT_T_OFFSET_Value
        {
            get { return _URT_T_OFFSET_Value; }
            set { _URT_T_OFFSET_Value = value; }
        }

        /// <summary>
        /// Same stop and start steps as Read_PT100_OUT, for VAR_UR_OUT; _dws_UpdateUI calls it when
        /// the URT wizard's sensor label reads "SENSORE UMIDITA'".
        /// </summary>
        public void Read_UR_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
                return;
            }

            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();

            if (!_dws.Vars.ContainsKey("VAR_UR_OUT"))
            {
                _dws.Vars.Add("VAR_UR_OUT", new MonitoredVar("VAR_UR_OUT", _address, _service));
            }

            _initTime = DateTime.Now;
            _dws.MonitorEnabled = true;
        }

        /// <summary>
        /// Start mode does not clear the var list first, so VAR_T_OUT is added to any vars already
        /// there; _dws_UpdateUI calls the stop form first, which leaves the list empty.
        /// </summary>
        public void Read_T_OUT(bool stopReading = false)
        {
            if (stopReading)
            {
                _dws.MonitorEnabled = false;
                _dws.Vars.Clear();
                return;
            }

            if (!_dws.Vars.ContainsKey("VAR_T_OUT"))
            {
                _dws.Vars.Add("VAR_T_OUT", new MonitoredVar("VAR_T_OUT", _address, _service));
            }

            _initTime = DateTime.Now;
            _dws.MonitorEnabled = true;
        }

        public string LOOP1_TYPE_Value
        {
            get { return _LOOP1_TYPE_Value; }
            set { _LOOP1_TYPE_Value = value; }
        }

        public string LOOP2_TYPE_Value
        {
            get { return _LOOP2_TYPE_Value; }
            set { _LOOP2_TYPE_Value = value; }
        }

        public decimal LOOP1_LOW_Value
        {
            get { return _LOOP1_LOW_Value; }
            set { _LOOP1_LOW_Value = value; }
        }

        public decimal LOOP2_LOW_Value
        {
            get { return _LOOP2_LOW_Value; }
            set { _LOOP2_LOW_Value = value; }
        }

        public decimal LOOP1_HIGH_Value
        {
            get { return _LOOP1_HIGH_Value; }
            set { _LOOP1_HIGH_Value = value; }
        }

        public decimal LOOP2_HIGH_Value
        {
            get { return _LOOP2_HIGH_Value; }
            set { _LOOP2_HIGH_Value = value; }
        }

        public string LOOP1_BREAK_Value
        {
            get { return _LOOP1_BREAK_Value; }
            set { _LOOP1_BREAK_Value = value; }
        }

        public string LOOP2_BREAK_Value
        {
            get { return _LOOP2_BREAK_Value; }
            set { _LOOP2_BREAK_Value = value; }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Shows the communication error dialog. Outside a net scan it always reports a timeout.
        /// During a net scan the text comes from CalraVelProtocolMessError.
        /// </summary>
        protected override void ShowMessageTmr()
        {
            try
            {
                // Outside a net scan only the fixed timeout text is shown; the form's Enabled and
                // updating state are left as they are.
                if (!(_fromNetScan))
                {
                    this.tmrText = "Timeout Error";
                    base.ShowMessageTmr();
                    // Re-enables the login page so the password can be entered again after a
                    // failed attempt.
                    if (this.ActionNow == Action.ManufLogin)
                    {
                        this.ucManufLogOn.Enabled = true;
                    }
                    return;
                }

                // The form is disabled and marked as updating while the dialog is prepared; both
                // are restored below and in the catch.
                base.Enabled = false;
                this.SetUpdating(true);
                // The model name is appended only when varModelTitle is set; otherwise the title
                // ends after "Modbus ".
                this.tmrTitle = "CALRAVEL Driver for Smart1 Modbus " + (this.varModelTitle != null ? this.varModelTitle : "");

                // Any code not listed, including a zero value, gives "Unexpected Error".
                switch (CalraVelProtocolMessError)
                {
                    case CALRAVEL_ERR.CONNECTION_ERROR:
                        this.tmrText = "Connection Error";
                        break;
                    case CALRAVEL_ERR.DEVICE_DISCONNECTED:
                        this.tmrText = "Device Disconnected";
                        break;
                    case CALRAVEL_ERR.DEVICE_NOT_READY:
                        this.tmrText = "Device Not Ready";
                        break;
                    case CALRAVEL_ERR.INTERNAL_ERROR:
                        this.tmrText = "Internal Error";
                        break;
                    case CALRAVEL_ERR.NET_ERROR:
                        this.tmrText = "Network Error";
                        break;
                    case CALRAVEL_ERR.TIMEOUT:
                        this.tmrText = "Timeout Error";
                        break;
                    case CALRAVEL_ERR.UNSUPPORTED_DEVICE:
                        this.tmrText = "Unsupported Device";
                        break;
                    default:
                        this.tmrText = "Unexpected Error";
                        break;
                }

                this.tmrButtons = MessageBoxButtons.OK;
                this.tmrIcon = MessageBoxIcon.Exclamation;

                // First error shows the dialog and sets the flag; the next one skips the dialog
                // and clears it, so repeated errors in a row do not stack dialogs.
                if (bTimeOutErrShown == false)
                {
                    base.ShowMessageTmr();
                    bTimeOutErrShown = true;
                    this.SetUpdating(false);
                }
                else
                {
                    bTimeOutErrShown = false;
                    this.SetUpdating(false);
                }


                if (this.ActionNow == Action.ManufLogin)
                {
                    this.ucManufLogOn.Enabled = true;
                }

                // An error during real-time polling stops the polling and re-enables the real-time
                // page so the user can start it again.
                if (this.ActionNow == Action.RealTime && this._polling)
                {
                    this.bStopPollingClick();
                    this.ucRealTime.Enabled = true;
                }

                base.Enabled = true;
            }
            catch
            {
                // Any exception still leaves the form enabled and out of the updating state.
                this.SetUpdating(false);
                base.Enabled = true;
            }
        }

        /// <summary>
        /// Returns true when the var carries a non-zero error code, after stopping the monitor and
        /// showing the error. Error must be a CALRAVELException; any other type throws, and the
        /// catch then also reports true.
        /// </summary>
        private bool TimeoutRequest(MonitoredVar vTemp)
        {
            try
            {
                // A null Error or an ErrCode of zero counts as no error; an Error of another
                // exception type fails the cast and lands in the catch, which returns true.
                if (vTemp.Error != null && ((CALRAVELException)vTemp.Error).ErrCode != (CALRAVEL_ERR)0)
                {
                    _RetryCounter = 0;
                    // Monitoring stops before the dialog so the failing var is not polled again
                    // while the message is shown.
                    _dws.MonitorEnabled = false;
                    CalraVelProtocolMessError = ((CALRAVELException)vTemp.Error).ErrCode;
                    ShowMessageTmr();
                    return true;
                }

                return false;
            }
            catch
            {
                return true;
            }
        }

        /// <summary>
        /// Returns true when the write result carries an error; every such error is reported as
        /// TIMEOUT whatever its kind, and the write state and var list are cleared as well, unlike
        /// in TimeoutRequest.
        /// </summary>
        private bool TimeoutRequestWrite(ZabutLegacy.Calcara.TaskAsyncResult tarError)
        {
            try
            {
                if (tarError != null && tarError.Error != null)
                {
                    tarError = null;
                    _RetryCounter = 0;
                    SetWriting(false);
                    _dws.MonitorEnabled = false;
                    _dws.Vars.Clear();
                    CalraVelProtocolMessError = CALRAVEL_ERR.TIMEOUT;
                    ShowMessageTmr();
                    return true;
                }

                return false;
            }
            catch
            {
                return true;
            }
        }

        /// <summary>
        /// Sets the countdown deadline five minutes ahead, dropping milliseconds: the date part
        /// comes from the time five minutes ahead, year and time of day from now, then five minutes
        /// are added. At 10:00:30 on an ordinary day the deadline is 10:05:30.
        /// </summary>
        private void NewTimer()
        {
            newDate = DateTime.Now.ToString();

            DateTime newDateTime = Convert.ToDateTime(newDate);
            newDateTime = newDateTime.AddMinutes(5);

            finoa_piuCinqueMinuti = new DateTime(DateTime.Now.Year, newDateTime.Month, newDateTime.Day, DateTime.Now.Hour, DateTime.Now.Minute, DateTime.Now.Second);
            finoa_piuCinqueMinuti = finoa_piuCinqueMinuti.AddMinutes(5);

            DateTime adessoPlus10 = DateTime.Now;
            TimeSpan diff1 = finoa_piuCinqueMinuti.Subtract(adessoPlus10);
        }
        /// <summary>
        /// Draws the time left until finoa_piuCinqueMinuti on all countdown labels and, once it
        /// reaches zero or goes negative, stops the timer and acts on ActionNow and
        /// LoginOkManufactorer.
        /// </summary>
        public void AggiornaContatoreMinuti()
        {
            DateTime adessoPlus10 = DateTime.Now;

            TimeSpan diff1 = finoa_piuCinqueMinuti.Subtract(adessoPlus10);
            // AddSecWriting is taken off the remaining time only once, because it is reset to zero
            // right after.
            diff1 = diff1 - TimeSpan.FromSeconds(AddSecWriting);
            // Only the seconds and minutes parts of the span are used; hours are not shown, which
            // the five-minute deadline keeps at zero.
            long seconds = diff1.Seconds;

            if (AddSecWriting > 0)
            {
                AddSecWriting = 0;
            }
            
            long minutes = diff1.Minutes;

            // Minutes always get a leading "0" and seconds are padded to two digits: 4 min 7 s
            // gives "04:07". A span of -3 s gives "00:-3", which the expiry check below replaces
            // with "00:00".
            string outputmsg = "0" + minutes.ToString() + ":" + (seconds.ToString().Length == 1 ? ("0" + seconds.ToString()) : (seconds.ToString()));
            ucManufacturer.lbTimer5Minuti.Text = outputmsg;
            ucCalPT100.lbTimer5Minuti.Text = outputmsg;
            ucCalURT.lbTimer5Minuti.Text = outputmsg;
            ucCalPT100.lbTimer5Minuti.Text = outputmsg;
            ucCalWIZ_PT100.lbTimer5Minuti.Text = outputmsg;
            ucCalWIZ_Urt.lbTimer5Minuti.Text = outputmsg;

            // During the last minute (minutes part zero) the labels turn red; otherwise they are
            // lime and green.
            if (minutes == 0)
            {
                ucManufacturer.lbTimer5Minuti.ForeColor = Color.Red;
                ucCalPT100.lbTimer5Minuti.ForeColor = Color.Red;
                ucCalURT.lbTimer5Minuti.ForeColor = Color.Red;
                ucCalPT100.lbTimer5Minuti.ForeColor = Color.Red;
                ucCalWIZ_PT100.lbTimer5Minuti.ForeColor = Color.Red;
                ucCalWIZ_Urt.lbTimer5Minuti.ForeColor = Color.Red;

                ucManufacturer.lbTimer.ForeColor = Color.Red;
                ucManufacturer.lbTimer.Update();
                ucManufacturer.lbTimer.Refresh();
                ucCalPT100.lbTimer.ForeColor = Color.Red;
                ucCalPT100.lbTimer.Update();
                ucCalPT100.lbTimer.Refresh();
                ucCalURT.lbTimer.ForeColor = Color.Red;
                ucCalURT.lbTimer.Update();
                ucCalURT.lbTimer.Refresh();
                ucCalWIZ_PT100.lbTimer.ForeColor = Color.Red;
                ucCalWIZ_PT100.lbTimer.Update();
                ucCalWIZ_PT100.lbTimer.Refresh();
                ucCalWIZ_Urt.lbTimer.ForeColor = Color.Red;
                ucCalWIZ_Urt.lbTimer.Update();
                ucCalWIZ_Urt.lbTimer.Refresh();
            }
            else
            {
                ucManufacturer.lbTimer5Minuti.ForeColor = Color.Lime;
                ucCalPT100.lbTimer5Minuti.ForeColor = Color.Lime;
                ucCalURT.lbTimer5Minuti.ForeColor = Color.Lime;
                ucCalPT100.lbTimer5Minuti.ForeColor = Color.Lime;
                ucCalWIZ_PT100.lbTimer5Minuti.ForeColor = Color.Lime;
                ucCalWIZ_Urt.lbTimer5Minuti.ForeColor = Color.Lime;

                ucManufacturer.lbTimer.ForeColor = Color.Green;
                ucManufacturer.lbTimer.Update();
                ucManufacturer.lbTimer.Refresh();
                ucCalPT100.lbTimer.ForeColor = Color.Green;
                ucCalPT100.lbTimer.Update();
                ucCalPT100.lbTimer.Refresh();
                ucCalURT.lbTimer.ForeColor = Color.Green;
                ucCalURT.lbTimer.Update();
                ucCalURT.lbTimer.Refresh();
                ucCalWIZ_PT100.lbTimer.ForeColor = Color.Green;
                ucCalWIZ_PT100.lbTimer.Update();
                ucCalWIZ_PT100.lbTimer.Refresh();
                ucCalWIZ_Urt.lbTimer.ForeColor = Color.Green;
                ucCalWIZ_Urt.lbTimer.Update();
                ucCalWIZ_Urt.lbTimer.Refresh();
            }

            // Expiry means exactly zero, or either part negative, which happens when a tick lands
            // after the deadline.
            if ((seconds == 0 && minutes == 0) || (seconds < 0 || minutes < 0))
            {
                timerUrtBB.Stop();
                timerUrtBB.Enabled = false;

                ucManufacturer.lbTimer5Minuti.Text = "00:00";
                ucManufacturer.lbTimer5Minuti.Update();
                ucManufacturer.lbTimer5Minuti.Refresh();
                ucCalPT100.lbTimer5Minuti.Text = "00:00";
                ucCalPT100.lbTimer5Minuti.Update();
                ucCalPT100.lbTimer5Minuti.Refresh();
                ucCalURT.lbTimer5Minuti.Text = "00:00";
                ucCalURT.lbTimer5Minuti.Update();
                ucCalURT.lbTimer5Minuti.Refresh();
                ucCalPT100.lbTimer5Minuti.Text = "00:00";
                ucCalPT100.lbTimer5Minuti.Update();
                ucCalPT100.lbTimer5Minuti.Refresh();
                ucCalWIZ_PT100.lbTimer5Minuti.Text = "00:00";
                ucCalWIZ_PT100.lbTimer5Minuti.Update();
                ucCalWIZ_PT100.lbTimer5Minuti.Refresh();
                ucCalWIZ_Urt.lbTimer5Minuti.Text = "00:00";
                ucCalWIZ_Urt.lbTimer5Minuti.Update();
                ucCalWIZ_Urt.lbTimer5Minuti.Refresh();


                // In login mode the code waits four seconds, shows the login page, clears the
                // manufacturer fields, shows tab 8 and moves focus to the password box; errors
                // from SendKeys or Focus are ignored.
                if (ActionNow == Action.ManufLogin)
                {
                    // Blocks the calling thread for four seconds; DoEvents afterwards processes
                    // the messages queued meanwhile.
                    System.Threading.Thread.Sleep(4000);
                    Application.DoEvents();

                    LoginOkManufactorer = false;
                    SetUcVisible(ucManufLogOn.Name);
                    Application.DoEvents();

                    Application.DoEvents();
                    ResettaCampi(ucManufacturer.Name);
                    Application.DoEvents();

                    selectedTab = 8;
                    Tabs[selectedTab].Visible = true;
                    Tabs[selectedTab].Enabled = true;

                    try
                    {
                        Application.DoEvents();
                        SendKeys.Send("{TAB}");
                        Application.DoEvents();
                        ucManufLogOn.txtPwdURTBB.Focus();
                    }
                    catch { }
                }
                else if (LoginOkManufactorer && 
                        ActionNow != Action.CalWizard && 
                        ActionNow != Action.Calibration && 
                        ActionNow != Action.SetCalParams && 
                        ActionNow != Action.SetCalUrt_Full &&
                        ActionNow != Action.SetCalUrt_T &&
                        ActionNow != Action.SetCalUrt_UR)
                {
                    TimeManufactorerCalElapsed();
                }
                else
                {
                    // Otherwise (no login, or a login during a calibration action) the fields are
                    // reset, ManagePasswordManufacturer runs and a new five-minute countdown
                    // starts, so calibration can go on.
                    ResettaCampi(ucManufacturer.Name);
                    ManagePasswordManufacturer();

                    NewTimer();
                    timerUrtBB.Enabled = true;
                    timerUrtBB.Start();

                    // Only the calibration pages that are visible are re-enabled.
                    if (ucCalURT.Visible)
                    {
                        ucCalURT.Enabled = true;
                    }

                    if (ucCalPT100.Visible)
                    {
                        ucCalPT100.Enabled = true;
                    }
                }
            }
        }

        /// <summary>
        /// Stops the countdown, zeroes every countdown label, selects the third child of the fourth
        /// menu root and switches to the login page; the menu tree must have those nodes or the
        /// indexing throws.
        /// </summary>
        private void ViewManuLogin()
        {
            Application.DoEvents();

            timerUrtBB.Stop();
            timerUrtBB.Enabled = false;
            ucManufacturer.lbTimer5Minuti.Text = "00:00";
            ucManufacturer.lbTimer5Minuti.Update();
            ucManufacturer.lbTimer5Minuti.Refresh();
            ucCalPT100.lbTimer5Minuti.Text = "00:00";
            ucCalPT100.lbTimer5Minuti.Update();
            ucCalPT100.lbTimer5Minuti.Refresh();
            ucCalURT.lbTimer5Minuti.Text = "00:00";
            ucCalURT.lbTimer5Minuti.Update();
            ucCalURT.lbTimer5Minuti.Refresh();
            ucCalPT100.lbTimer5Minuti.Text = "00:00";
            ucCalPT100.lbTimer5Minuti.Update();
            ucCalPT100.lbTimer5Minuti.Refresh();
            ucCalWIZ_PT100.lbTimer5Minuti.Text = "00:00";
            ucCalWIZ_PT100.lbTimer5Minuti.Update();
            ucCalWIZ_PT100.lbTimer5Minuti.Refresh();
            ucCalWIZ_Urt.lbTimer5Minuti.Text = "00:00";
            ucCalWIZ_Urt.lbTimer5Minuti.Update();
            ucCalWIZ_Urt.lbTimer5Minuti.Refresh();
            Application.DoEvents();

            var n = tvMenu.Nodes[3];
            tvMenu.Nodes[3].Nodes[2].Expand();
            tvMenu.SelectedNode = (tvMenu.Nodes[3].Nodes[2]);
            tvMenu.Update();
            tvMenu.Refresh();

            LoginOkManufactorer = false;
            SetUcVisible(ucManufLogOn.Name);
            Application.DoEvents();

            // Waits 1.5 seconds after showing the login page before clearing the manufacturer
            // fields.
            Thread.Sleep(1500);
            Application.DoEvents();
            ResettaCampi(ucManufacturer.Name);

            selectedTab = 8;
            Tabs[selectedTab].Visible = true;
            Tabs[selectedTab].Enabled = true;
        }

        /// <summary>
        /// Ends the manufacturer session without switching page or stopping the timer.
        /// </summary>
        private void TimeManufactorerCalElapsed()
        {
            LoginOkManufactorer = false;
            ResettaCampi(ucManufacturer.Name);
        }

        #endregion

        #region Event Handler
        /// <summary>
        /// On each monitor update, first checks whether the 60-second window since _initTime has
        /// passed; if so, it runs the recovery for ActionNow, and some cases return before the base
        /// update runs.
        /// </summary>
        protected override void _dws_UpdateUI()
        {
            Application.DoEvents();

            // Strictly greater than: with _initTime at 10:00:00 the timeout applies from the first
            // update after 10:01:00.
            if (DateTime.Now > _initTime.AddSeconds(60))
            {
                this.TimeOutError = true;
                this.ucManufLogOn.txtPwdURTBB.Enabled = true;
                base.Enabled = true;

                Application.DoEvents();
                switch (ActionNow)
                {
                    // A failed terminal-resistor write puts the checkbox back to
                    // chbTerminalResistorChecked and returns ActionNow to Settings.
                    case Action.SettingsWritingTermRes:
                        ActionNow = Action.Settings;

                        MessageBox.Show("Errore di Scrittura RS485_TERM_EN.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);

                        this.ucSettings.chbTerminalResistor.Checked = chbTerminalResistorChecked;
                        return;
                    case Action.SettingsWriting:
                        ActionNow = Action.Settings;

                        MessageBox.Show("Scrittura Valori Parametri di Configurazione RS485 fallita. Ripetere la Procedura.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error);
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        return;
                    // ActionNow stays SetCalParams here; the login page is shown with an empty
                    // password and monitoring is stopped.
                    case Action.SetCalParams:
                        MessageBox.Show("Scrittura Valori Calibrazione fallita. Ripetere la Procedura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        ShowManuLogin();
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        return;
                    #region Calibrazione
                    
                        
                    // With no specific case, a visible calibration wizard restarts its reading
                    // through the stop and start forms, which also restamps _initTime for another
                    // 60 seconds.
                    default:
                        if (ucCalWIZ_PT100.Visible)
                        {
                            Read_PT100_OUT(true);
                            Read_PT100_OUT();
                            return;
                        }

                        if (ucCalWIZ_Urt.Visible)
                        {
                            // The var to read is picked by the exact label text; any other text
                            // falls through to the manufacturer check.
                            if (ucCalWIZ_Urt.lTipoSensore.Text == "SENSORE UMIDITA'")
                            {
                                Read_UR_OUT(true);
                                Read_UR_OUT();
                                return;
                            }

                            if (ucCalWIZ_Urt.lTipoSensore.Text == "SENSORE TEMPERATURA")
                            {
                                Read_T_OUT(true);
                                Read_T_OUT();
                                return;
                            }
                        }

                        // The loop checkbox is synced from _LoopEnabled: only the exact text
                        // "Attiva" checks it, anything else or null unchecks it.
                        if (ucManufacturer.Visible)
                        {
                            if (loopEnableClick)
                            {
                                loopEnableClick = false;
                            }
                            ucManufacturer.chbLoopEnabled.Checked = (_LoopEnabled == "Attiva" ? true : false);
                            this.bool_chbLoopEnabled = ucManufacturer.chbLoopEnabled.Checked;

                        }
                        break;
                    // A timed-out calibration wizard stops monitoring and writing and skips the
                    // base update.
                    case Action.CalWizard:
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);

                        return;

                    #endregion
                    
                    // A timed-out manufacturer operation restores the previous sensor type and
                    // returns ActionNow to ManufLogin, then goes on to the base update.
                    case Action.Manufactorer:
                        PulsantiManufactorer(true);
                        SetWriting(false);
                        ucManufacturer.cbSensorType.Text = previousSensorType;
                        ActionNow = Action.ManufLogin;
                        break;
                }
            }

            // Reached when there was no timeout or when the matching case breaks instead of
            // returning.
            Application.DoEvents();
            base._dws_UpdateUI();
            Application.DoEvents();

            this.ucManufLogOn.txtPwdURTBB.Enabled = true;
           
            Application.DoEvents();
        }
      
        /// <summary>
        /// Leaves the updating state, re-enables the controls, shows an empty focused password box
        /// and stops monitoring, so a new login starts from a clean state.
        /// </summary>
        private void ShowManuLogin()
        {
            Application.DoEvents();

            SetUpdating(false, 3);
            EnableCtls(true, 3);
            Application.DoEvents();

            base.Enabled = true;
            ucManufLogOn.Enabled = true;
            ucManufLogOn.txtPwdURTBB.Text = string.Empty;
            ucManufLogOn.txtPwdURTBB.Enabled = true;
            ucManufLogOn.txtPwdURTBB.Focus();
            ucManufLogOn.txtPwdURTBB.Select();

            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
        }
        #endregion

        #region Métodos

        /// <summary>
        /// Stops the countdown before nulling the page controls, because AggiornaContatoreMinuti
        /// reads them; base.Dispose runs even when the clearing throws.
        /// </summary>
        public void Dispose()
        {
            try
            {
                timerUrtBB.Stop();
                timerUrtBB.Enabled = false;
                _SensorType = null;
                _LoopEnabled = null;
                ucManufacturer = null;
                ucSettings = null;
                ucOverView = null;
                ucRealTime = null;
                ucOutput = null;
                ucLoop = null;
                ucManufLogOn = null;
                ucCalPT100 = null;
                ucCalURT = null;
                ucCalWIZ_PT100 = null;
                ucCalWIZ_Urt = null;
                _BaudRate = null;
                _Parity = null;
                PWD_Manufactorer_Digit = null;
                newDate = null;
                _DO1_TYPE_Value = null;
                _DO2_TYPE_Value = null;
                _LOOP1_TYPE_Value = null;
                _LOOP2_TYPE_Value = null;
                _LOOP1_BREAK_Value = null;
                _LOOP2_BREAK_Value = null;
                previousSensorSN = null;
                previousSensorType = null;
                SensorTypeManu = null;

                GC.Collect();
            }
            catch
            {
                GC.Collect();
            }

            base.Dispose();
        }

        #endregion

        #region DeviceWindow2

        /// <summary>
        /// Cross-thread checks are turned off for all controls in the process, not only this form.
        /// </summary>
        protected override void MyOnLoad()
        {
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = false;

            // Any exception during setup is swallowed, so a failure leaves the form partly built
            // with no message.
            try
            {
                Tabs.Add(ucLog);
                AddControls();

                // A new state starts with an empty var list and monitoring off; the Read_* methods
                // and the base class turn it on later.
                _dws = new DeviceWindowState();
                _dws.Vars.Clear();

                _dws.MonitorEnabled = false;
                // A fixed title is shown while LoadAfterModelDetecting runs, then replaced by
                // _title.
                _dws.Title = "Dispositivi URTBB";
                this.Text = _dws.Title;

                LoadAfterModelDetecting();

                _dws.Title = _title;
                this.Text = _dws.Title;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Copies the detected firmware version into the overview page's lFirmRev label.
        /// </summary>
        protected override void DoAfterFirmwareVersionDetect()
        {

            ucOv.lFirmRev.Text = this._firmwareVersion;
        }

        /// <summary>
        /// Empty override: nothing extra runs before the form closes.
        /// </summary>
        protected override void FormBeforeClosing()
        {
        }

        #endregion
    }
}
