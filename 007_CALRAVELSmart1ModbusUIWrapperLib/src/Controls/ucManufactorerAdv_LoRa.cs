using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>Manufacturer > Advanced page of fLoRaWAN, with the session countdown of the manufacturer pages.</summary>
    public class ucManufactorerAdv_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        public Label lbTimer, lbTimer5Minuti;

        public ucManufactorerAdv_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            SuspendLayout();
            Build.Page(this, "ucManufactorerAdv_LoRa", "Manufacturer - Advanced");
            lbTimer = Build.Add(this, new Label { ForeColor = Color.Green }, "lbTimer", "Session", 40, 340, 100);
            lbTimer5Minuti = Build.Add(this, new Label { ForeColor = Color.Lime }, "lbTimer5Minuti", "05:00", 145, 340, 100);
            ResumeLayout(false);
        }
    }
}
