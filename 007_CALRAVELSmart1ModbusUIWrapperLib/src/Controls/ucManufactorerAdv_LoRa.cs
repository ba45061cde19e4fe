/*
 * Builds the Manufacturer > Advanced page in code: a LoRa type field with a Set button that clears
 * the form's timeout flag and calls Write_LORA_TYPE. The form reads nudLoraType when it writes.
 * The two labels at the bottom hold the session caption and a countdown that starts as "05:00";
 * this class never changes them.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>Manufacturer > Advanced page of fLoRaWAN: the LoRa type, with the session countdown of the manufacturer pages.</summary>
    public class ucManufactorerAdv_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        /// <summary>
        /// These are public so that other code can update the countdown text.
        /// </summary>
        public Label lbTimer, lbTimer5Minuti;
        public NumericUpDown nudLoraType;

        public ucManufactorerAdv_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            SuspendLayout();
            Build.Page(this, "ucManufactorerAdv_LoRa", "Manufacturer - Advanced");
            Build.Add(this, new Label(), "lLoraType", "LoRa type", 40, 70, 150);
            // The value is 0 to 65535; Write_LORA_TYPE sends it as a float.
            nudLoraType = Build.Add(this, new NumericUpDown { Maximum = 65535 }, "nudLoraType", "", 200, 68, 80);
            Build.Add(this, new Button(), "bSetLoraType", "Set", 300, 66, 80).Click += bSetLoraType_Click;
            lbTimer = Build.Add(this, new Label { ForeColor = Color.Green }, "lbTimer", "Session", 40, 340, 100);
            lbTimer5Minuti = Build.Add(this, new Label { ForeColor = Color.Lime }, "lbTimer5Minuti", "05:00", 145, 340, 100);
            ResumeLayout(false);
        }

        private void bSetLoraType_Click(object sender, EventArgs e)
        {
            // The flag is cleared before the write, as on the other pages.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_LORA_TYPE();
        }
    }
}
