/*
 * Drives the device window for Smart1 Modbus URT and PT100 boards. After model detection it sets
 * the title from the service's model code or from the address text, builds the navigation tree for
 * installer or admin logins, and turns tree selections into page switches. Pages are user controls
 * created in AddControls and stored in Tabs, and selectedTab indexes that list, so the order of
 * creation decides which control each page number shows. Opening Overview with no sensor type
 * known starts monitoring VAR_SENSOR_TYPE. Real Time, Setup, Settings and Manufacturer refuse to
 * open until _SensorType and _LoopEnabled hold recognised values. Page changes generally stop
 * monitoring and clear _dws.Vars, and a page whose data isn't loaded yet adds its own variable
 * group and turns monitoring back on.
 */
using CALRAVEL.Nodes;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using System;
using System.Windows.Forms;
using System.Linq;
using System.Configuration;
using System.Drawing;
using System.Runtime.Remoting.Lifetime;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fURTBB : DeviceWindow2
    {

        /// <summary>
        /// Sets the window title from the detected model. Net-scan sessions, and windows opened
        /// with no address text, map the service's DeviceModel code. Otherwise the model is
        /// inferred from the address text, which must contain "DM_URT" or "DM_PT100".
        /// </summary>
        protected override void LoadAfterModelDetecting()
        {
            base.LoadAfterModelDetecting();
            // Anything thrown while the service is queried sends control to the catch block, which
            // works out the title from the address text alone.
            try
            {

                // A net-scan session is noted on the window, and the service's retry count is
                // copied, before the model is resolved.
                if (_service.IsNetScan)
                {
                    _fromNetScan = true;
                    _netScanRetry = _service.NetScanRetry;
                }
                // Without an address text to read it from, the model is the device's own.
                if (_service.IsNetScan || string.IsNullOrWhiteSpace(_address))
                {
                    // Only the two known model codes give a title. Any other code sets null here,
                    // which becomes an empty string further down.
                    switch (_service.DeviceModel)
                    {
                        case "DM_URT":
                            {
                                varModelTitle = "URT-BB-A";
                            }
                            break;
                        case "DM_PT100":
                            {
                                varModelTitle = "RTD-BB-A";
                            }
                            break;
                        default:
                            {
                                varModelTitle = null;
                            }
                            break;
                    }
                }
                else
                {
                    if (_address == null)
                    {
                        varModelTitle = string.Empty;
                    }
                    else if (_address.ToString().TrimStart().TrimEnd().Trim().Length == 0)
                    {
                        varModelTitle = string.Empty;
                    }
                    else
                    {
                        // Contains is case-sensitive and DM_URT is tested first, so text holding
                        // both markers gives "URT-BB-A". Text with neither marker leaves
                        // varModelTitle unchanged.
                        if (_address.Contains("DM_URT"))
                        {
                            varModelTitle = "URT-BB-A";
                        }
                        else if (_address.Contains("DM_PT100"))
                        {
                            varModelTitle = "RTD-BB-A";
                        }
                    }
                }
            }
            catch
            {
                // Same rules as the address-text branch: null or blank text gives an empty title,
                // otherwise the DM_URT or DM_PT100 marker decides.
                if (_address == null)
                {
                    varModelTitle = string.Empty;
                }
                else if (_address.ToString().TrimStart().TrimEnd().Trim().Length == 0)
                {
                    varModelTitle = string.Empty;
                }
                else
                {
                    if (_address.Contains("DM_URT"))
                    {
                        varModelTitle = "URT-BB-A";
                    }
                    else if (_address.Contains("DM_PT100"))
                    {
                        varModelTitle = "RTD-BB-A";
                    }
                }
            }
            // A null title would otherwise be concatenated as nothing; forcing "" keeps the
            // fallback explicit. Either way an unknown model yields "Smart1 Modbus " with a
            // trailing space.
            if (varModelTitle == null)
            {
                varModelTitle = "";
            }
            // Example: DM_PT100 gives _model "Smart1 Modbus RTD-BB-A" and _title "CALRAVEL Driver
            // for Smart1 Modbus RTD-BB-A". The header label, _dws.Title and the window caption all
            // show the _model text.
            _model = "Smart1 Modbus " + varModelTitle;
            lblHeader.Text = _model;
            _dws.Title = _model;
            Text = _dws.Title;
            _modelVerbose = _model;
            _title = "CALRAVEL Driver for Smart1 Modbus " + varModelTitle;
        }

        /// <summary>
        /// Empty override with no base call, so firmware version and serial number passed in are
        /// not shown by this window.
        /// </summary>
        protected override void UpdateManufacturerUI(string firmwareVersion, string serialNumber)
        {
        }
        /// <summary>
        /// Sensor type and loop state as text. Page navigation compares them against "Urt Singola",
        /// "Urt Doppia" or "PT100", and against "Attiva" or "Disattiva".
        /// </summary>
        protected string _SensorType = string.Empty;
        protected string _LoopEnabled = string.Empty;
        string _LOOP1_TYPE_Value = string.Empty;
        string _LOOP2_TYPE_Value = string.Empty;
        /// <summary>
        /// Loop and digital-output numeric settings start at -2001, and the matching string fields
        /// start empty.
        /// </summary>
        decimal _LOOP1_LOW_Value = -2001;
        decimal _LOOP2_LOW_Value = -2001;
        decimal _LOOP1_HIGH_Value = -2001;
        decimal _LOOP2_HIGH_Value = -2001;
        string _LOOP1_BREAK_Value = string.Empty;
        string _LOOP2_BREAK_Value = string.Empty;
        string _DO1_TYPE_Value = string.Empty;
        string _DO2_TYPE_Value = string.Empty;
        decimal _DO1_THRESHOLD_Value = -2001;
        decimal _DO1_HYSTERESIS_Value = -2001;
        decimal _DO2_THRESHOLD_Value = -2001;
        decimal _DO2_HYSTERESIS_Value = -2001;
        /// <summary>
        /// Communication settings; the int fields start at -1 and the strings empty.
        /// </summary>
        int _DeviceID = -1;
        string _BaudRate = string.Empty;
        int _DataBits = -1;
        string _Parity = string.Empty;
        string _StopBit = string.Empty;
        int _TerminalResistor = -1;

        public string SensorTypeManu = string.Empty;
        /// <summary>
        /// Last password register value. It is written back as text by the parameterless
        /// ManagePasswordManufacturer and loaded into the manufacturer page's numeric field. Its
        /// starting value is -1.
        /// </summary>
        public int PWD_Manufactorer_Reading = -1;

        string _SensorSN = string.Empty;

        int _PASSWORD_SET_Value = -1;

        /// <summary>
        /// Calibration gains start at 1.
        /// </summary>
        public float _PT100_GAIN_Value = 1;
        public float _URT_UR_GAIN_Value = 1;
        public float _URT_T_GAIN_Value = 1;




        /// <summary>
        /// The timer is switched off right after the designer setup, so its tick handler can't run
        /// until something enables it. The Load handler switches it off again.
        /// </summary>
        public fURTBB()
        {
            InitializeComponent();
            timerUrtBB.Enabled = false;
        }

        /// <summary>
        /// Installer menu: the tree is trimmed back to its first node, then Overview and the data
        /// acquisition and configuration branches are added, without a Manufacturer entry.
        /// </summary>
        protected override void LoginInstaller()
        {
            _model = "Smart1 Modbus " + varModelTitle;
            ResetMenu();
            tvMenu.Nodes.Add("Overview");
            AddDataAcquisitionNodes();
        }

        /// <summary>
        /// Admin menu: identical to the installer menu except that the Configuration branch also
        /// gets a Manufacturer node.
        /// </summary>
        protected override void LoginAdmin()
        {
            _model = "Smart1 Modbus " + varModelTitle;
            ResetMenu();
            tvMenu.Nodes.Add("Overview");
            AddDataAcquisitionNodes(true);

        }

        /// <summary>
        /// Keeps the given password in PWD_Manufactorer_Digit, sends it to the device, and then
        /// enables the form again.
        /// </summary>
        public void ManagePasswordManufacturer(string PWD)
        {
            PWD_Manufactorer_Digit = PWD;
            WriteManuPWD(PWD_Manufactorer_Digit);
            Enabled = true;
        }

        /// <summary>
        /// Resends the last value read from the password register, converted to text; if no value
        /// was ever read, "-1" is sent.
        /// </summary>
        public void ManagePasswordManufacturer()
        {
            WriteManuPWD(PWD_Manufactorer_Reading.ToString());
        }

        /// <summary>
        /// Monitoring is stopped and the watched variables dropped before the write, so no polled
        /// variable is read alongside VAR_PASSWORD_CTRL.
        /// </summary>
        void WriteManuPWD(string PWD)
        {
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();

            WriteInit("VAR_PASSWORD_CTRL", PWD);
        }

        /// <summary>
        /// Removes every top-level node after the first, always at index 1. Example: with 4 nodes
        /// it removes three times and leaves only node 0.
        /// </summary>
        private void ResetMenu()
        {
            if (tvMenu.Nodes.Count > 1)
            {
                do
                {
                    tvMenu.Nodes.RemoveAt(1);
                } while (!(tvMenu.Nodes.Count <= 1));
            }
        }

        /// <summary>
        /// Builds "Data Acquisition &gt; Real Time" and "Configuration &gt; Setup, Settings".
        /// </summary>
        protected void AddDataAcquisitionNodes()
        {
            tvMenu.Nodes.Add("Data Acquisition").Nodes.Add("Real Time");
            var nc = tvMenu.Nodes.Add("Configuration");
            nc.Nodes.Add("Setup");
            nc.Nodes.Add("Settings");
            // After ResetMenu and the Overview node, index 1 is the Overview node. selectedTab is
            // set to 1 to match it, which is the value the Overview case checks to skip a repeat
            // switch.
            tvMenu.SelectedNode = tvMenu.Nodes[1];
            selectedTab = 1;
        }

        /// <summary>
        /// Same tree as the parameterless overload. When admin is true, the Configuration branch
        /// also gets a Manufacturer node.
        /// </summary>
        protected void AddDataAcquisitionNodes(bool admin)
        {
            tvMenu.Nodes.Add("Data Acquisition").Nodes.Add("Real Time");
            var nc = tvMenu.Nodes.Add("Configuration");
            nc.Nodes.Add("Setup");
            nc.Nodes.Add("Settings");
            if (admin)
            { nc.Nodes.Add("Manufacturer"); }
            tvMenu.SelectedNode = tvMenu.Nodes[1];
            selectedTab = 1;
        }




        /// <summary>
        /// Tick handler that only forwards to AggiornaContatoreMinuti.
        /// </summary>
        private void timerUrt_Tick(object sender, EventArgs e)
        {
            AggiornaContatoreMinuti();
        }
        /// <summary>
        /// Keeps the timer off when the form loads.
        /// </summary>
        private void fURTBB_Load(object sender, EventArgs e)
        {
            timerUrtBB.Enabled = false;
        }

        /// <summary>
        /// Routes a tree node name to its page. Login, Overview and Manufacturer are handled here.
        /// Every other name stops polling, runs the three output reads, and goes to MenuSelectElse.
        /// A case whose page is already selected does nothing.
        /// </summary>
        protected override void MenuSelect(string node)
        {
            _model = "Smart1 Modbus " + varModelTitle;

            // The loop state is copied from the monitored variable before any case clears
            // _dws.Vars. If the variable isn't being watched, the previous _LoopEnabled stays.
            if (_dws.Vars.ContainsKey("VAR_LOOP_ENABLED"))
            {
                _LoopEnabled = _dws.Vars["VAR_LOOP_ENABLED"].Value.ToString();
            }
            MenuSelectInit(node);
            switch (node)
            {
                case "Login":
                    {
                        // Page 0 is already showing, so nothing is done.
                        if (selectedTab == 0) { break; }


                        bTimeOutErrShown = false;
                        ucOverView.pbWarning.Visible = false;

                        // Application.DoEvents lets the UI handle pending messages between the
                        // blocking steps: stopping polling and reading the PT100, humidity and
                        // temperature outputs.
                        Application.DoEvents();
                        StopPolling();

                        Application.DoEvents();
                        Read_PT100_OUT(true);
                        Application.DoEvents();
                        Read_UR_OUT(true);
                        Application.DoEvents();
                        Read_T_OUT(true);
                        Application.DoEvents();
                        // Clearing _SensorType and _LoopEnabled forces Overview to read the sensor
                        // type again. Until then the other pages refuse to open.
                        ActionNow = Action.InitLogin;
                        _dws.MonitorEnabled = false; ;
                        _dws.Vars.Clear();
                        SetUcVisible("LOGIN");
                        _SensorType = string.Empty;
                        _LoopEnabled = string.Empty;
                        _dws.Vars.Clear();

                        ResettaCampi("ucGeneric_Overview");
                        ResettaCampi("ucGeneric_RealTime");
                        // The current tab must be hidden before selectedTab changes, because
                        // Tabs[selectedTab] refers to the old page until the assignment.
                        Tabs[selectedTab].Visible = false;
                        selectedTab = 0;
                        Tabs[selectedTab].Visible = true;
                        _dws.MonitorEnabled = false;




                    }
                    break;


                case "Overview":
                    {
                        // Page 1 is already showing.
                        if (selectedTab == 1) { break; }

                        bTimeOutErrShown = false;
                        Application.DoEvents();
                        StopPolling();
                        Application.DoEvents();
                        Read_PT100_OUT(true);
                        Application.DoEvents();
                        Read_UR_OUT(true);
                        Application.DoEvents();
                        Read_T_OUT(true);
                        Application.DoEvents();
                        ActionNow = Action.Overview;
                        _dws.MonitorEnabled = false; ;
                        _dws.Vars.Clear();
                        SetUcVisible("ucGeneric_Overview");
                        Application.DoEvents();
                        Tabs[selectedTab].Visible = false;
                        selectedTab = 1;
                        Tabs[selectedTab].Visible = true;
                        // The sensor type is fetched only when it isn't known yet. The form is
                        // disabled, SetUpdating is called with 3, a single VAR_SENSOR_TYPE
                        // variable is watched, and _initTime records when the wait started.
                        if (_SensorType == string.Empty)
                        {
                            Application.DoEvents();
                            SetUpdating(true, 3);
                            Application.DoEvents();
                            base.Enabled = false;

                            if (!_dws.Vars.ContainsKey("VAR_SENSOR_TYPE"))
                            {
                                _dws.Vars.Add("VAR_SENSOR_TYPE", new MonitoredVar("VAR_SENSOR_TYPE", _address, _service));
                            }
                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true;
                        }
                    }
                    break;
                // LOGIN MANUFACTORER
                case "Manufacturer":
                    {
                        // Manufacturer needs a recognised sensor type and loop state, normally
                        // obtained through Overview. Either failure shows the same "Sensor Type"
                        // warning on the real-time control and leaves the page unchanged.
                        if (_SensorType != "Urt Singola" && _SensorType != "Urt Doppia" && _SensorType != "PT100")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }
                        if (_LoopEnabled != "Disattiva"  &&  _LoopEnabled != "Attiva")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }

                        // ActionNow is set before polling stops and the outputs are read, unlike
                        // the Login and Overview cases.
                        bTimeOutErrShown = false;
                        ActionNow = Action.ManufLogin;
                        Application.DoEvents();
                        StopPolling();
                        Application.DoEvents();
                        Read_PT100_OUT(true);
                        Application.DoEvents();
                        Read_UR_OUT(true);
                        Application.DoEvents();
                        Read_T_OUT(true);
                        Application.DoEvents();
                        // LoginOkManufactorer decides between opening the manufacturer page
                        // directly and showing the manufacturer login control.
                        if (LoginOkManufactorer)
                        {
                            Application.DoEvents();
                            SetUpdating(false, 3);
                            EnableCtls(true, 3);
                            Application.DoEvents();
                            base.Enabled = true;
                            _dws.MonitorEnabled = false; 
                            _dws.Vars.Clear();
                            // Tab 8 is hidden but left enabled, then tab 5 is shown. selectedTab
                            // ends at 5.
                            selectedTab = 8;
                            Tabs[selectedTab].Visible = false;
                            Tabs[selectedTab].Enabled = true; 
                            SetUcVisible(ucManufacturer.Name);
                            Enabled = true;
                            selectedTab = 5;
                            Tabs[selectedTab].Visible = true;
                            Tabs[selectedTab].Enabled = true;
                            ucOutput.Visible = false;

                                // The manufacturer controls are filled from the SensorType and
                                // LoopEnabled members rather than the underscore fields. The
                                // checkbox is ticked only for "Attiva", and SensorTypeManu takes
                                // the combo text after the selection.
                                ucManufacturer.cbSensorType.SelectedItem = SensorType;
                                SensorTypeManu = ucManufacturer.cbSensorType.Text;
                                ucManufacturer.chbLoopEnabled.Checked = LoopEnabled == "Attiva" ? true : false;
                                ucManufacturer.nuUpPwdRegister.Value = PWD_Manufactorer_Reading;
                        }
                        else
                        {
                            _dws.MonitorEnabled = false;
                            _dws.Vars.Clear();
                            if (!LoginOkManufactorer)
                            {

                                // The login control is shown and tab 8 becomes the selected page.
                                SetUcVisible(ucManufLogOn.Name);
                                Tabs[selectedTab].Visible = false;
                                selectedTab = 8;
                                Tabs[selectedTab].Visible = true;
                                Tabs[selectedTab].Enabled = true;
                                Tabs[selectedTab].Refresh();
                                Enabled = true;
                                // Focus is put on the password box in several ways, then SendKeys
                                // sends one Tab keystroke to the active window, which moves focus
                                // on from wherever it landed.
                                ucManufLogOn.txtPwdURTBB.Focus();
                                ucManufLogOn.txtPwdURTBB.Select();
                                ucManufLogOn.txtPwdURTBB.TabStop = true;
                                ucManufLogOn.txtPwdURTBB.TabIndex = 0;
                                ucManufLogOn.Update();
                                ucManufLogOn.txtPwdURTBB_Focus();
                                ucManufLogOn.txtPwdURTBB.Select();
                                System.Windows.Forms.SendKeys.Send("{TAB}");
                            }
                            else
                            {

                                SetUcVisible(ucManufacturer.Name);
                                selectedTab = 5;
                                Tabs[selectedTab].Visible = true;
                                Tabs[selectedTab].Enabled = true;


                            }
                        }
                    }
                    break;

                // Polling is stopped here before bTimeOutErrShown is reset, and there is no
                // DoEvents between StopPolling and the first read.
                default:
                    {
                        StopPolling();
                        bTimeOutErrShown = false;
                        Read_PT100_OUT(true);
                        Application.DoEvents();
                        Read_UR_OUT(true);
                        Application.DoEvents();
                        Read_T_OUT(true);
                        Application.DoEvents();
                        // Node names not matched by MenuSelectElse lead to no further action
                        // beyond the stop and reads above.
                        MenuSelectElse(node);
                    }
                    break;
            }
        }

        /// <summary>
        /// Handles Real Time, Setup and Settings. Each case skips when its page is already selected
        /// and refuses to continue without a recognised sensor type and loop state.
        /// </summary>
        protected override void MenuSelectElse(string node)
        {
            _model = "Smart1 Modbus " + varModelTitle;

            switch (node)
            {
                // Page 2 is already showing.
                case "Real Time":
                    {
                        if (selectedTab == 2)
                        {
                            break;
                        }
                        // ActionNow and the visible control are set before the checks below, so
                        // they change even when a check stops the switch.
                        ActionNow = Action.RealTime;
                        SetUcVisible("ucGeneric_RealTime");

                        if (_SensorType != "Urt Singola" && _SensorType != "Urt Doppia" && _SensorType != "PT100")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }
                        if (_LoopEnabled != "Disattiva" && _LoopEnabled != "Attiva")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }
                        bTimeOutErrShown = false;

                        // Real Time starts no monitoring here. Its labels are filled by
                        // AggiornaRealTime querying the service.
                        _dws.MonitorEnabled = false; 
                        _dws.Vars.Clear();

                        ucRealTime.lSensorTypeValue.Text = _SensorType;
                        Tabs[selectedTab].Visible = false;
                        selectedTab = 2;
                        Tabs[selectedTab].Visible = true;
                        Tabs[selectedTab].Enabled = true;



                        // A PT100 sensor has no humidity reading, so humidity and dew point labels
                        // and units are hidden. Any other accepted type shows them.
                        if (_SensorType == "PT100")
                        {
                            ucRealTime.lUR.Visible = false;
                            ucRealTime.lURValue.Visible = false;
                            ucRealTime.lUmUR.Visible = false;
                            ucRealTime.lDewPoint.Visible = false;
                            ucRealTime.lDewPoint_Value.Visible = false;
                            ucRealTime.lUmDewPoint.Visible = false;
                        }
                        else
                        {
                            ucRealTime.lUR.Visible = true;
                            ucRealTime.lURValue.Visible = true;
                            ucRealTime.lUmUR.Visible = true;
                            ucRealTime.lDewPoint.Visible = true;
                            ucRealTime.lDewPoint_Value.Visible = true;
                            ucRealTime.lUmDewPoint.Visible = true;
                        }

                        // The two label pairs are shared. With loops off they show DO1 and DO2
                        // type and status, and the scaled-unit labels are hidden. Otherwise they
                        // show loop type and scaled value, with units visible. AggiornaRealTime
                        // picks the matching variables the same way.
                        if (_LoopEnabled == "Disattiva")
                        {
                            // DO1
                            ucRealTime.lDo1Type.Visible = true;
                            ucRealTime.lDo1Type.Text = "DO1 Type";
                            ucRealTime.lDo1TypeValue.Visible = true;
                            ucRealTime.lDo1Status.Visible = true;
                            ucRealTime.lDo1Status.Text = "DO1 Status";
                            ucRealTime.lDo1StatusValue.Visible = true;
                            // Do2
                            ucRealTime.lDo2Type.Visible = true;
                            ucRealTime.lDo2Type.Text = "DO2 Type";
                            ucRealTime.lDo2TypeValue.Visible = true;
                            ucRealTime.lDo2Status.Visible = true;
                            ucRealTime.lDo2Status.Text = "DO2 Status";
                            ucRealTime.lDo2StatusValue.Visible = true;

                            ucRealTime.lUmLoop2Scaled.Visible = false;
                            ucRealTime.lUmLoop1Scaled.Visible = false;
                        }
                        else
                        {
                            // Loop 1
                            ucRealTime.lDo1Type.Visible = true;
                            ucRealTime.lDo1Type.Text = "Loop 1 Type";
                            ucRealTime.lDo1TypeValue.Visible = true;
                            ucRealTime.lDo1Status.Visible = true;
                            ucRealTime.lDo1Status.Text = "Loop 1 Scaled";
                            ucRealTime.lDo1StatusValue.Visible = true;
                            // Loop 2
                            ucRealTime.lDo2Type.Visible = true;
                            ucRealTime.lDo2Type.Text = "Loop 2 Type";
                            ucRealTime.lDo2TypeValue.Visible = true;
                            ucRealTime.lDo2Status.Visible = true;
                            ucRealTime.lDo2Status.Text = "Loop 2 Scaled";
                            ucRealTime.lDo2StatusValue.Visible = true;

                            ucRealTime.lUmLoop2Scaled.Visible = true;
                            ucRealTime.lUmLoop1Scaled.Visible = true;
                        }
                    }
                    break;

                case "Setup":
                    {
                        // Page 3 is already showing.
                        if (selectedTab == 3)
                        {
                            break;
                        }

                        if (_SensorType != "Urt Singola" && _SensorType != "Urt Doppia" && _SensorType != "PT100")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }
                        if (_LoopEnabled != "Disattiva" && _LoopEnabled != "Attiva")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }

                        bTimeOutErrShown = false;
                        ActionNow = Action.Setup;
                        _dws.MonitorEnabled = false; 
                        _dws.Vars.Clear();
                        // An active loop selects the loop setup control and hides the output
                        // control; "Disattiva" does the reverse. The new page is shown through the
                        // control itself, not through Tabs[3].Visible.
                        if (_LoopEnabled == "Attiva")
                        {
                            SetUcVisible("ucSetupLoop");
                            Tabs[selectedTab].Visible = false;
                            selectedTab = 3;
                            ucOutput.Visible = false;
                            ucLoop.Visible = true;
                            ucLoop.Enabled = true;
                            ucOutput.Visible = false;
                            // The read starts only when DatiSetupLoaded is false. The control
                            // prepares itself, the form is disabled, and the VARS_FD_SETUP_LOOP
                            // group is watched with _initTime stamped.
                            if (!DatiSetupLoaded)
                            {
                                ucLoop.LoadAfterReading(this);

                                base.Enabled = false;
                                Application.DoEvents();
                                SetUpdating(true, 4);
                                Application.DoEvents();
                                _dws.Vars.Add("VARS_FD_SETUP_LOOP", new MonitoredVar("VARS_FD_SETUP_LOOP", _address, _service));

                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;


                            }
                        }
                        else if (_LoopEnabled == "Disattiva")

                        {
                            // Output setup counterpart: same steps, but it watches
                            // VARS_FD_SETUP_OUTPUT.
                            SetUcVisible("ucSetupOutput");
                            Tabs[selectedTab].Visible = false;
                            selectedTab = 3;
                            ucLoop.Visible = false;
                            ucOutput.Visible = true;
                            ucOutput.Enabled = true;
                            if (!DatiSetupLoaded)
                            {

                                ucOutput.LoadAfterReading(this);

                                base.Enabled = false;
                                Application.DoEvents();
                                SetUpdating(true, 4);
                                Application.DoEvents();
                                _dws.Vars.Add("VARS_FD_SETUP_OUTPUT", new MonitoredVar("VARS_FD_SETUP_OUTPUT", _address, _service));

                                _initTime = DateTime.Now;
                                _dws.MonitorEnabled = true;
                            }
                        }
                    }
                    break;

                // Page 4 is already showing.
                case "Settings":
                    {
                        if (selectedTab == 4)
                        {
                            break;
                        }

                        if (_SensorType != "Urt Singola" && _SensorType != "Urt Doppia" && _SensorType != "PT100")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }
                        if (_LoopEnabled != "Disattiva" && _LoopEnabled != "Attiva")
                        {
                            Warning_Error_Messages(ucRealTime.Name, "Sensor Type", true);
                            break;
                        }

                        bTimeOutErrShown = false;
                        ActionNow = Action.Settings;
                        SetUcVisible("ucGeneric_Settings");
                        Tabs[selectedTab].Visible = false;
                        selectedTab = 4;
                        Tabs[selectedTab].Visible = true;
                        Tabs[selectedTab].Enabled = true;

                        Application.DoEvents();
                        // SetUpdating(true, 5) runs even when the settings are already loaded;
                        // only the read below depends on DatiSettingsLoaded.
                        SetUpdating(true, 5);
                        Application.DoEvents();
                        SetUcVisible("ucGeneric_Settings");
                        // Unlike Setup, monitoring is stopped and _dws.Vars cleared only when a
                        // fresh settings read starts. VARS_FD_SETTINGS is then the only watched
                        // group.
                        if (!DatiSettingsLoaded)
                        {

                            base.Enabled = false;
                            _dws.MonitorEnabled = false; 
                            _dws.Vars.Clear();

                            _dws.Vars.Add("VARS_FD_SETTINGS", new MonitoredVar("VARS_FD_SETTINGS", _address, _service));

                            _initTime = DateTime.Now;
                            _dws.MonitorEnabled = true; 
                        }
                    }
                    break;
            }


        }


        /// <summary>
        /// Puts dash placeholders into the labels of the named control. An unknown name does
        /// nothing, and any exception is swallowed.
        /// </summary>
        public void ResettaCampi(string userControl)
        {
            try
            {
                switch (userControl)
                {
                    case "ucGeneric_Overview":
                        {
                            ucOverView.lModuloNameValue.Text = "---------------------------";
                            ucOverView.lFirmwareRevisionValue.Text = "---------------------------";
                            ucOverView.lHardwareRevisionValue.Text = "---------------------------";
                            ucOverView.lUniqueID_Value.Text = "---------------------------";
                            ucOverView.lSensorSN_Value.Text = "---------------------------";
                            ucOverView.lDeviceID_Value.Text = "---------------------------";
                        }
                        break;

                    case "ucGeneric_RealTime":
                        {
                            ucRealTime.lSensorTypeValue.Text = "---------------------------";
                            ucRealTime.lURValue.Text = "---------------------------";
                            ucRealTime.lTempValue.Text = "---------------------------";
                            ucRealTime.lDewPoint_Value.Text = "---------------------------";
                            ucRealTime.lDo1TypeValue.Text = "---------------------------";
                            ucRealTime.lDo1StatusValue.Text = "---------------------------";
                            ucRealTime.lDo2TypeValue.Text = "---------------------------";
                            ucRealTime.lDo2StatusValue.Text = "---------------------------";
                        }
                        break;

                    // The manufacturer case resets timer label colours instead of text: the
                    // five-minute labels go lime and the other timer labels go green, on the
                    // manufacturer page and the four calibration controls.
                    case "ucManufactorer":
                        {
                            ucCalPT100.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
                            ucCalURT  .lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
                            ucCalWIZ_PT100.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
                            ucCalWIZ_Urt.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;

                            ucManufacturer.lbTimer.ForeColor = System.Drawing.Color.Green;
                            ucCalPT100.lbTimer.ForeColor = System.Drawing.Color.Green;
                            ucCalURT.lbTimer.ForeColor = System.Drawing.Color.Green;
                            ucCalWIZ_PT100.lbTimer.ForeColor = System.Drawing.Color.Green;
                            ucCalWIZ_Urt.lbTimer.ForeColor = System.Drawing.Color.Green;
                        }
                        break;
                }
            }
            catch { }
        }

        /// <summary>
        /// Reads current values by variable name through _service.GetVarProp on each call. Any
        /// exception, such as a null property value hitting ToString, stops at that label and is
        /// swallowed. Earlier labels keep their new text and later ones keep the old.
        /// </summary>
        private void AggiornaRealTime()
        {
            try
            {
                // Both URT variants read VAR_T_OUT, while PT100 reads VAR_PT100_OUT. An
                // unrecognised type leaves the type and temperature labels as they were.
                switch (_SensorType)
                {
                    case "Urt Singola":
                        {
                            ucRealTime.lSensorTypeValue.Text = "URT Singola";
                            ucRealTime.lTempValue.Text = _service.GetVarProp(_address, "VAR_T_OUT", "Value").ToString();
                        }
                        break;
                    case "Urt Doppia":
                        {
                            ucRealTime.lSensorTypeValue.Text = "URT Doppia";
                            ucRealTime.lTempValue.Text = _service.GetVarProp(_address, "VAR_T_OUT", "Value").ToString();
                        }
                        break;
                    case "PT100":
                        {
                            ucRealTime.lSensorTypeValue.Text = "PT100";
                            ucRealTime.lTempValue.Text = _service.GetVarProp(_address, "VAR_PT100_OUT", "Value").ToString();
                        }
                        break;

                }
                // Humidity and dew point are read for every sensor type, including PT100, whose
                // labels are hidden on the page.
                ucRealTime.lURValue.Text = _service.GetVarProp(_address, "VAR_UR_OUT", "Value").ToString();
                ucRealTime.lDewPoint_Value.Text = _service.GetVarProp(_address, "VAR_DP_OUT", "Value").ToString();
                // The two label pairs show the digital outputs while the loops are off, as their captions say.
                bool outputs = _LoopEnabled == "Disattiva";
                // Example: _LoopEnabled "Attiva" reads VAR_LOOP1_TYPE and VAR_LOOP1_MA. An empty
                // _LoopEnabled also takes the loop variables, because only "Disattiva" selects the
                // outputs.
                ucRealTime.lDo1TypeValue.Text = _service.GetVarProp(_address, outputs ? "VAR_DO1_TYPE" : "VAR_LOOP1_TYPE", "Value").ToString();
                ucRealTime.lDo1StatusValue.Text = _service.GetVarProp(_address, outputs ? "VAR_DO1_STATUS" : "VAR_LOOP1_MA", "Value").ToString();
                ucRealTime.lDo2TypeValue.Text = _service.GetVarProp(_address, outputs ? "VAR_DO2_TYPE" : "VAR_LOOP2_TYPE", "Value").ToString();
                ucRealTime.lDo2StatusValue.Text = _service.GetVarProp(_address, outputs ? "VAR_DO2_STATUS" : "VAR_LOOP2_MA", "Value").ToString();

            }
            catch { }
        }
        /// <summary>
        /// Controls are appended to Tabs after whatever the base class adds, in this order. Moving
        /// a line shifts the index of every control after it, and the selectedTab numbers used by
        /// the menu handlers depend on those indexes.
        /// </summary>
        protected override void AddControls()
        {
            base.AddControls();

            ucOverView = new ucGeneric_Overview();

            AddSingleControl(ucOverView);

            ucRealTime = new ucGeneric_RealTime(this);

            AddSingleControl(ucRealTime);

            ucSettings = new ucGeneric_Settings(this);

            AddSingleControl(ucSettings);

            ucManufacturer = new ucManufactorer(this);

            AddSingleControl(ucManufacturer);

            ucOutput = new ucSetupOutput();

            AddSingleControl(ucOutput);

            ucLoop = new ucSetupLoop(this);

            AddSingleControl(ucLoop);

            ucManufLogOn = new ucManufLogin(this);

            AddSingleControl(ucManufLogOn);


            ucCalPT100 = new ucCalibration_PT100(this);

            AddSingleControl(ucCalPT100);

            ucCalURT = new ucCalibration_URT(this);

            AddSingleControl(ucCalURT);

            ucCalWIZ_PT100 = new ucCalWizard_PT100(this);

            AddSingleControl(ucCalWIZ_PT100);


            ucCalWIZ_Urt = new ucCalWizard_Urt(this);

            AddSingleControl(ucCalWIZ_Urt);

        }

        /// <summary>
        /// Each control gets a Tabs index and a place in pData, and starts hidden until a page
        /// switch shows it.
        /// </summary>
        void AddSingleControl(UserControl uc)
        {
            Tabs.Add(uc); pData.Controls.Add(uc); uc.Visible = false;
        }
    }
}
