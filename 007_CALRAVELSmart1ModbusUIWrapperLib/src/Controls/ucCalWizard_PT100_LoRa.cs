/*
 * Runs a two-point calibration wizard hosted by an fLoRaWAN form. The user types a desired value
 * beside the shown reading, presses Next to store point 1, then does the same for point 2 and
 * presses OK. bOK_Click passes both pairs to the form's CalcolaGainEOffset and, on success, writes
 * gain and offset into the form and the ucCalPT100_Lora text boxes. bNext_Click must run before
 * bOK_Click, because it fills the point 1 fields that OK reuses.
 */
using System;
using System.Windows.Forms;
using System.Globalization;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalWizard_PT100_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;

        /// <summary>
        /// All four calibration inputs start at -1 and hold a value only after the matching step
        /// parses it.
        /// </summary>
        private float PT100_OUT_Point1_Reading = -1;
        private float PT100_OUT_Point1_ValueDes = -1;
        private float PT100_OUT_Point2_Reading = -1;
        private float PT100_OUT_Point2_ValueDes = -1;
        /// <summary>
        /// Filled by reference by CalcolaGainEOffset; copied to the form only when that call
        /// returns true.
        /// </summary>
        private float PT100_Gain = -1;
        private float PT100_Offset = -1;

        public ucCalWizard_PT100_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        private void bAnnulla_Click(object sender, EventArgs e)
        {
            // Cancel hides the wizard and restores the point 1 state, so the next showing starts
            // from the first step.
            this.SendToBack();
            this.Visible = false;

            gbSignal.Text = "Point 1 Signal";
            bNext.Text = "Next";
            bNext.Enabled = true;
            bOK.Enabled = false;

            lbTempReadingValue.Text = "-----------------------";
            txtTempDes.Text = string.Empty;

            Application.DoEvents();
            thisformInvoke.Read_PT100_OUT(true);
            Application.DoEvents();
        }
        private void ucCalWizard_Load(object sender, EventArgs e)
        {
            bOK.Enabled = false;
        }
        private void bNext_Click(object sender, EventArgs e)
        {
            if (bNext.Text == "Next")
            {
                // TryParse under the current culture only gates the input; the stored value is
                // parsed again invariantly after replacing commas, so "12,5" becomes "12.5" and
                // then 12.5.
                if (Single.TryParse(lbTempReadingValue.Text, out PT100_OUT_Point1_Reading)) { PT100_OUT_Point1_Reading = Single.Parse(lbTempReadingValue.Text.Replace(',', '.'), CultureInfo.InvariantCulture); }
                else
                { MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }

                if (Single.TryParse(txtTempDes.Text, out PT100_OUT_Point1_ValueDes)) { PT100_OUT_Point1_ValueDes = Single.Parse(txtTempDes.Text.Replace(',', '.'), CultureInfo.InvariantCulture); }
                else
                { MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }

                gbSignal.Text = "Point 2 Signal";
                // Switches to point 2: Next is disabled and OK enabled, so the second pair can
                // only be taken by bOK_Click.
                bNext.Enabled = false;
                bOK.Enabled = true;

                // Clears the reading and the desired value through the form's ucCalWIZ_PT100_Lora
                // reference, ready for point 2 entry.
                thisformInvoke.ucCalWIZ_PT100_Lora.lbTempReadingValue.Text = "-----------------------";
                thisformInvoke.ucCalWIZ_PT100_Lora.txtTempDes.Text = string.Empty;
            }
            else
            {
                bNext.Enabled = false;
                bOK.Enabled = true;
            }
        }
        private void bOK_Click(object sender, EventArgs e)
        {
            string ris = null;

            // Asks the form to read the PT100 output again before the label is parsed; DoEvents
            // lets pending UI messages run around that call.
            Application.DoEvents();
            thisformInvoke.Read_PT100_OUT(true);
            Application.DoEvents();

            if (Single.TryParse(lbTempReadingValue.Text, out PT100_OUT_Point2_Reading)) { PT100_OUT_Point2_Reading = Single.Parse(lbTempReadingValue.Text.Replace(',', '.'), CultureInfo.InvariantCulture); }
            else
            { MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }

            if (Single.TryParse(txtTempDes.Text, out PT100_OUT_Point2_ValueDes)) { PT100_OUT_Point2_ValueDes = Single.Parse(txtTempDes.Text.Replace(',', '.'), CultureInfo.InvariantCulture); }
            else
            { MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }

            // If the calculation fails, the method returns before writing anything, so the form
            // keeps its previous gain and offset.
            if (!thisformInvoke.CalcolaGainEOffset(ref PT100_Gain, ref PT100_Offset, PT100_OUT_Point1_Reading, PT100_OUT_Point1_ValueDes, PT100_OUT_Point2_Reading, PT100_OUT_Point2_ValueDes, ref ris))
            { MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error); return; }

            thisformInvoke.PT100_GAIN_Value = PT100_Gain;
            thisformInvoke.ucCalPT100_Lora.tbGain_PT100.Text = PT100_Gain.ToString();

            thisformInvoke.PT100_OFFSET_Value = PT100_Offset;
            thisformInvoke.ucCalPT100_Lora.tbOffset_PT100.Text = PT100_Offset.ToString();

            this.SendToBack();
            this.Visible = false;
        }
        private void txtTempDes_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Blocks "-0" and a comma that is the first character or comes right after a lone
            // minus.
            if (e.KeyChar == '0')
                if (txtTempDes.Text.Length == 1 && txtTempDes.Text == "-")
                { e.Handled = true; return; }

            if (e.KeyChar == ',')
                if (txtTempDes.Text.Length == 0)
                { e.Handled = true; return; }

            if (e.KeyChar == ',')
                if (txtTempDes.Text == "-")
                { e.Handled = true; return; }

            if (e.KeyChar == '-')
                if (txtTempDes.Text.IndexOf('-') < 0)
                    if (txtTempDes.Text.Length == 0)
                        if (txtTempDes.Text.IndexOf(',') >= 0)
                        { return; }

            // A comma or minus passes only while none is already present; a minus may be typed at
            // any position.
            if (e.KeyChar == ',')
                if (txtTempDes.Text.IndexOf(',') < 0)
                { return; }

            if (e.KeyChar == '-')
                if (txtTempDes.Text.IndexOf('-') < 0)
                { return; }

            // Other keys pass only if the form's IsNumeric accepts them or they are backspace (8).
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            { e.Handled = true; }
        }
    }
}
