/*
 * Holds the LoRaWAN device window's cached settings and runs its lifetime: construction, load,
 * model detection, menu building after installer or admin login, the manufacturer password write,
 * and the 60-second timeout handling inside UI updates. MyOnLoad creates the shared _dws state
 * with monitoring off, then LoadAfterModelDetecting fills the model and title fields that MyOnLoad
 * copies to the window caption. Each UI update first checks whether 60 seconds have passed since
 * _initTime. If so, it unwinds the current ActionNow before the base update runs, and several
 * branches return without running it. Login methods rebuild the tree menu, keeping only its first
 * root node.
 */
using System;
using System.Windows.Forms;
using CALRAVEL;
using CALRAVEL.Nodes.Devices;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;
using ZabutLegacy.Adranon;
using System.Linq;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    public partial class fLoRaWAN : DeviceWindow2, IDisposable
    {
        /// <summary>
        /// _LoopEnabled is compared with "Attiva" on timeout to restore the loop-enabled checkbox
        /// on the manufacturer page.
        /// </summary>
        protected string _SensorType = string.Empty;
        protected string _LoopEnabled = string.Empty;

        private string _LOOP1_TYPE_Value = string.Empty;
        private string _LOOP2_TYPE_Value = string.Empty;
        /// <summary>
        /// Decimal loop and output settings start at -2001, and the integer settings below start at
        /// -1, rather than at zero.
        /// </summary>
        private decimal _LOOP1_LOW_Value = new decimal(-2001);
        private decimal _LOOP2_LOW_Value = new decimal(-2001);
        private decimal _LOOP1_HIGH_Value = new decimal(-2001);
        private decimal _LOOP2_HIGH_Value = new decimal(-2001);
        private string _LOOP1_BREAK_Value = string.Empty;
        private string _LOOP2_BREAK_Value = string.Empty;
        private string _DO1_TYPE_Value = string.Empty;
        private string _DO2_TYPE_Value = string.Empty;
        private decimal _DO1_THRESHOLD_Value = new decimal(-2001);
        private decimal _DO1_HYSTERESIS_Value = new decimal(-2001);
        private decimal _DO2_THRESHOLD_Value = new decimal(-2001);
        private decimal _DO2_HYSTERESIS_Value = new decimal(-2001);

        private int _DeviceID = -1;

        private string _BaudRate = string.Empty;
        private int _DataBits = -1;
        private string _Parity = string.Empty;
        private string _StopBit = string.Empty;
        private int _TerminalResistor = -1;
        public string SensorTypeManu = string.Empty;
        public int PWD_Manufactorer_Reading = -1;
        private string _SensorSN = string.Empty;
        private int _PASSWORD_SET_Value = -1;
        /// <summary>
        /// Gains start at 1 rather than 0.
        /// </summary>
        public float _PT100_GAIN_Value = 1;
        public float _URT_UR_GAIN_Value = 1;
        public float _URT_T_GAIN_Value = 1;

        public fLoRaWAN()
        {
            InitializeComponent();
            // timerUrtBB starts stopped; fLoRaWAN_Load stops it again when the form loads.
            timerUrtBB.Enabled = false;
        }

        protected override void _dws_UpdateUI()
        {
            // Pumps pending window messages before the timeout check so the form stays responsive
            // during polling.
            Application.DoEvents();

            // Example: with _initTime at 10:00:00, an update at 10:01:01 takes this path.
            // _initTime is not changed here, so every later update also takes it until _initTime
            // is changed.
            if (DateTime.Now > _initTime.AddSeconds(60))
            {
                TimeOutError = true;
                ucManufLogOn_Lora.txtPwdURTBB.Enabled = true;
                Enabled = true;
                Application.DoEvents();
                switch (ActionNow)
                {
                    // A failed terminal-resistor write puts the checkbox back to
                    // chbTerminalResistorChecked, so the UI does not show a value the device never
                    // accepted.
                    case Action.SettingsWritingTermRes:
                        ActionNow = Action.Settings;
                        System.Windows.Forms.MessageBox.Show("Errore di Scrittura RS485_TERM_EN.", string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        // Each failing write case stops monitoring and empties the polled variable
                        // list before leaving writing mode, then returns without the base update.
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        ucSettings_Lora.chbTerminalResistor.Checked = chbTerminalResistorChecked;
                        return;
                    case Action.SettingsWriting:
                        ActionNow = Action.Settings;
                        System.Windows.Forms.MessageBox.Show("Scrittura Valori Parametri di Configurazione RS485 fallita. Ripetere la Procedura.", string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand);
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        return;
                    // Unlike the two settings cases, ActionNow is left unchanged here;
                    // ShowManuLogin re-enables the controls and puts focus back in an empty
                    // password box.
                    case Action.SetCalParams:
                        MessageBox.Show("Scrittura Valori Calibrazione fallita. Ripetere la Procedura.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        ShowManuLogin();
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        return;
                    // This case breaks instead of returning, so the base update still runs after
                    // the sensor type combo is reset to previousSensorType and the action moves to
                    // ManufLogin.
                    case Action.Manufactorer:
                        PulsantiManufactorer(true);
                        SetWriting(false);
                        ucManufacturer_Lora.cbSensorType.Text = previousSensorType;
                        ActionNow = Action.ManufLogin;
                        break;
                    case Action.CalWizard:
                        _dws.MonitorEnabled = false;
                        _dws.Vars.Clear();
                        SetWriting(false);
                        return;
                    // With no pending write, the visible wizard decides what to re-read; each
                    // wizard branch returns, skipping the base update.
                    default:
                        if (ucCalWIZ_PT100_Lora.Visible == true)
                        {
                            // The output is read twice, first with true and then with false.
                            Read_PT100_OUT(true);
                            Read_PT100_OUT(false);
                            return;
                        }
                        if (ucCalWIZ_Urt_Lora.Visible == true)
                        {
                            // The sensor label text chooses the read: "SENSORE UMIDITA'" reads UR,
                            // "SENSORE TEMPERATURA" reads T; any other text falls through to the
                            // manufacturer check.
                            if (ucCalWIZ_Urt_Lora.lTipoSensore.Text == "SENSORE UMIDITA'")
                            {
                                Read_UR_OUT(true);
                                Read_UR_OUT(false);
                                return;
                            }
                            else if (ucCalWIZ_Urt_Lora.lTipoSensore.Text == "SENSORE TEMPERATURA")
                            {
                                Read_T_OUT(true);
                                Read_T_OUT(false);
                                return;
                            }
                        }
                        if (ucManufacturer_Lora.Visible == true)
                        {
                            if (loopEnableClick == true)
                            {
                                loopEnableClick = false;
                            }
                            // Any value of _LoopEnabled other than "Attiva", including empty,
                            // leaves the checkbox unchecked, and bool_chbLoopEnabled mirrors it.
                            ucManufacturer_Lora.chbLoopEnabled.Checked = (_LoopEnabled == "Attiva" ? true : false);
                            bool_chbLoopEnabled = ucManufacturer_Lora.chbLoopEnabled.Checked;
                        }
                        break;
                }
            }

            Application.DoEvents();
            // Reached when no timeout occurred, or when the timeout path ended in break.
            base._dws_UpdateUI();
            Application.DoEvents();
            // Re-enabled after every base update that is reached, so the password box stays
            // usable.
            ucManufLogOn_Lora.txtPwdURTBB.Enabled = true;
            Application.DoEvents();
        }

        private void ShowManuLogin()
        {
            Application.DoEvents();
            // Uses section index 3 for SetUpdating and EnableCtls, whereas the login methods use
            // 1.
            SetUpdating(false, 3);
            EnableCtls(true, 3);
            Application.DoEvents();
            this.Enabled = true;
            ucManufLogOn_Lora.Enabled = true;
            ucManufLogOn_Lora.txtPwdURTBB.Text = string.Empty;
            ucManufLogOn_Lora.txtPwdURTBB.Enabled = true;
            ucManufLogOn_Lora.txtPwdURTBB.Focus();
            ucManufLogOn_Lora.txtPwdURTBB.Select();
            // Monitoring is stopped and the variable list cleared last, after the login controls
            // are ready.
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();

        }

        /// <summary>
        /// This disposes the base form, then drops the references to the child controls and cached
        /// strings and forces a collection. Any exception is swallowed.
        /// </summary>
        public void Dispose()
        {
            try
            {
                base.Dispose();
                _SensorType = null;
                _LoopEnabled = null;
                ucManufacturer_Lora = null;
                ucSettings_Lora = null;
                ucOverView_Lora = null;
                ucRealTime_Lora_LoopEnabled0 = null;
                ucOutput_Lora = null;
                ucLoop_Lora = null;
                ucManufLogOn_Lora = null;
                ucCalPT100_Lora = null;
                ucCalURT_Lora = null;
                ucCalWIZ_PT100_Lora = null;
                ucCalWIZ_Urt_Lora = null;
                ucOvervAdvSet_Lora = null;
                ucLoRaTx_Lora = null;
                ucLoRaTx_Adv_Lora = null;
                ucLoRaModule_Lora = null;
                ucSettingsAdv_Lora = null;
                ucManufactorerAdv_Lora = null;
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
        }

        private void TimerPC_Tick(object sender, EventArgs e)
        {
            // Fires once a second and shows the PC clock beside the device time.
            ucSettings_Lora.lbPcTime.Text = System.DateTime.Now.ToString("dd/MM/yyyy HH:mm:ss");
        }

        protected override void MyOnLoad()
        {
            // Turns off WinForms' cross-thread check for every control in the process, not only
            // this form.
            Control.CheckForIllegalCrossThreadCalls = false;


            try
            {
                // The log tab is registered before AddControls and before _dws exists.
                Tabs.Add(ucLog);

                AddControls();

                _dws = new CALRAVEL.Nodes.Devices.DeviceWindowState();
                _dws.Vars.Clear();
                // Monitoring starts off; the default title is shown until model detection replaces
                // it.
                _dws.MonitorEnabled = false;
                _dws.Title = "Smart1 Modbus";
                this.Text = _dws.Title;

                LoadAfterModelDetecting();

                // LoadAfterModelDetecting has set _title by now, so the caption becomes the
                // "CALRAVEL Driver for Smart1 Modbus ..." text.
                _dws.Title = _title;
                this.Text = _dws.Title;


                ucSettings_Lora.lbPcTime.Text = string.Empty;
                // The device time shows a dashed placeholder until it is filled in.
                ucSettings_Lora.lbDevTime.Text = "--/--/---- --:--:--";

                // The timer is held only in a local variable and is disposed when this form is
                // disposed.
                Timer TimerPC = new Timer { Interval = 1000 };
                TimerPC.Tick += TimerPC_Tick;
                Disposed += (s, ev) => TimerPC.Dispose();
                TimerPC.Start();
            }
            catch (Exception)
            {
            }
        }

        protected override void DoAfterFirmwareVersionDetect()
        {
            ucOv.lFirmRev.Text = _firmwareVersion;

        }

        protected override void FormBeforeClosing()
        {
        }

        /// <summary>
        /// The model comes from the service on a network scan or with no address text, and from
        /// the text of _address otherwise. For example, an address containing "DM_URT_BB_L" gives
        /// "URT-BB-L" and the header "Smart1 Modbus URT-BB-L".
        /// </summary>
        protected override void LoadAfterModelDetecting()
        {
            base.LoadAfterModelDetecting();

            try
            {
                // With a network scan or a blank address, the service's model code decides; an
                // unknown code gives null, which is turned into "" further down.
                if (_service.IsNetScan || string.IsNullOrWhiteSpace(_address))
                {
                    switch (_service.DeviceModel)
                    {
                        case "DM_URT_BB_L":
                            varModelTitle = "URT-BB-L";
                            break;

                        case "DM_RTD_BB_L":
                            varModelTitle = "RTD-BB-L";
                            break;

                        default:
                            varModelTitle = null;
                            break;
                    }
                }
                else
                {
                    // If the address contains neither model code, varModelTitle keeps whatever
                    // value it already had.
                    if (_address == null)
                    {
                        varModelTitle = string.Empty;
                    }
                    else if (_address.ToString().TrimStart().TrimEnd().Trim().Length == 0)
                    {
                        varModelTitle = string.Empty;
                    }
                    else if (_address.Contains("DM_URT_BB_L"))
                    {
                        varModelTitle = "URT-BB-L";
                    }
                    else if (_address.Contains("DM_RTD_BB_L"))
                    {
                        varModelTitle = "RTD-BB-L";
                    }
                }
            }
            catch
            {

                // If reading the service throws, the model is taken from the address text with the
                // same rules as the else branch.
                if (_address == null)
                {
                    varModelTitle = string.Empty;
                }
                else if (_address.ToString().TrimStart().TrimEnd().Trim().Length == 0)
                {
                    varModelTitle = string.Empty;
                }
                else if (_address.Contains("DM_URT_BB_L"))
                {
                    varModelTitle = "URT-BB-L";
                }
                else if (_address.Contains("DM_RTD_BB_L"))
                {
                    varModelTitle = "RTD-BB-L";
                }
            }

            // Guarantees a non-null suffix; an empty one gives the header "Smart1 Modbus " with a
            // trailing space.
            if (varModelTitle == null) { varModelTitle = ""; };

            _model = "Smart1 Modbus " + varModelTitle;
            lblHeader.Text = _model;
            _dws.Title = _model;
            this.Text = _dws.Title;
            // The same model text feeds the header label, the _dws title, the window caption and
            // _modelVerbose.
            _modelVerbose = _model;
            _title = "CALRAVEL Driver for Smart1 Modbus " + varModelTitle;

        }

        protected override void UpdateManufacturerUI(string firmwareVersion, string serialNumber)
        {
        }

        protected override void LoginInstaller()
        {
            Application.DoEvents();
            // Section 1 is reset before the menu is rebuilt.
            SetUpdating(false, 1);
            EnableCtls(true, 1);
            Application.DoEvents();
            selTV_Menu = MenuSelection.None;
            _model = "Smart1 Modbus " + varModelTitle;

            // Installer login builds the short menu with the parameterless overload: Data
            // Acquisition, and Configuration with Setup and Settings only.
            loginAdmin = false;
            ResetMenu();
            tvMenu.Nodes.Add("Overview").Nodes.Add("Advanced");
            AddDataAcquisitionNodes();
        }

        protected override void LoginAdmin()
        {
            Application.DoEvents();
            SetUpdating(false, 1);
            EnableCtls(true, 1);
            Application.DoEvents();
            selTV_Menu = MenuSelection.None;

            _model = "Smart1 Modbus " + varModelTitle;

            // Admin login adds LoRa Tx, LoRa Module and Manufacturer under Configuration.
            loginAdmin = true;
            ResetMenu();
            tvMenu.Nodes.Add("Overview").Nodes.Add("Advanced");
            AddDataAcquisitionNodes(true);

        }

        public void ManagePasswordManufacturer(string PWD)
        {
            // The typed password is kept in PWD_Manufactorer_Digit before it is written, and the
            // form is re-enabled right after the write starts.
            PWD_Manufactorer_Digit = PWD;
            WriteManuPWD(PWD_Manufactorer_Digit);
            Enabled = true;
        }

        public void ManagePasswordManufacturer()
        {
            // Rewrites the last password read from the device; if none was read yet it sends "-1".
            WriteManuPWD(PWD_Manufactorer_Reading.ToString());
        }

        private void WriteManuPWD(string PWD)
        {
            _dws.MonitorEnabled = false;
            // Polling is stopped and its variable list emptied before the password write is
            // started.
            _dws.Vars.Clear();

            // The password goes to VAR_PASSWORD_CTRL as text.
            WriteInit("VAR_PASSWORD_CTRL", PWD);
        }

        private void ResetMenu()
        {
            // Removes root nodes from index 1 until one is left; with zero or one root node
            // nothing changes.
            if (tvMenu.Nodes.Count > 1)
            {
                while (tvMenu.Nodes.Count > 1)
                {
                    tvMenu.Nodes.RemoveAt(1);
                }
            }
        }

        protected void AddDataAcquisitionNodes()
        {
            tvMenu.Nodes.Add("Data Acquisition").Nodes.Add("Real Time");
            System.Windows.Forms.TreeNode treeNode = tvMenu.Nodes.Add("Configuration");
            treeNode.Nodes.Add("Setup");
            treeNode.Nodes.Add("Settings").Nodes.Add("Advanced");
            // After ResetMenu index 0 is the kept node and index 1 is "Overview", so the Overview
            // node is selected and selectedTab matches it.
            tvMenu.SelectedNode = tvMenu.Nodes[1];
            selectedTab = 1;


        }

        protected void AddDataAcquisitionNodes(bool admin)
        {
            // The non-admin branch builds the same tree as the admin one without LoRa Module and
            // Manufacturer.
            if (admin == true)
            {
                tvMenu.Nodes.Add("Data Acquisition").Nodes.Add("Real Time");
                System.Windows.Forms.TreeNode treeNode = tvMenu.Nodes.Add("Configuration");
                treeNode.Nodes.Add("Setup");
                treeNode.Nodes.Add("LoRa Tx").Nodes.Add("Advanced");
                treeNode.Nodes.Add("LoRa Module");
                treeNode.Nodes.Add("Settings").Nodes.Add("Advanced");
                treeNode.Nodes.Add("Manufacturer").Nodes.Add("Advanced");
                tvMenu.SelectedNode = tvMenu.Nodes[1];
                selectedTab = 1;
            }
            else
            {
                tvMenu.Nodes.Add("Data Acquisition").Nodes.Add("Real Time");
                System.Windows.Forms.TreeNode treeNode = tvMenu.Nodes.Add("Configuration");
                treeNode.Nodes.Add("Setup");
                treeNode.Nodes.Add("LoRa Tx").Nodes.Add("Advanced");
                treeNode.Nodes.Add("Settings").Nodes.Add("Advanced");
                tvMenu.SelectedNode = tvMenu.Nodes[1];
                selectedTab = 1;
            }

        }

        private void timerUrt_Tick(object sender, EventArgs e)
        {
            // Each tick of timerUrtBB advances the minute counter.
            AggiornaContatoreMinuti();
        }

        private void fLoRaWAN_Load(object sender, EventArgs e)
        {
            timerUrtBB.Enabled = false;
        }
    }
}
