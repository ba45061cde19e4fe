/*
 * Builds the LoRa Tx page in code. It has two time fields, three value checkboxes, and twelve flag
 * checkboxes laid out in four rows (DI1, DI2, DO1, DO2), 35 pixels apart from y 150. Box i*3+k is
 * row i, column k (Tx enable, rise, falling), so index 4 is DI2 rise. Its Set buttons clear the
 * form's timeout flag and call the form's writes, which read these controls.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    /// <summary>
    /// LoRa Tx page: sampling and transmission time, the values sent, and the transmit and edge
    /// flags of the digital inputs and outputs (written by ucLoRaTx_Adv_LoRa's Set I/O, and after
    /// the values sent).
    /// </summary>
    public class ucLoRaTx_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        /// <summary>
        /// The maximum of 65535 lets Write_SamplingTransmission cast each value to ushort without
        /// overflow.
        /// </summary>
        public NumericUpDown nudSampTime, nudTransTime;
        public CheckBox cbUrtValue, cbDpValue, cbPt100Value;
        /// <summary>
        /// The fields are filled from the boxes array in the same order that Write_Digital_I_O
        /// packs them.
        /// </summary>
        public CheckBox cb_DI1_TX_ENABLE, cb_DI1_RISE_EDGE, cb_DI1_FALLING_EDGE, cb_DI2_TX_ENABLE, cb_DI2_RISE_EDGE, cb_DI2_FALLING_EDGE;
        public CheckBox cb_DO1_TX_ENABLE, cb_DO1_RISE_EDGE, cb_DO1_FALLING_EDGE, cb_DO2_TX_ENABLE, cb_DO2_RISE_EDGE, cb_DO2_FALLING_EDGE;

        public ucLoRaTx_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        private void InitializeComponent()
        {
            SuspendLayout();
            Build.Page(this, "ucLoRaTx_LoRa", "LoRa Tx");
            Build.Add(this, new Label(), "lSampTime", "Sampling time", 40, 60, 130);
            nudSampTime = Build.Add(this, new NumericUpDown { Maximum = 65535 }, "nudSampTime", "", 175, 58, 80);
            Build.Add(this, new Label(), "lTransTime", "Transmission time", 290, 60, 140);
            nudTransTime = Build.Add(this, new NumericUpDown { Maximum = 65535 }, "nudTransTime", "", 435, 58, 80);
            Build.Add(this, new Button(), "bSetSamplTrans", "Set", 530, 56, 40).Click += bSetSamplTrans_Click;
            cbUrtValue = Build.Add(this, new CheckBox(), "cbUrtValue", "URT", 40, 100, 100);
            cbDpValue = Build.Add(this, new CheckBox(), "cbDpValue", "Dew Point", 175, 100, 100);
            cbPt100Value = Build.Add(this, new CheckBox(), "cbPt100Value", "PT100", 310, 100, 100);
            Build.Add(this, new Button(), "bSetTxEnable", "Set", 435, 98, 80).Click += bSetTxEnable_Click;
            string[] io = { "DI1", "DI2", "DO1", "DO2" };
            var boxes = new CheckBox[12];
            for (int i = 0; i < 4; i++)
            {
                int y = 150 + i * 35;
                Build.Add(this, new Label(), "l" + io[i], io[i], 40, y + 4, 50);
                boxes[i * 3] = Build.Add(this, new CheckBox(), "cb_" + io[i] + "_TX_ENABLE", "Tx enable", 100, y, 120);
                boxes[i * 3 + 1] = Build.Add(this, new CheckBox(), "cb_" + io[i] + "_RISE_EDGE", "Rise edge", 230, y, 120);
                boxes[i * 3 + 2] = Build.Add(this, new CheckBox(), "cb_" + io[i] + "_FALLING_EDGE", "Falling edge", 360, y, 130);
            }
            cb_DI1_TX_ENABLE = boxes[0]; cb_DI1_RISE_EDGE = boxes[1]; cb_DI1_FALLING_EDGE = boxes[2];
            cb_DI2_TX_ENABLE = boxes[3]; cb_DI2_RISE_EDGE = boxes[4]; cb_DI2_FALLING_EDGE = boxes[5];
            cb_DO1_TX_ENABLE = boxes[6]; cb_DO1_RISE_EDGE = boxes[7]; cb_DO1_FALLING_EDGE = boxes[8];
            cb_DO2_TX_ENABLE = boxes[9]; cb_DO2_RISE_EDGE = boxes[10]; cb_DO2_FALLING_EDGE = boxes[11];
            ResumeLayout(false);
        }

        private void bSetSamplTrans_Click(object sender, EventArgs e)
        {
            // The form's write reads both time fields itself.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_SamplingTransmission();
        }

        private void bSetTxEnable_Click(object sender, EventArgs e)
        {
            // The form chooses the PT100 or URT checkbox by its sensor type.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.Write_TxEnable();
        }
    }
}
