/*
 * Two-point calibration wizard for a PT100 output. The first Next stores the read value and the
 * desired value for point 1. OK then stores point 2 and has the owning fURTBB form compute gain
 * and offset from the four numbers. The results are written to the ucCalPT100 text boxes. Load and
 * Cancel disable OK, and the first Next enables it only after both point 1 values parse. Cancel
 * hides the panel and puts it back into its point 1 state.
 */
using CALRAVEL.Smart1.Modbus.UI.WrapperLib;
using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalWizard_PT100 : UserControl
    {
        /// <summary>
        /// Owning form: it supplies the device read, the IsNumeric check, the gain and offset
        /// calculation and the target ucCalPT100 text boxes.
        /// </summary>
        private fURTBB thisformInvoke = null;
        /// <summary>
        /// -1 is only the start value. Each TryParse below writes its field through the out
        /// argument, so a failed parse leaves 0 there before the method returns.
        /// </summary>
        private float PT100_OUT_Point1_Reading = -1, PT100_OUT_Point1_ValueDes = -1;
        private float PT100_OUT_Point2_Reading = -1, PT100_OUT_Point2_ValueDes = -1;
        /// <summary>
        /// Filled by reference in CalcolaGainEOffset and then copied into the ucCalPT100 text
        /// boxes.
        /// </summary>
        private float PT100_Gain = -1, PT100_Offset = -1;

        public ucCalWizard_PT100(fURTBB formInvoke)
        {
            this.thisformInvoke = formInvoke;
            InitializeComponent();
        }

        /// <summary>
        /// Hides the wizard and returns the title, buttons and both input fields to their point 1
        /// state, so the next opening starts over. Stored point values stay until the next Next
        /// overwrites them.
        /// </summary>
        private void bAnnulla_Click(object sender, EventArgs e)
        {
            this.SendToBack();
            this.Visible = false;
            this.gbSignal.Text = "Point 1 Signal";
            this.bNext.Text = "Next";
            this.bNext.Enabled = true;
            this.bOK.Enabled = false;
            this.lbTempReadingValue.Text = "-----------------------";
            this.txtTempDes.Text = String.Empty;
            // DoEvents before and after the read lets the form handle pending messages, such as
            // the repaint after hiding.
            Application.DoEvents();
            this.thisformInvoke.Read_PT100_OUT(true);
            Application.DoEvents();
        }

        private void ucCalWizard_Load(object sender, EventArgs e)
        {
            this.bOK.Enabled = false;
        }

        private void bNext_Click(object sender, EventArgs e)
        {
            if (this.bNext.Text == "Next")
            {
                if (float.TryParse(this.lbTempReadingValue.Text, out PT100_OUT_Point1_Reading))
                {
                    // Parsed again with the invariant culture, so '.' is taken as the decimal
                    // separator whatever the system locale.
                    PT100_OUT_Point1_Reading = (float.Parse(this.lbTempReadingValue.Text, CultureInfo.InvariantCulture));
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                if (float.TryParse(this.txtTempDes.Text, out PT100_OUT_Point1_ValueDes))
                {
                    // Commas become dots before parsing, so "12,5" becomes "12.5" and then 12.5f.
                    PT100_OUT_Point1_ValueDes = (float.Parse(this.txtTempDes.Text.Replace(',', '.'), CultureInfo.InvariantCulture));
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione",
                                MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                // Switches the same fields over to point 2. Next is disabled here, so only OK or
                // Cancel can go on.
                this.gbSignal.Text = "Point 2 Signal";
                this.bNext.Enabled = false;
                this.bOK.Enabled = true;
                // Clears the read and desired fields of the form's ucCalWIZ_PT100 control so that
                // point 2 starts empty.
                this.thisformInvoke.ucCalWIZ_PT100.lbTempReadingValue.Text = "-----------------------";
                this.thisformInvoke.ucCalWIZ_PT100.txtTempDes.Text = String.Empty;
            }
            else
            {
                this.bNext.Enabled = false;
                this.bOK.Enabled = true;
            }
        }

        private void bOK_Click(object sender, EventArgs e)
        {
            string Result = null;
            // Reset on the form before the read that supplies point 2.
            this.thisformInvoke.bTimeOutErrShown = false;
            Application.DoEvents();
            this.thisformInvoke.Read_PT100_OUT(true);
            Application.DoEvents();

            // The point 2 reading is parsed from the label after Read_PT100_OUT returns. Point 1
            // values come from the earlier Next.
            if (float.TryParse(this.lbTempReadingValue.Text, out PT100_OUT_Point2_Reading))
            {
                PT100_OUT_Point2_Reading = (float.Parse(this.lbTempReadingValue.Text, CultureInfo.InvariantCulture));
            }
            else
            {
                MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            if (float.TryParse(this.txtTempDes.Text, out PT100_OUT_Point2_ValueDes))
            {
                PT100_OUT_Point2_ValueDes = (float.Parse(this.txtTempDes.Text.Replace(',', '.'), CultureInfo.InvariantCulture));
            }
            else
            {
                MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // Two readings are paired with two desired values. A false return shows an error and
            // leaves the ucCalPT100 boxes and the wizard as they are.
            if (!this.thisformInvoke.CalcolaGainEOffset(ref  PT100_Gain, ref  PT100_Offset,
                PT100_OUT_Point1_Reading, PT100_OUT_Point1_ValueDes,
                PT100_OUT_Point2_Reading, PT100_OUT_Point2_ValueDes,
                ref Result))
            {
                MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione",
                            MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }

            // The result goes to the text boxes of ucCalPT100 only: the form values keep what the
            // device holds, so Set Parameters sees the change and writes it.
            this.thisformInvoke.ucCalPT100.tbGain_PT100.Text = PT100_Gain.ToString();
            this.thisformInvoke.ucCalPT100.tbOffset_PT100.Text = PT100_Offset.ToString();

            // Hidden only after gain and offset have been written.
            this.SendToBack();
            this.Visible = false;
        }

        /// <summary>
        /// Filter for the desired value. It blocks '0' straight after a lone '-' and blocks ',' as
        /// the first character or right after '-'. It accepts one ',' or '.' and one '-'. Otherwise
        /// only keys passing IsNumeric, plus Backspace, are kept.
        /// </summary>
        private void txtTempDes_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Example: with "-" in the box, typing '0' is dropped.
            if (e.KeyChar == '0' && txtTempDes.Text.Length == 1 && txtTempDes.Text == "-")
            {
                e.Handled = true;
                return;
            }
            // A comma can't start the number, and the next check blocks it right after a lone '-'.
            if (e.KeyChar == ',' && txtTempDes.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }
            if (e.KeyChar == ',' && txtTempDes.Text == "-")
            {
                e.Handled = true;
                return;
            }
            if (e.KeyChar == '-' && txtTempDes.Text.IndexOf('-') < 0 && txtTempDes.Text.Length == 0 && txtTempDes.Text.IndexOf(',') >= 0)
            {
                return;
            }
            // Example: with "12", the first ',' or '.' passes. Once the text holds one, a second
            // separator falls through to the IsNumeric check below.
            if ((e.KeyChar == ',' || e.KeyChar == '.') && txtTempDes.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                return;
            }
            // '-' is let through at any caret position as long as the text has none yet.
            if (e.KeyChar == '-' && txtTempDes.Text.IndexOf('-') < 0)
            {
                return;                
            }
            // Returning without setting Handled lets the key in. Here anything that isn't numeric
            // per the form and isn't Backspace is dropped.
            if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (Char)Keys.Back)
            {
                e.Handled = true;
            }
        }
    }
}
