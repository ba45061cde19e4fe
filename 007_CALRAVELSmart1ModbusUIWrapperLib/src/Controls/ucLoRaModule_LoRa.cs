/*
 * Builds the LoRa Module page in code. Its Set button clears the form's timeout flag and calls the
 * form's Write_ModuleTransmission, which reads the key, security, auto-join and adaptive-rate
 * fields straight from this page.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>
    /// LoRa Module page: encryption key, network security, output power, auto-join, adaptive rate.
    /// Its Set writes them in the module write's three steps: key and security, output power, then
    /// auto-join and adaptive rate.
    /// </summary>
    public class ucLoRaModule_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        /// <summary>
        /// Spaces are removed before writing, and 32 hex digits are then required.
        /// </summary>
        public TextBox tbLoRaEncryptKey;
        /// <summary>
        /// The items "1" to "3" are written as SelectedIndex + 1.
        /// </summary>
        public ComboBox cbNetworkSecurityID;
        /// <summary>
        /// Values range from 0 to 14.
        /// </summary>
        public NumericUpDown nudOutputPower;
        public CheckBox cbAutoJoin, cbAdaptiveRate;

        public ucLoRaModule_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Build.Page(this, "ucLoRaModule_LoRa", "LoRa Module");
            Build.Add(this, new Label(), "lEncryptKey", "Encryption key", 40, 70, 150);
            tbLoRaEncryptKey = Build.Add(this, new TextBox(), "tbLoRaEncryptKey", "", 200, 68, 300);
            Build.Add(this, new Label(), "lNetworkSecurity", "Network security", 40, 110, 150);
            cbNetworkSecurityID = Build.Add(this, new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList }, "cbNetworkSecurityID", "", 200, 108, 120);
            cbNetworkSecurityID.Items.AddRange(new object[] { "1", "2", "3" });
            Build.Add(this, new Label(), "lOutputPower", "Output power", 40, 150, 150);
            nudOutputPower = Build.Add(this, new NumericUpDown { Maximum = 14 }, "nudOutputPower", "", 200, 148, 80);
            cbAutoJoin = Build.Add(this, new CheckBox(), "cbAutoJoin", "Auto join", 40, 190, 150);
            cbAdaptiveRate = Build.Add(this, new CheckBox(), "cbAdaptiveRate", "Adaptive rate", 200, 190, 150);
            Build.Add(this, new Button(), "bSetModule", "Set", 360, 188, 80).Click += bSetModule_Click;
            ResumeLayout(false);
        }

        private void bSetModule_Click(object sender, EventArgs e)
        {
            // The flag is cleared before every write these pages start.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_ModuleTransmission();
        }
    }
}
