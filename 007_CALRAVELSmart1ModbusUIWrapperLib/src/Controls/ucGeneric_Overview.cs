/*
 * Builds the Overview page in code: six caption-and-value rows, 30 pixels apart from y 70 to 220,
 * and a hidden warning icon below them. The LoRa subclass adds only the reference to its form.
 */
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>The Overview page of fURTBB: the identity read from the device.</summary>
    public class ucGeneric_Overview : UserControl
    {
        public Label lModuloNameValue;
        public Label lFirmwareRevisionValue;
        public Label lHardwareRevisionValue;
        public Label lUniqueID_Value;
        public Label lSensorSN_Value;
        public Label lDeviceID_Value;
        /// <summary>
        /// Shows the system warning icon, but it stays hidden until other code sets Visible.
        /// </summary>
        public PictureBox pbWarning;

        public ucGeneric_Overview()
        {
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Build.Page(this, GetType().Name, "Overview");
            lModuloNameValue = Build.Row(this, "lModuloNameValue", "Model", 70);
            lFirmwareRevisionValue = Build.Row(this, "lFirmwareRevisionValue", "Firmware Revision", 100);
            lHardwareRevisionValue = Build.Row(this, "lHardwareRevisionValue", "Hardware Revision", 130);
            lUniqueID_Value = Build.Row(this, "lUniqueID_Value", "Unique ID", 160);
            lSensorSN_Value = Build.Row(this, "lSensorSN_Value", "Sensor S/N", 190);
            lDeviceID_Value = Build.Row(this, "lDeviceID_Value", "Device ID", 220);
            pbWarning = Build.Add(this, new PictureBox(), "pbWarning", "", 40, 260, 32);
            pbWarning.Image = System.Drawing.SystemIcons.Warning.ToBitmap();
            pbWarning.Visible = false;
            ResumeLayout(false);
        }
    }

    /// <summary>The Overview page of fLoRaWAN.</summary>
    public class ucGeneric_Overview_LoRa : ucGeneric_Overview
    {
        private fLoRaWAN thisformInvoke;

        public ucGeneric_Overview_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
        }
    }
}
