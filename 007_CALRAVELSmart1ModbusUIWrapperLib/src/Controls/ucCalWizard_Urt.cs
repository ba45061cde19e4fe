/*
 * Runs a two-point calibration wizard, first for the humidity output and then for the temperature
 * output, on top of a host form of type fURTBB. The wizard's position is not held in fields: it is
 * read from the label texts lTipoSensore (which sensor) and gbSignal (point 1 or point 2), so
 * handlers compare and rewrite those exact strings. Next stores each point's reading and desired
 * value. After humidity point 2 it asks the host's CalcolaGainEOffset for gain and offset. OK
 * completes the current sensor's second point, range-checks the result, writes it into the host's
 * ucCalURT boxes and hides the wizard. Cancel resets the texts and hides it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalWizard_Urt : UserControl
    {
        /// <summary>
        /// Host form that every handler calls for reads, the gain/offset calculation, digit checks
        /// and the destination text boxes; the handlers assume it is not null.
        /// </summary>
        private fURTBB thisformInvoke = null;

        /// <summary>
        /// The host is stored before InitializeComponent, so it is set before any handler that
        /// InitializeComponent wires can run.
        /// </summary>
        public ucCalWizard_Urt(fURTBB formInvoke)
        {
            this.thisformInvoke = formInvoke;
            InitializeComponent();
        }

        /// <summary>
        /// Cancel compares the sensor label against the same literals that Next and Skip write; any
        /// change to those strings must be made in every handler.
        /// </summary>
        private void bAnnulla_Click(object sender, EventArgs e)
        {
            if (lTipoSensore.Text == "SENSORE UMIDITA'")
            {
                thisformInvoke.Read_UR_OUT(true);
            }

            if (lTipoSensore.Text == "SENSORE TEMPERATURA")
            {
                thisformInvoke.Read_T_OUT(true);
            }

            lbUrtReadingValue.Text = "-----------------------";
            txtTempDes.Text = string.Empty;

            // Puts the wizard back in its point 1 state: Next and Skip look for "Point 1 Signal"
            // and re-enabled Skip. The lTipoSensore text is left as it is.
            this.SendToBack();
            this.Visible = false;
            gbSignal.Text = "Point 1 Signal";
            bNext.Text = "Next";
            bSkip.Enabled = true;
            // Each DoEvents pumps pending window messages, so the hide and the relabelled controls
            // are processed between the host read calls.
            Application.DoEvents();

            thisformInvoke.Read_UR_OUT(true);
            Application.DoEvents();

            thisformInvoke.Read_T_OUT(true);
            Application.DoEvents();
        }

        /// <summary>
        /// Humidity working values; -1 marks "not yet captured". They persist between clicks, so OK
        /// on point 2 uses the point 1 pair stored earlier by Next.
        /// </summary>
        private float UR_OUT_Point1_Reading = -1,
            UR_OUT_Point1_ValueDES = -1,
            UR_OUT_Point2_Reading = -1,
            UR_OUT_Point2_ValueDES = -1,
            UR_Gain = -1,
            UR_Offset = -1;

        /// <summary>
        /// Temperature counterparts of the humidity fields, filled by the temperature point 1
        /// branch of Next and by OK.
        /// </summary>
        private float T_OUT_Point1_Reading = -1,
            T_OUT_Point1_ValueDES = -1,
            T_OUT_Point2_Reading = -1,
            T_OUT_Point2_ValueDES = -1,
            T_Gain = -1,
            T_Offset = -1;

        /// <summary>
        /// Keeps the timer group above sibling controls it may overlap when the control loads.
        /// </summary>
        private void ucCalWizard_Load(object sender, EventArgs e)
        {
            gBTimerWizUrt.BringToFront();
        }

        /// <summary>
        /// Advances one step per click, chosen by the pair (sensor label, group caption): humidity
        /// point 1, then humidity point 2 with the calculation, then temperature point 1. Any
        /// failed parse or calculation returns early and leaves the step unchanged, so the user can
        /// correct the input and click again.
        /// </summary>
        private void bNext_Click(object sender, EventArgs e)
        {
            if (lTipoSensore.Text == "SENSORE UMIDITA'" && gbSignal.Text == "Point 1 Signal")
            {
                // TryParse with the current culture only acts as a gate; the stored value is then
                // reparsed with the invariant culture, which overwrites what TryParse wrote.
                if (
                    float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point1_Reading))
                {
                    UR_OUT_Point1_Reading = float.Parse(lbUrtReadingValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (
                    float.TryParse(txtTempDes.Text, out UR_OUT_Point1_ValueDES))
                {
                    // Commas are turned into dots before the invariant parse, so a desired value
                    // typed as "23,5" is stored as 23.5.
                    UR_OUT_Point1_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                gbSignal.Text = "Point 2 Signal";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                // OK becomes usable only once point 1 has been stored, because OK reads its point
                // 1 values from the fields.
                bOK.Enabled = true;
            }
            else if (lTipoSensore.Text == "SENSORE UMIDITA'" && gbSignal.Text == "Point 2 Signal")
            {
                if (
                    float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point2_Reading))
                {
                    UR_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (
                    float.TryParse(txtTempDes.Text, out UR_OUT_Point2_ValueDES))
                {
                    UR_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                string gainEOffsetString = null;
                // Gain and offset come back through the ref arguments. A false return keeps the
                // wizard on humidity point 2.
                if (!thisformInvoke.CalcolaGainEOffset(ref UR_Gain, ref UR_Offset, UR_OUT_Point1_Reading, UR_OUT_Point1_ValueDES,
                    UR_OUT_Point2_Reading, UR_OUT_Point2_ValueDES, ref gainEOffsetString))
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                // After humidity point 2 the wizard moves on to temperature point 1, with the
                // humidity result in the calibration boxes. Skip is disabled so the flow cannot
                // jump again.
                gbSignal.Text = "Point 1 Signal";
                lTipoSensore.Text = "SENSORE TEMPERATURA";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                bOK.Enabled = false;
                thisformInvoke.Read_UR_OUT(true);
                thisformInvoke.Read_T_OUT(false);
                bSkip.Enabled = false;

                // The humidity result is copied to the host boxes here without the -100..100 check
                // that OK applies.
                thisformInvoke.ucCalURT.tbUrGain.Text = UR_Gain.ToString();
                thisformInvoke.ucCalURT.tbOffsetUR.Text = UR_Offset.ToString();
            }
            else if (lTipoSensore.Text == "SENSORE TEMPERATURA" && gbSignal.Text == "Point 1 Signal")
            {
                // The temperature point 1 pair is only stored here; the temperature gain and
                // offset are computed later by OK.
                if (
                    float.TryParse(lbUrtReadingValue.Text, out T_OUT_Point1_Reading))
                {
                    T_OUT_Point1_Reading = float.Parse(lbUrtReadingValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (
                    float.TryParse(txtTempDes.Text, out T_OUT_Point1_ValueDES))
                {
                    T_OUT_Point1_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                gbSignal.Text = "Point 2 Signal";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                bOK.Enabled = true;
                bSkip.Enabled = false;
                // With Next and Skip disabled, only OK (or Cancel) can end the temperature pass.
                bNext.Enabled = false;
            }
        }

        /// <summary>
        /// Jumps straight to temperature point 1 and leaves the humidity fields at whatever they
        /// hold, initially -1.
        /// </summary>
        private void bSkip_Click(object sender, EventArgs e)
        {
            lTipoSensore.Text = "SENSORE TEMPERATURA";
            gbSignal.Text = "Point 1 Signal";
            bSkip.Enabled = false;
            bOK.Enabled = false;
            lbUrtReadingValue.Text = "-----------------------";
            txtTempDes.Text = string.Empty;

            // Passes the same arguments as the end of humidity point 2 in Next, so both routes
            // reach temperature point 1 with the same host read calls.
            thisformInvoke.Read_UR_OUT(true);
            thisformInvoke.Read_T_OUT(false);
        }

        /// <summary>
        /// Completes point 2 for whichever sensor the label names, computes gain and offset, and
        /// applies them only if both are within -100..100. Otherwise it shows a message and the
        /// wizard stays open for a retry.
        /// </summary>
        private void bOK_Click(object sender, EventArgs e)
        {
            // Clears the host's timeout-message flag before the reads below.
            thisformInvoke.bTimeOutErrShown = false;
            string gainEOffsetString = null;

            Application.DoEvents();

            thisformInvoke.Read_UR_OUT(true);
            Application.DoEvents();

            thisformInvoke.Read_T_OUT(true);
            Application.DoEvents();

            if (lTipoSensore.Text == "SENSORE UMIDITA'")
            {
                // Point 2 is taken from the current boxes; point 1 must already be in the fields
                // from Next.
                if (
                    float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point2_Reading))
                {
                    UR_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (
                    float.TryParse(txtTempDes.Text, out UR_OUT_Point2_ValueDES))
                {
                    UR_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                // The ref string receives whatever extra text the host produces; it is not used
                // afterwards.
                if (!thisformInvoke.CalcolaGainEOffset(ref UR_Gain, ref UR_Offset, UR_OUT_Point1_Reading, UR_OUT_Point1_ValueDES,
                    UR_OUT_Point2_Reading, UR_OUT_Point2_ValueDES, ref gainEOffsetString))
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                // Limits are inclusive: a gain of exactly 100 passes and 100.5 is rejected. The
                // host boxes are written only after both checks pass.
                if (UR_Gain < -100 || UR_Gain > 100)
                {
                    MessageBox.Show("Il Valore Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (UR_Offset < -100 || UR_Offset > 100)
                {
                    MessageBox.Show("Il Valore Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                thisformInvoke.ucCalURT.tbUrGain.Text = UR_Gain.ToString();
                thisformInvoke.ucCalURT.tbOffsetUR.Text = UR_Offset.ToString();
                this.SendToBack();
                this.Visible = false;

            }
            else if (lTipoSensore.Text == "SENSORE TEMPERATURA")
            {
                // Same sequence as the humidity branch, using the temperature fields and the
                // temperature boxes.
                if (
                    float.TryParse(lbUrtReadingValue.Text, out T_OUT_Point2_Reading))
                {
                    T_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text, System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (
                    float.TryParse(txtTempDes.Text, out T_OUT_Point2_ValueDES))
                {
                    T_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (!thisformInvoke.CalcolaGainEOffset(ref T_Gain, ref T_Offset, T_OUT_Point1_Reading, T_OUT_Point1_ValueDES,
                    T_OUT_Point2_Reading, T_OUT_Point2_ValueDES, ref gainEOffsetString))
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (T_Gain < -100 || T_Gain > 100)
                {
                    MessageBox.Show("Il Valore Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                if (T_Offset < -100 || T_Offset > 100)
                {
                    MessageBox.Show("Il Valore Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                    return;
                }

                // On success the wizard hides itself but leaves its labels as they are; only
                // Cancel resets them.
                thisformInvoke.ucCalURT.tbTempGain.Text = T_Gain.ToString();
                thisformInvoke.ucCalURT.tbTempOffset.Text = T_Offset.ToString();
                this.SendToBack();
                this.Visible = false;
            }
        }

        /// <summary>
        /// Filters keystrokes by what the text already contains, not by caret position. Branches
        /// are checked in order, and an empty branch lets the key through.
        /// </summary>
        private void txtTempDes_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Example: with the box holding "-", pressing '0' is swallowed, so "-0" cannot be
            // started.
            if (e.KeyChar == '0' && txtTempDes.Text.Length == 1 && txtTempDes.Text == "-")
            {
                e.Handled = true;
            }
            else if (e.KeyChar == ',' && txtTempDes.Text.Length == 0)
            {
                // A comma is refused in an empty box or after a lone minus, while a dot in an
                // empty box still reaches the separator branch below and is accepted when no
                // separator exists yet.
                e.Handled = true;
            }
            else if (e.KeyChar == ',' && txtTempDes.Text == "-")
            {
                e.Handled = true;
            }
            else if (e.KeyChar == '-' && txtTempDes.Text.IndexOf('-') < 0 && txtTempDes.Text.Length == 0 && txtTempDes.Text.IndexOf(',') >= 0)
            {
            }
            else if ((e.KeyChar == ',' || e.KeyChar == '.') && txtTempDes.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
            }
            else if (e.KeyChar == '-' && txtTempDes.Text.IndexOf('-') < 0)
            {
            }
            else if (!(thisformInvoke.IsNumeric(e.KeyChar.ToString()) || e.KeyChar == (char)Keys.Back))
            {
                // Any other key is rejected unless the host's IsNumeric accepts it or it is
                // Backspace. A second separator or minus also ends up here, because the earlier
                // branches allow only the first one.
                e.Handled = true;
            }
        }
    }
}
