namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib
{
    using System;
    using System.Windows.Forms;
    using CALRAVEL.Nodes.Devices;
    using ZabutLegacy.Adranon;

    public partial class fURTBB : DeviceWindow2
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

        public enum URTBB_TYPE
        {
            UrtSingola,
            PT100,
        }

        /// <summary>
        /// Register codes, in the order of the device's lists (URTBB.DO1_2_TYPE, LOOP1_2_TYPE and
        /// the RS485 settings); a value's code is its position.
        /// </summary>
        internal static readonly string[] DoTypes = { "DISABLED", "UR_HIGH", "UR_LOW", "TEMP_HIGH", "TEMP_LOW", "DEWPOINT_HIGH", "DEWPOINT_LOW", "PT100_HIGH", "PT100_LOW" };
        internal static readonly string[] LoopTypes = { "DISABLED", "UR", "TEMP", "DEW POINT", "PT100_OUT" };
        internal static readonly string[] LoopBreaks = { "3.5mA", "21.5mA" };
        internal static readonly string[] BaudRates = { "2400", "4800", "9600", "19200", "38400", "57600", "115200" };
        internal static readonly string[] SensorTypes = { "Urt Singola", "Urt Doppia", "PT100" };

        public bool IsNumeric(string text)
        {
            return Microsoft.VisualBasic.Information.IsNumeric(text);
        }

        /// <summary>
        /// Two-point calibration: the gain and offset that turn each reading into the value wanted
        /// for it (wanted = gain * reading + offset).
        /// </summary>
        public bool CalcolaGainEOffset(ref float gain, ref float offset, float read1, float want1, float read2, float want2, ref string msg)
        {
            return GainEOffset(ref gain, ref offset, read1, want1, read2, want2, ref msg);
        }

        internal static bool GainEOffset(ref float gain, ref float offset, float read1, float want1, float read2, float want2, ref string msg)
        {
            float g = (want2 - want1) / (read2 - read1);
            float o = want1 - g * read1;
            if (float.IsNaN(g) || float.IsInfinity(g) || float.IsNaN(o) || float.IsInfinity(o))
            {
                msg = "The two readings must differ.";
                return false;
            }
            gain = g;
            offset = o;
            return true;
        }

        /// <summary>
        /// True when a calibration page's gain or offset text is no number, or lies outside -100 to
        /// 100 (both bounds inclusive). A decimal comma is read as a point, as the write reads it.
        /// </summary>
        internal static bool IsOutOfCalibrationRange(string text)
        {
            float value;
            if (!float.TryParse(text.Replace(',', '.'), System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands, System.Globalization.CultureInfo.InvariantCulture, out value))
            {
                return true;
            }
            return value < -100 || value > 100;
        }

        internal static ushort Code(string[] list, string text)
        {
            int i = Array.IndexOf(list, text);
            return (ushort)(i < 0 ? 0 : i);
        }

        /// <summary>The signed value held in a 16-bit register.</summary>
        public short ConvertWord2Short(ushort word)
        {
            return unchecked((short)word);
        }

        /// <summary>Starts the read of the calibration block of the given sensor.</summary>
        public void GetCalibrationValues(URTBB_TYPE type)
        {
            Monitor(type == URTBB_TYPE.PT100 ? "VARS_FD_CAL_PT100" : "VARS_FD_CAL_URT");
        }

        public void LeggiValoreRegistro_PT100_RAW()
        {
            _service.ExecuteVarRead(_address, "VAR_PT100_RAW");
        }

        /// <summary>As WriteManuPWD: the monitored set is emptied first, so the write's result is what the window waits for.</summary>
        private void Write(string varId, object arg)
        {
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
            WriteInit(varId, arg);
        }

        /// <summary>Reads one var or block through the window state, the window disabled meanwhile.</summary>
        private void Monitor(string varId)
        {
            _dws.MonitorEnabled = false;
            _dws.Vars.Clear();
            base.Enabled = false;
            SetUpdating(true);
            _dws.Vars.Add(varId, new MonitoredVar(varId, _address, _service));
            _initTime = DateTime.Now;
            _dws.MonitorEnabled = true;
        }

        /// <summary>
        /// Writes one var from the value the page stored on the form, as the driver takes it (a
        /// float, the text of the serial number, the calibration floats).
        /// </summary>
        public void WriteVARS(string varId)
        {
            object arg;
            switch (varId)
            {
                case "VAR_RS485_SLAVE_ADDR": arg = (float)DeviceID; break;
                case "VAR_RS485_BAUDRATE": arg = (float)Code(BaudRates, BaudRate); break;
                case "VAR_RS485_DATABITS": arg = (float)DataBits; break;
                case "VAR_RS485_PARITY": arg = (float)ParityCode(Parity); break;
                case "VAR_RS485_STOPBIT": arg = float.Parse(StopBit); break;
                case "VAR_RS485_TERM_EN": arg = (float)TerminalResistor; break;
                case "VAR_SENSOR_TYPE": arg = (float)Code(SensorTypes, SensorTypeManu); break;
                case "VAR_LOOP_ENABLED": arg = bool_chbLoopEnabled ? 1f : 0f; break;
                case "VAR_PASSWORD_SET": arg = (float)PASSWORD_SET_Value; break;
                case "VAR_SENSOR_SN": arg = SensorSN; break;
                case "VARS_FD_CAL_PT100_WRITE": arg = BinSerializeEx.ObjectToBytes(new float[] { PT100_GAIN_Value, PT100_OFFSET_Value }); break;
                case "VARS_FD_CAL_URT_WRITE": arg = BinSerializeEx.ObjectToBytes(new float[] { URT_UR_GAIN_Value, URT_UR_OFFSET_Value, URT_T_GAIN_Value, URT_T_OFFSET_Value }); break;
                default: return;
            }
            Write(varId, arg);
        }

        internal static int ParityCode(string parity)
        {
            int i = Array.IndexOf(new[] { "NO PARITY", "DISPARI", "PARI" }, parity);
            return i >= 0 ? i : Math.Max(0, Array.IndexOf(new[] { "NONE", "ODD", "EVEN" }, parity));
        }

        /// <summary>The RS485 settings as one block (registers 100-105).</summary>
        public void WriteSettings()
        {
            Write("VARS_FD_SETTINGS_WRITE", BinSerializeEx.ObjectToBytes(new ushort[] { (ushort)DeviceID, Code(BaudRates, BaudRate), (ushort)DataBits, (ushort)ParityCode(Parity), ushort.Parse(StopBit), (ushort)TerminalResistor }));
        }

        /// <summary>
        /// One output (type, threshold, hysteresis: registers 300 or 304) or one loop (type, 4 mA,
        /// 20 mA, break: 200 or 204). The page stored threshold and loop values in tenths.
        /// </summary>
        public void WriteOutput1_2(string varId)
        {
            ushort[] data;
            switch (varId)
            {
                case "VARS_FD_SETUP_OUTPUT1_WRITE": data = new[] { Code(DoTypes, DO1_TYPE_Value), Word(DO1_THRESHOLD_Value), Word(DO1_HYSTERESIS_Value) }; break;
                case "VARS_FD_SETUP_OUTPUT2_WRITE": data = new[] { Code(DoTypes, DO2_TYPE_Value), Word(DO2_THRESHOLD_Value), Word(DO2_HYSTERESIS_Value) }; break;
                case "VARS_FD_SETUP_LOOP1_WRITE": data = new[] { Code(LoopTypes, LOOP1_TYPE_Value), Word(LOOP1_LOW_Value), Word(LOOP1_HIGH_Value), Code(LoopBreaks, LOOP1_BREAK_Value) }; break;
                case "VARS_FD_SETUP_LOOP2_WRITE": data = new[] { Code(LoopTypes, LOOP2_TYPE_Value), Word(LOOP2_LOW_Value), Word(LOOP2_HIGH_Value), Code(LoopBreaks, LOOP2_BREAK_Value) }; break;
                default: return;
            }
            Write(varId, BinSerializeEx.ObjectToBytes(data));
        }

        internal static ushort Word(decimal value)
        {
            return unchecked((ushort)(short)value);
        }

        /// <summary>Enables or disables the manufacturer page's buttons while a write runs.</summary>
        public void PulsantiManufactorer(bool enabled)
        {
            foreach (Control c in ucManufacturer.Controls)
            {
                if (c is Button) c.Enabled = enabled;
            }
        }

        /// <summary>
        /// With warning set and a field named, the field has not been read yet (the sensor type
        /// comes from the Overview). Otherwise a write to the named page has completed: the page's
        /// values are read back, and their handler reports whether they match.
        /// </summary>
        public void Warning_Error_Messages(string page, string field, bool warning)
        {
            if (warning && field != string.Empty)
            {
                MessageBox.Show(field + " non ancora letto: aprire prima la pagina Overview.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            string readBack = ReadBackVar(page, field);
            if (readBack == null)
            {
                MessageBox.Show("Scrittura avvenuta correttamente.", string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                return;
            }
            if (readBack == "VARS_FD_SETTINGS")
            {
                DatiSettingsLoaded = false;
                ActionNow = Action.Settings;
            }
            Monitor(readBack);
        }

        /// <summary>
        /// The var whose read confirms a write to a page, or null when none does. The loop enable
        /// write's own handler reads it back, before this is called.
        /// </summary>
        internal static string ReadBackVar(string page, string field)
        {
            if (page.StartsWith("ucSetupOutput")) return "VARS_FD_SETUP_OUTPUT";
            if (page.StartsWith("ucSetupLoop")) return "VARS_FD_SETUP_LOOP";
            if (page.StartsWith("ucGeneric_Settings") || page == "VARS_FD_SETTINGS_WRITE") return "VARS_FD_SETTINGS";
            if (page.EndsWith("_PT100")) return "VARS_FD_CAL_PT100";
            if (page.StartsWith("SetCalUrt")) return "VARS_FD_CAL_URT";
            if (page.StartsWith("ucManufactorer") && field != string.Empty && field != "LOOP_ENABLED") return field.StartsWith("VAR_") ? field : "VAR_" + field;
            return null;
        }
    }
}
