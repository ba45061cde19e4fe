/*
 * Holds fLoRaWAN's job states and its write and read helpers. Page buttons call the Write_
 * methods. These build a float for single variables, or a ushort or float array turned into bytes
 * by BinSerializeEx, and pass it to Write, which empties the monitored set before WriteInit. Reads
 * go through Monitor, which leaves exactly one monitored variable and restarts monitoring. After a
 * write, Warning_Error_Messages either reports success or monitors the variable to read back.
 * MenuSelect and MenuSelectElse map menu nodes to pages and their first read; most pages are
 * refused until the Overview read has set a known sensor type and loop state.
 */
namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    using System;
    using System.Windows.Forms;
    using CALRAVEL.Nodes.Devices;
    using ZabutLegacy.Adranon;

    public partial class fLoRaWAN : DeviceWindow2
    {
        /// <summary>
        /// The job in progress. The read and write handlers decide on it what a result means.
        /// </summary>
        public enum Action
        {
            ManufLogin,
            CalWizard,
            Setup,
            RealTime,
            Calibration,
            SetCalUrt_T,
            SetCalUrt_UR,
            SetCalUrt_Full,
            Manufactorer,
            /// <summary>
            /// ucSetupLoop_LoRa sets this before its loop write.
            /// </summary>
            Setup1Writing,
            Setup2Writing,
            SetCalParams,
            SetCalParams_PT100,
            Settings,
            SettingsWriting,
            SettingsWritingTermRes,
            Overview,
            InitLogin,
        }

        /// <summary>
        /// GetCalibrationValues uses this to choose between the PT100 and URT calibration blocks.
        /// </summary>
        public enum URTBB_TYPE
        {
            UrtSingola,
            PT100,
        }

        public enum MenuSelection
        {
            None,
        }

        /// <summary>The page numbers that SetUpdating and EnableCtls take, as fURTBB numbers them.</summary>
        public static class Types
        {
            public const int Overview = 1;
            public const int RealTime = 2;
            public const int Manufacturer = 5;
        }

        /// <summary>
        /// Delegates to Visual Basic's IsNumeric: "12.5" gives true, "" gives false.
        /// </summary>
        public bool IsNumeric(string text)
        {
            return Microsoft.VisualBasic.Information.IsNumeric(text);
        }

        /// <summary>
        /// Passes straight through to fURTBB.GainEOffset, which fills gain, offset and msg from two
        /// read/wanted pairs.
        /// </summary>
        public bool CalcolaGainEOffset(ref float gain, ref float offset, float read1, float want1, float read2, float want2, ref string msg)
        {
            return fURTBB.GainEOffset(ref gain, ref offset, read1, want1, read2, want2, ref msg);
        }

        public short ConvertWord2Short(ushort word)
        {
            // Reinterprets the 16 bits as signed: 0x7FFF stays 32767, 0x8000 becomes -32768, and
            // 0xFFFF becomes -1.
            return unchecked((short)word);
        }

        public void GetCalibrationValues(URTBB_TYPE type)
        {
            // Any type other than PT100 reads the URT block.
            Monitor(type == URTBB_TYPE.PT100 ? "VARS_FD_CAL_PT100" : "VARS_FD_CAL_URT");
        }

        public void LeggiValoreRegistro_PT100_RAW()
        {
            // A one-off read through the service; the monitored set is left untouched.
            _service.ExecuteVarRead(_address, "VAR_PT100_RAW");
        }

        /// <summary>As WriteManuPWD: the monitored set is emptied first, so the write's result is what the window waits for.</summary>
        private void Write(string varId, object arg)
        {
            // Monitoring is switched off before the set is cleared, so it does not run over a
            // changing collection.
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
            WriteInit(varId, arg);
        }

        private void Monitor(string varId)
        {
            // The order is: off, clear, SetUpdating, add the single variable, stamp _initTime, and
            // enable last, so monitoring restarts with only this variable.
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
            SetUpdating(true);
            _dws.Vars.Add(varId, new MonitoredVar(varId, _address, _service));
            _initTime = DateTime.Now;
            _dws.MonitorEnabled = true;
        }

        /// <summary>
        /// Each known id gets its argument: a float for single registers, a string for the serial
        /// number, and a serialized float array for the two calibration blocks. An unknown id
        /// returns without writing.
        /// </summary>
        public void WriteVARS(string varId)
        {
            object arg;
            switch (varId)
            {
                case "VAR_RS485_SLAVE_ADDR": arg = (float)DeviceID; break;
                // The baud rate is sent as its code from fURTBB's BaudRates table, not as the rate
                // itself.
                case "VAR_RS485_BAUDRATE": arg = (float)fURTBB.Code(fURTBB.BaudRates, BaudRate); break;
                case "VAR_RS485_DATABITS": arg = (float)DataBits; break;
                case "VAR_RS485_PARITY": arg = (float)fURTBB.ParityCode(Parity); break;
                // float.Parse throws if StopBit is not numeric; "1" gives 1f.
                case "VAR_RS485_STOPBIT": arg = float.Parse(StopBit); break;
                case "VAR_RS485_TERM_EN": arg = (float)TerminalResistor; break;
                case "VAR_SENSOR_TYPE": arg = (float)fURTBB.Code(fURTBB.SensorTypes, SensorTypeManu); break;
                case "VAR_LOOP_ENABLED": arg = bool_chbLoopEnabled ? 1f : 0f; break;
                case "VAR_PASSWORD_SET": arg = (float)PASSWORD_SET_Value; break;
                case "VAR_SENSOR_SN": arg = SensorSN; break;
                // Gain comes first and offset second.
                case "VARS_FD_CAL_PT100_WRITE": arg = BinSerializeEx.ObjectToBytes(new float[] { PT100_GAIN_Value, PT100_OFFSET_Value }); break;
                // The order is UR gain, UR offset, T gain, T offset.
                case "VARS_FD_CAL_URT_WRITE": arg = BinSerializeEx.ObjectToBytes(new float[] { URT_UR_GAIN_Value, URT_UR_OFFSET_Value, URT_T_GAIN_Value, URT_T_OFFSET_Value }); break;
                default: return;
            }
            Write(varId, arg);
        }

        public void WriteSettings()
        {
            // Six words in this order: address, baud code, data bits, parity code, stop bit,
            // termination. Here StopBit must parse as a whole ushort, so "2" gives 2.
            Write("VARS_FD_SETTINGS_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { (ushort)DeviceID, fURTBB.Code(fURTBB.BaudRates, BaudRate), (ushort)DataBits, (ushort)fURTBB.ParityCode(Parity), ushort.Parse(StopBit), (ushort)TerminalResistor }));
        }

        /// <summary>
        /// One output (type, threshold, hysteresis: registers 300 or 304) or the loop (type, 4 mA,
        /// 20 mA, break: 204), values in tenths.
        /// </summary>
        public void WriteOutput1_2(string varId)
        {
            // Types and breaks become codes through fURTBB.Code; thresholds, hysteresis and loop
            // limits go through fURTBB.Word.
            ushort[] data;
            switch (varId)
            {
                case "VARS_FD_SETUP_OUTPUT1_WRITE": data = new[] { fURTBB.Code(fURTBB.DoTypes, DO1_TYPE_Value), fURTBB.Word(DO1_THRESHOLD_Value), fURTBB.Word(DO1_HYSTERESIS_Value) }; break;
                case "VARS_FD_SETUP_OUTPUT2_WRITE": data = new[] { fURTBB.Code(fURTBB.DoTypes, DO2_TYPE_Value), fURTBB.Word(DO2_THRESHOLD_Value), fURTBB.Word(DO2_HYSTERESIS_Value) }; break;
                case "VARS_FD_SETUP_LOOP_WRITE": data = new[] { fURTBB.Code(fURTBB.LoopTypes, LOOP1_TYPE_Value), fURTBB.Word(LOOP1_LOW_Value), fURTBB.Word(LOOP1_HIGH_Value), fURTBB.Code(fURTBB.LoopBreaks, LOOP1_BREAK_Value) }; break;
                // An id with no case here returns without writing.
                default: return;
            }
            Write(varId, BinSerializeEx.ObjectToBytes(data));
        }

        public void PulsantiManufactorer(bool enabled)
        {
            // Only the page's direct children are checked, and only buttons are switched.
            foreach (Control c in ucManufacturer_Lora.Controls)
            {
                if (c is Button) c.Enabled = enabled;
            }
        }

        public void ValoriNonCambiati(bool RegistroSingolo = false)
        {
            // The singular message is for one register, the plural for several.
            MessageBox.Show(RegistroSingolo ? "Valore già salvato." : "Valori già salvati.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        /// <summary>
        /// As fURTBB's: a field not read yet, or a completed write whose page is read back.
        /// </summary>
        public void Warning_Error_Messages(string page, string field, bool warning)
        {
            // A warning with a field name only shows the "not read yet" message. A warning with an
            // empty field falls through to the read-back path.
            if (warning && field != string.Empty)
            {
                MessageBox.Show(field + " non ancora letto: aprire prima la pagina Overview.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Starts from fURTBB's choice, then LoRa page-name suffixes override it. Digit_I_O and
            // SamplTrans also raise their AfterW flags for the read handlers.
            string readBack = fURTBB.ReadBackVar(page, field);
            if (page.EndsWith("_Digit_I_O")) { Lora_Digit_I_O_AfterW = true; readBack = "VARS_FD_DIGITAL_INPUT_OUTPUT"; }
            else if (page.EndsWith("_SamplTrans")) { Lora_SamplTrans_AfterW = true; readBack = "VARS_FD_SAMPLING_TRANSMISSION"; }
            else if (page.EndsWith("_Module")) readBack = "VARS_FD_LORA_MODULE";
            else if (page.EndsWith("_AdvSettings")) readBack = "VAR_LORA_ACK";
            // With nothing to read back, the write is only confirmed with a message.
            if (readBack == null)
            {
                MessageBox.Show("Scrittura avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            // Reading the settings back resets the loaded flag and job, so the Settings handler
            // reloads the page.
            if (readBack == "VARS_FD_SETTINGS")
            {
                DatiSettingsLoaded = false;
                ActionNow = Action.Settings;
            }
            Monitor(readBack);
        }

        /// <summary>The device clock set to the PC clock: seconds since 1970 (UTC), low word first.</summary>
        public void Write_TimeSyncro()
        {
            // Seconds since 1970 UTC, cut to 32 bits.
            uint seconds = (uint)(DateTime.UtcNow - new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)).TotalSeconds;
            // The low word goes first: 0x12345678 is sent as 0x5678 then 0x1234.
            Write("VAR_LORA_RTC_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { (ushort)(seconds & 0xFFFF), (ushort)(seconds >> 16) }));
        }

        /// <summary>The transmit, rising and falling edge flags of DI1, DI2, DO1 and DO2 (registers 379-390).</summary>
        public void Write_Digital_I_O()
        {
            var t = ucLoRaTx_Lora;
            CheckBox[] flags = { t.cb_DI1_TX_ENABLE, t.cb_DI1_RISE_EDGE, t.cb_DI1_FALLING_EDGE, t.cb_DI2_TX_ENABLE, t.cb_DI2_RISE_EDGE, t.cb_DI2_FALLING_EDGE,
                                 t.cb_DO1_TX_ENABLE, t.cb_DO1_RISE_EDGE, t.cb_DO1_FALLING_EDGE, t.cb_DO2_TX_ENABLE, t.cb_DO2_RISE_EDGE, t.cb_DO2_FALLING_EDGE };
            // Twelve words, 1 for checked and 0 for unchecked, in the array's order: DI1, DI2,
            // DO1, DO2, each as Tx enable, rise, falling.
            Write("VARS_FD_DIGITAL_INPUT_OUTPUT_WRITE", BinSerializeEx.ObjectToBytes(Array.ConvertAll(flags, c => (ushort)(c.Checked ? 1 : 0))));
        }

        /// <summary>The sampling and transmission times (registers 352-353).</summary>
        public void Write_SamplingTransmission()
        {
            // Both fields have a maximum of 65535, so the ushort casts fit.
            Write("VARS_FD_SAMPLING_TRANSMISSION_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { (ushort)ucLoRaTx_Lora.nudSampTime.Value, (ushort)ucLoRaTx_Lora.nudTransTime.Value }));
        }

        /// <summary>
        /// The sensor's transmit enable: a PT100's, else the URT's, whose completion writes the dew
        /// point's next; the digital I/O flags follow.
        /// </summary>
        public void Write_TxEnable()
        {
            // Only "PT100" writes the PT100 flag; every other type, such as "Urt Singola" or "Urt
            // Doppia", writes the URT flag.
            if (SensorType == "PT100") Write("VAR_PT100_TX_ENABLE_WRITE", ucLoRaTx_Lora.cbPt100Value.Checked ? 1f : 0f);
            else Write("VAR_URT_TX_ENABLE_WRITE", ucLoRaTx_Lora.cbUrtValue.Checked ? 1f : 0f);
        }

        /// <summary>The ACK flag; its completion writes the retries next.</summary>
        public void Write_LORA_ACK()
        {
            // Checked is sent as 1f and unchecked as 0f.
            Write("VAR_LORA_ACK", ucLoRaTx_Adv_Lora.cb_LORA_ACK.Checked ? 1f : 0f);
        }

        public void Write_LORA_SEND_DATA()
        {
            // The command writes here all send 1f.
            Write("VAR_LORA_SEND_DATA", 1f);
        }

        public void Write_LORA_RESET()
        {
            Write("VAR_LORA_RESET", 1f);
        }

        public void Write_LORA_FACTORY_RESET()
        {
            Write("VAR_LORA_FACTORY_RESET", 1f);
        }

        public void Write_DEVICE_RESET()
        {
            Write("VAR_DEVICE_RESET", 1f);
        }

        public void Write_DEVICE_FACTORY_RESET()
        {
            Write("VAR_DEVICE_FACTORY_RESET", 1f);
        }

        public void Write_DELETE_STORED_DATA()
        {
            Write("VAR_DELETE_STORED_DATA", 1f);
        }

        /// <summary>The LoRa type (register 1113).</summary>
        public void Write_LORA_TYPE()
        {
            // The NumericUpDown value is sent as a float.
            Write("VAR_LORA_TYPE", (float)ucManufactorerAdv_Lora.nudLoraType.Value);
        }

        /// <summary>
        /// The first step of the LoRa module write: the key, eight words each shown as four hex
        /// digits low byte first, and the network security (registers 400-408). Its completion
        /// writes the output power, then Write_ModuleTransmission3.
        /// </summary>
        public void Write_ModuleTransmission()
        {
            // With spaces removed, the pattern checks the first 32 characters, and the loop below
            // uses only those.
            string key = ucLoRaModule_Lora.tbLoRaEncryptKey.Text.Replace(" ", "");
            if (!System.Text.RegularExpressions.Regex.IsMatch(key, "^[0-9a-fA-F]{32}"))
            { MessageBox.Show("Valore Non Valido per Encryption key: servono 32 cifre esadecimali.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }
            var data = new ushort[9];
            // Word i is hex characters 4i+2..4i+3 followed by 4i..4i+1, so text "0A1B" becomes the
            // word 0x1B0A.
            for (int i = 0; i < 8; i++) data[i] = Convert.ToUInt16(key.Substring(i * 4 + 2, 2) + key.Substring(i * 4, 2), 16);
            // Index 0, 1 or 2 becomes 1, 2 or 3; with no selection, -1 + 1 sends 0.
            data[8] = (ushort)(ucLoRaModule_Lora.cbNetworkSecurityID.SelectedIndex + 1);
            Write("VARS_FD_LORA_MODULE_WRITE", BinSerializeEx.ObjectToBytes(data));
        }

        /// <summary>The last step of the LoRa module write: auto-join and adaptive rate (registers 416-417).</summary>
        public void Write_ModuleTransmission3()
        {
            // Two words: auto-join, then adaptive rate, each 1 or 0.
            Write("VARS_FD_LORA_MODULE_WRITE3", BinSerializeEx.ObjectToBytes(new ushort[] { (ushort)(ucLoRaModule_Lora.cbAutoJoin.Checked ? 1 : 0), (ushort)(ucLoRaModule_Lora.cbAdaptiveRate.Checked ? 1 : 0) }));
        }

        public void ViewManufactorerAdvanced()
        {
            ManageUserControls(ucManufactorerAdv_Lora);
        }

        /// <summary>
        /// Pages by menu node, as fURTBB.MenuSelect: the Overview reads the sensor type; the
        /// manufacturer pages need the login; every other page is handed to MenuSelectElse.
        /// </summary>
        protected override void MenuSelect(string node)
        {
            // The model text is rebuilt from varModelTitle on every selection.
            _model = "Smart1 Modbus " + varModelTitle;
            // The loop state is taken from the current monitored set, if it holds
            // VAR_LOOP_ENABLED, before the clear below empties it.
            if (_dws.Vars.ContainsKey("VAR_LOOP_ENABLED"))
            {
                _LoopEnabled = _dws.Vars["VAR_LOOP_ENABLED"].Value.ToString();
            }
            MenuSelectInit(node);
            // Polling, the timeout flag and monitoring are all reset before any page starts its
            // own read.
            StopPolling();
            bTimeOutErrShown = false;
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
            // Advanced is told apart by its parent node; the parent is null when nothing is
            // selected or the node is at the top level.
            TreeNode parent = tvMenu.SelectedNode == null ? null : tvMenu.SelectedNode.Parent;
            switch (node)
            {
                case "Login":
                    ActionNow = Action.InitLogin;
                    // Clearing the type and loop state makes SensorTypeKnown refuse the gated
                    // pages until Overview reads them again.
                    _SensorType = string.Empty;
                    _LoopEnabled = string.Empty;
                    ResettaCampi("ucGeneric_Overview");
                    ManageUserControls(ucLog);
                    break;
                case "Overview":
                    ActionNow = Action.Overview;
                    ManageUserControls(ucOverView_Lora);
                    // The sensor type is read only while it is still unknown.
                    if (_SensorType == string.Empty) Monitor("VAR_SENSOR_TYPE");
                    break;
                case "Manufacturer":
                    // The manufacturer page needs both a known sensor type and a known loop state.
                    if (!SensorTypeKnown()) break;
                    if (LoginOkManufactorer)
                    {
                        ActionNow = Action.Manufactorer;
                        ManageUserControls(ucManufacturer_Lora);
                        ucManufacturer_Lora.cbSensorType.SelectedItem = SensorType;
                        SensorTypeManu = ucManufacturer_Lora.cbSensorType.Text;
                        // "Attiva" ticks the loop checkbox; any other value clears it.
                        ucManufacturer_Lora.chbLoopEnabled.Checked = _LoopEnabled == "Attiva";
                        ucManufacturer_Lora.nuUpPwdRegister.Value = PWD_Manufactorer_Reading;
                    }
                    else
                    {
                        ActionNow = Action.ManufLogin;
                        SetUcVisible("ucManufLogin");
                        ManageUserControls(ucManufLogOn_Lora);
                        ucManufLogOn_Lora.txtPwdURTBB.Focus();
                    }
                    break;
                case "Advanced":
                    // Under Manufacturer without the login, or under any other parent, nothing is
                    // shown.
                    string under = parent == null ? string.Empty : parent.Text;
                    if (under == "Overview") { ManageUserControls(ucOvervAdvSet_Lora); ResettaCampi("ucOvervAdvSet_LoRa"); Monitor("VARS_LORA_INFORMATION"); }
                    else if (under == "LoRa Tx") { ManageUserControls(ucLoRaTx_Adv_Lora); Monitor("VAR_LORA_ACK"); }
                    else if (under == "Settings") ViewAdvancedSettings();
                    else if (under == "Manufacturer" && LoginOkManufactorer) ViewManufactorerAdvanced();
                    break;
                default:
                    MenuSelectElse(node);
                    break;
            }
        }

        private bool SensorTypeKnown()
        {
            // Both parts must hold: "PT100" with "Disattiva" passes, "PT100" with "" fails.
            if ((_SensorType == "Urt Singola" || _SensorType == "Urt Doppia" || _SensorType == "PT100") && (_LoopEnabled == "Attiva" || _LoopEnabled == "Disattiva"))
                return true;
            // With the warning flag and a field name, this shows only the "not read yet" message.
            Warning_Error_Messages(ucRealTime_Lora_LoopEnabled0.Name, "Sensor Type", true);
            return false;
        }

        protected override void MenuSelectElse(string node)
        {
            if (!SensorTypeKnown()) return;
            switch (node)
            {
                case "Real Time":
                    ActionNow = Action.RealTime;
                    // The loop-enabled Real Time page is chosen only when the state is "Attiva".
                    ManageUserControls(_LoopEnabled == "Attiva" ? (UserControl)ucRealTime_Lora_LoopEnabled1 : ucRealTime_Lora_LoopEnabled0);
                    break;
                case "Setup":
                    ActionNow = Action.Setup;
                    // When the loop is on, the loop page replaces the outputs page and reads the
                    // loop block.
                    if (_LoopEnabled == "Attiva")
                    {
                        ManageUserControls(ucLoop_Lora);
                        Monitor("VARS_FD_SETUP_LOOP");
                    }
                    else
                    {
                        ManageUserControls(ucOutput_Lora);
                        // The output page loads the form's data before its block is read.
                        ucOutput_Lora.LoadAfterReading(this);
                        Monitor("VARS_FD_SETUP_OUTPUT");
                    }
                    break;
                case "Settings":
                    ActionNow = Action.Settings;
                    ManageUserControls(ucSettings_Lora);
                    Monitor("VARS_FD_SETTINGS");
                    break;
                case "LoRa Tx":
                    ManageUserControls(ucLoRaTx_Lora);
                    Monitor("VARS_FD_ANALOG_INPUT");   // then the digital I/O flags, then sampling and transmission
                    break;
                case "LoRa Module":
                    ManageUserControls(ucLoRaModule_Lora);
                    Monitor("VARS_FD_LORA_MODULE");
                    break;
            }
        }
    }
}
