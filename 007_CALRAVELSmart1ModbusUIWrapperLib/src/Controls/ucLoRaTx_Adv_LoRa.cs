/*
 * Sends the LoRa advanced panel's button clicks to write methods on the fLoRaWAN form passed to
 * the constructor; the control keeps only that reference. The Set, Send and both Reset handlers
 * clear the form's bTimeOutErrShown flag before calling their write method, while the Set I/O
 * handler calls Write_Digital_I_O and leaves the flag as it is.
 */
using System;
using System.Windows.Forms;
namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucLoRaTx_Adv_LoRa : UserControl
    {
        fLoRaWAN thisformInvoke;
        public ucLoRaTx_Adv_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        private void cbAdvSetting_CheckedChanged(object sender, EventArgs e)
        {

            } 
        private void bSet_IO_Click(object sender, EventArgs e)
        {
            thisformInvoke.Write_Digital_I_O();
        }

        private void bSetTransm_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_LORA_ACK();
        }

        private void lToolTipRetries_MouseHover(object sender, EventArgs e)
        {
            // The range in this text matches the designer limits of nudRetries, 1 to 8; both that
            // control and this label start hidden.
            toolTipX.Show("Min Value: 1 ÷ Max Value: 8", lToolTipRetries); 
            lToolTipRetries.Update();
            lToolTipRetries.Refresh();
        }

        private void bSendData_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_LORA_SEND_DATA();
        }

        private void bResetModule_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_LORA_RESET();
        }

        private void bResetFactory_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_LORA_FACTORY_RESET();
        }
    }
}
