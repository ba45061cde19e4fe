/*
 * Builds the Settings > Advanced page in code with three buttons. Each one clears the form's
 * timeout flag and calls a form write that sends the value 1 to its command variable: device
 * reset, factory reset, or delete stored data. The page keeps no state of its own beyond the form
 * reference.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>Settings > Advanced page of fLoRaWAN: device reset, factory reset, delete stored data.</summary>
    public class ucSettingsAdv_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;

        public ucSettingsAdv_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            SuspendLayout();
            Build.Page(this, "ucSettingsAdv_LoRa", "Settings - Advanced");
            Build.Add(this, new Button(), "bDeviceReset", "Device reset", 40, 70, 180).Click += bDeviceReset_Click;
            Build.Add(this, new Button(), "bFactoryReset", "Factory reset", 40, 110, 180).Click += bFactoryReset_Click;
            Build.Add(this, new Button(), "bDeleteStoredData", "Delete stored data", 40, 150, 180).Click += bDeleteStoredData_Click;
            ResumeLayout(false);
        }

        /// <summary>
        /// Writes 1 to VAR_DEVICE_RESET through the form.
        /// </summary>
        private void bDeviceReset_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_DEVICE_RESET();
        }

        /// <summary>
        /// Writes 1 to VAR_DEVICE_FACTORY_RESET through the form.
        /// </summary>
        private void bFactoryReset_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_DEVICE_FACTORY_RESET();
        }

        /// <summary>
        /// Writes 1 to VAR_DELETE_STORED_DATA through the form.
        /// </summary>
        private void bDeleteStoredData_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_DELETE_STORED_DATA();
        }
    }
}
