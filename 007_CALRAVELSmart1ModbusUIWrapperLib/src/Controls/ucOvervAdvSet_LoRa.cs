/*
 * Panel of LoRa module information labels that keeps a reference to its owning fLoRaWAN form.
 */
using System.Windows.Forms;
namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucOvervAdvSet_LoRa : UserControl
    {
        fLoRaWAN thisformInvoke;
        public ucOvervAdvSet_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }
    }
}
