/*
 * Calibration panel for a UR and a Temp channel, each with a gain and an offset, that works
 * through its owning fURTBB form rather than talking to a device itself. Each button sets the
 * form's ActionNow, then calls a form method (GetCalibrationValues, ManagePasswordManufacturer,
 * Read_UR_OUT) or switches which sibling control is visible. Set Parameters validates the four
 * text boxes, writes parsed floats into the form's calibration values and picks the action from
 * which pairs are filled. Four matching KeyPress filters keep each box close to a signed decimal
 * as it is typed.
 */
using System;
using System.Windows.Forms;
using System.Globalization;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalibration_URT : UserControl
    {
        /// <summary>
        /// Owning form: it holds the state this control reads and writes (ActionNow, the four
        /// calibration values, StartDateWriting, bTimeOutErrShown) and the sibling controls it
        /// shows or hides.
        /// </summary>
        private fURTBB thisformInvoke;

        public ucCalibration_URT(fURTBB formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }

        /// <summary>
        /// Cancel empties the four boxes so the next visit starts blank, sets the form to
        /// ManufLogin, hides this panel and shows the manufacturer panel in its place.
        /// </summary>
        private void bExit_Click(object sender, EventArgs e)
        {
            tbUrGain.Text = string.Empty;
            tbOffsetUR.Text = string.Empty;
            tbTempGain.Text = string.Empty;
            tbTempOffset.Text = string.Empty;

            thisformInvoke.ActionNow = fURTBB.Action.ManufLogin;
            this.Visible = false;
            thisformInvoke.ucManufacturer.Visible = true;
        }

        /// <summary>
        /// Returns silently when all four boxes are empty; otherwise it checks the pairs, then the
        /// ranges, then whether anything changed, and only then stores the values on the form and
        /// hands the write to ManagePasswordManufacturer.
        /// </summary>
        private void bSetParams_Click(object sender, EventArgs e)
        {
            if (tbUrGain.Text.Length == 0 && tbOffsetUR.Text.Length == 0 && tbTempGain.Text.Length == 0 && tbTempOffset.Text.Length == 0)
            {
                return;
            }

            // A gain without its offset, or an offset without its gain, is refused. The UR and
            // Temp pairs are checked separately, so one pair may be left fully empty.
            if ((tbUrGain.Text.Length > 0 && tbOffsetUR.Text.Length == 0) || (tbUrGain.Text.Length == 0 && tbOffsetUR.Text.Length > 0))
            {
                MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            if ((tbTempGain.Text.Length > 0 && tbTempOffset.Text.Length == 0) || (tbTempGain.Text.Length == 0 && tbTempOffset.Text.Length > 0))
            {
                MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                return;
            }

            // Only filled boxes are range checked. The message cites -100 to 100, but the limit
            // itself is decided by fURTBB.IsOutOfCalibrationRange.
            if (tbUrGain.Text.Length > 0)
            {
                if (fURTBB.IsOutOfCalibrationRange(tbUrGain.Text))
                {
                    MessageBox.Show("Il Valore UR Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }

            if (tbOffsetUR.Text.Length > 0)
            {
                if (fURTBB.IsOutOfCalibrationRange(tbOffsetUR.Text))
                {
                    MessageBox.Show("Il Valore UR Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }

            if (tbTempGain.Text.Length > 0)
            {
                if (fURTBB.IsOutOfCalibrationRange(tbTempGain.Text))
                {
                    MessageBox.Show("Il Valore Temp Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }

            if (tbTempOffset.Text.Length > 0)
            {
                if (fURTBB.IsOutOfCalibrationRange(tbTempOffset.Text))
                {
                    MessageBox.Show("Il Valore Temp Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
            }

            // Each box, trimmed and with a comma turned into a dot, is compared as text to the
            // stored value printed with the invariant culture. The match is textual: with 1.5
            // stored, typing "1,50" gives "1.50" against "1.5" and counts as a change. A stored
            // float never prints as an empty string, so any empty box skips this branch.
            if (tbUrGain.Text.Trim().Replace(',', '.') == thisformInvoke.URT_UR_GAIN_Value.ToString(CultureInfo.InvariantCulture))
            {
                if (tbOffsetUR.Text.Trim().Replace(',', '.') == thisformInvoke.URT_UR_OFFSET_Value.ToString(CultureInfo.InvariantCulture) && tbTempGain.Text.Trim().Replace(',', '.') == thisformInvoke._URT_T_GAIN_Value.ToString(CultureInfo.InvariantCulture) && tbTempOffset.Text.Trim().Replace(',', '.') == thisformInvoke._URT_T_OFFSET_Value.ToString(CultureInfo.InvariantCulture))
                {
                    // All four boxes match the stored values, so the form is told nothing changed
                    // and no write starts.
                    thisformInvoke.ValoriNonCambiati(false);
                    return;
                }
            }

            // bTimeOutErrShown is cleared before each new request, as bGetParams_Click also does.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.ActionNow = fURTBB.Action.SetCalParams;

            // Commas become dots and the invariant culture is used, so "1,5" and "1.5" both store
            // 1.5 whatever the system culture. An empty box stores 0.
            if (tbUrGain.Text.Length > 0)
            {
                thisformInvoke.URT_UR_GAIN_Value = float.Parse(tbUrGain.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
            }
            else
            {
                thisformInvoke.URT_UR_GAIN_Value = 0;
            }

            if (tbOffsetUR.Text.Length > 0)
            {
                thisformInvoke.URT_UR_OFFSET_Value = float.Parse(tbOffsetUR.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
            }
            else
            {
                thisformInvoke.URT_UR_OFFSET_Value = 0;
            }

            if (tbTempGain.Text.Length > 0)
            {
                thisformInvoke.URT_T_GAIN_Value = float.Parse(tbTempGain.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
            }
            else
            {
                thisformInvoke.URT_T_GAIN_Value = 0;
            }

            if (tbTempOffset.Text.Length > 0)
            {
                thisformInvoke.URT_T_OFFSET_Value = float.Parse(tbTempOffset.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
            }
            else
            {
                thisformInvoke.URT_T_OFFSET_Value = 0;
            }

            // The pair checks above guarantee at least one complete pair by this point, so one of
            // these branches always replaces SetCalParams. When both pairs are full, the last
            // branch wins with SetCalUrt_Full.
            if (tbUrGain.Text.Length > 0 && tbOffsetUR.Text.Length > 0)
            {
                thisformInvoke.ActionNow = fURTBB.Action.SetCalUrt_UR;
            }

            if (tbTempGain.Text.Length > 0 && tbTempOffset.Text.Length > 0)
            {
                thisformInvoke.ActionNow = fURTBB.Action.SetCalUrt_T;
            }

            if (tbUrGain.Text.Length > 0 && tbOffsetUR.Text.Length > 0 && tbTempGain.Text.Length > 0 && tbTempOffset.Text.Length > 0)
            {
                thisformInvoke.ActionNow = fURTBB.Action.SetCalUrt_Full;
            }

            // StartDateWriting is stamped just before the write is handed to
            // ManagePasswordManufacturer.
            thisformInvoke.StartDateWriting = DateTime.Now;
            thisformInvoke.ManagePasswordManufacturer();
        }

        /// <summary>
        /// Resets the wizard control to its first point: placeholder reading, empty target text, OK
        /// disabled, Skip and Next enabled. It then clears this panel's boxes, shows the wizard on
        /// top and asks the form for a UR reading through Read_UR_OUT(false).
        /// </summary>
        private void bCalWizard_Click(object sender, EventArgs e)
        {
            thisformInvoke.ActionNow = fURTBB.Action.CalWizard;
            thisformInvoke.ucCalWIZ_Urt.gBTimerWizUrt.Visible = true;
            thisformInvoke.ucCalWIZ_Urt.gBTimerWizUrt.BringToFront();

            thisformInvoke.ucCalWIZ_Urt.bOK.Enabled = false;
            thisformInvoke.ucCalWIZ_Urt.lbUrtReadingValue.Text = "-----------------------";
            thisformInvoke.ucCalWIZ_Urt.txtTempDes.Text = string.Empty;
            thisformInvoke.ucCalWIZ_Urt.lTipoSensore.Text = "SENSORE UMIDITA'";
            thisformInvoke.ucCalWIZ_Urt.gbSignal.Text = "Point 1 Signal";
            thisformInvoke.ucCalWIZ_Urt.bSkip.Enabled = true;
            thisformInvoke.ucCalWIZ_Urt.bNext.Enabled = true;
            thisformInvoke.ucCalWIZ_Urt.bOK.Enabled = false;

            tbUrGain.Text = string.Empty;
            tbOffsetUR.Text = string.Empty;
            tbTempGain.Text = string.Empty;
            tbTempOffset.Text = string.Empty;

            thisformInvoke.ucCalWIZ_Urt.Visible = true;
            thisformInvoke.ucCalWIZ_Urt.BringToFront();
            thisformInvoke.Read_UR_OUT(false);
        }

        /// <summary>
        /// Clears the boxes, marks the action as Calibration and stamps StartDateWriting before
        /// asking the form for the UrtSingola calibration values. This handler does not fill the
        /// boxes itself.
        /// </summary>
        private void bGetParams_Click(object sender, EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.ActionNow = fURTBB.Action.Calibration;

            tbUrGain.Text = string.Empty;
            tbOffsetUR.Text = string.Empty;
            tbTempGain.Text = string.Empty;
            tbTempOffset.Text = string.Empty;

            thisformInvoke.StartDateWriting = DateTime.Now;
            thisformInvoke.GetCalibrationValues(fURTBB.URTBB_TYPE.UrtSingola);
        }

        /// <summary>
        /// Key filter for signed decimals with a comma or dot separator. A leading 0 is refused, and
        /// so is a 0 right after a lone minus. A comma is refused as the first character or right
        /// after a lone minus.
        /// </summary>
        private void tbUrGain_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '0' && tbUrGain.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            // So "-0.5" cannot be typed key by key, while "-.5" can: a dot after a lone minus
            // passes the separator check below, and float.Parse reads it as -0.5.
            if (e.KeyChar == '0' && tbUrGain.Text.Length == 1 && tbUrGain.Text == "-")
            {
                e.Handled = true;
                return;
            }

            // Only a comma is refused as the first character. A leading dot reaches the separator
            // check below and is accepted, so ".5" can be typed where ",5" cannot.
            if (e.KeyChar == ',' && tbUrGain.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbUrGain.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' && tbUrGain.Text.IndexOf('-') < 0 && tbUrGain.Text.Length == 0 && tbUrGain.Text.IndexOf(',') >= 0)
            {
                return;
            }

            // One comma or dot is accepted, and any further one falls through to IsNumeric.
            if ((e.KeyChar == ',' || e.KeyChar == '.') && tbUrGain.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                return;
            }

            // A minus is accepted once, wherever the caret stands, because only the current text
            // is checked. A second minus falls through to IsNumeric.
            if (e.KeyChar == '-' && tbUrGain.Text.IndexOf('-') < 0)
            {
                return;
            }

            // Backspace is always let through so the user can still delete.
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same filter as tbUrGain_KeyPress, applied to tbOffsetUR. Each of the four handlers tests
        /// only its own box's text, so a rule change has to be made in all four.
        /// </summary>
        private void tbOffsetUR_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '0' && tbOffsetUR.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '0' && tbOffsetUR.Text.Length == 1 && tbOffsetUR.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbOffsetUR.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbOffsetUR.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' && tbOffsetUR.Text.IndexOf('-') < 0 && tbOffsetUR.Text.Length == 0 && tbOffsetUR.Text.IndexOf(',') >= 0)
            {
                return;
            }

            if ((e.KeyChar == ',' || e.KeyChar == '.') && tbOffsetUR.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                return;
            }

            if (e.KeyChar == '-' && tbOffsetUR.Text.IndexOf('-') < 0)
            {
                return;
            }

            // Each keystroke is tested on its own with the form's IsNumeric, so a key not let
            // through above is refused unless IsNumeric accepts it.
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same filter as tbUrGain_KeyPress, applied to tbTempGain.
        /// </summary>
        private void tbTempGain_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '0' && tbTempGain.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '0' && tbTempGain.Text.Length == 1 && tbTempGain.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbTempGain.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbTempGain.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' && tbTempGain.Text.IndexOf('-') < 0 && tbTempGain.Text.Length == 0 && tbTempGain.Text.IndexOf(',') >= 0)
            {
                return;
            }

            if ((e.KeyChar == ',' || e.KeyChar == '.') && tbTempGain.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                return;
            }

            if (e.KeyChar == '-' && tbTempGain.Text.IndexOf('-') < 0)
            {
                return;
            }

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same filter as tbUrGain_KeyPress, applied to tbTempOffset.
        /// </summary>
        private void tbTempOffset_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '0' && tbTempOffset.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '0' && tbTempOffset.Text.Length == 1 && tbTempOffset.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbTempOffset.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && tbTempOffset.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' && tbTempOffset.Text.IndexOf('-') < 0 && tbTempOffset.Text.Length == 0 && tbTempOffset.Text.IndexOf(',') >= 0)
            {
                return;
            }

            if ((e.KeyChar == ',' || e.KeyChar == '.') && tbTempOffset.Text.IndexOfAny(new[] { ',', '.' }) < 0)
            {
                return;
            }

            if (e.KeyChar == '-' && tbTempOffset.Text.IndexOf('-') < 0)
            {
                return;
            }

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }
    }
}
