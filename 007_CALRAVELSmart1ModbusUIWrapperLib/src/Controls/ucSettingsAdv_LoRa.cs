using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>Settings > Advanced page of fLoRaWAN.</summary>
    public class ucSettingsAdv_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;

        public ucSettingsAdv_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            Build.Page(this, "ucSettingsAdv_LoRa", "Settings - Advanced");
        }
    }
}
