/*
 * Steps an operator through a two-point calibration, first of a humidity channel and then of a
 * temperature channel, on the parent fLoRaWAN form. The current step is held only in the texts of
 * lTipoSensore and gbSignal, which bNext_Click, bSkip_Click and bOK_Click compare and rewrite.
 * Each step parses the reading shown in lbUrtReadingValue and the desired value typed in
 * txtTempDes, and stores both in the fields below. Once both points of a channel are known, the
 * parent's CalcolaGainEOffset produces gain and offset, which are copied into the parent's
 * ucCalURT_Lora text boxes. Cancelling, or a successful OK, hides the control and sends it behind
 * its siblings.
 */
using System;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalWizard_Urt_LoRa : UserControl
    {
        /// <summary>
        /// Parent form whose reading methods, calculation helper, numeric check and target text
        /// boxes the handlers use.
        /// </summary>
        private fLoRaWAN thisformInvoke = null;

        public ucCalWizard_Urt_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
        }
        #region "'' Read-Write UR "
        /// <summary>
        /// Humidity points all start at -1. Point 1 is set only by bNext_Click; point 2 is set by
        /// bNext_Click or bOK_Click. A failed parse leaves 0, because float.TryParse writes 0 to
        /// its out argument on failure.
        /// </summary>
        float UR_OUT_Point1_Reading = -1.0f;
        float UR_OUT_Point1_ValueDES = -1.0f;

        float UR_OUT_Point2_Reading = -1.0f;
        float UR_OUT_Point2_ValueDES = -1.0f;

        /// <summary>
        /// Filled through ref by CalcolaGainEOffset. bOK_Click accepts them only within -100 to 100
        /// inclusive.
        /// </summary>
        float UR_Gain = -1.0f;
        float UR_Offset = -1.0f;
        #endregion

        #region "'' Read-Write T "
        /// <summary>
        /// Same layout for the temperature channel. Point 1 comes only from bNext_Click and point 2
        /// only from bOK_Click, because Next is disabled once temperature point 2 is reached.
        /// </summary>
        float T_OUT_Point1_Reading = -1.0f;
        float T_OUT_Point1_ValueDES = -1.0f;

        float T_OUT_Point2_Reading = -1.0f;
        float T_OUT_Point2_ValueDES = -1.0f;

        float T_Gain = -1.0f;
        float T_Offset = -1.0f;
        #endregion

        #region ControlsFunctions
        /// <summary>
        /// Cancel hides the wizard and puts the point caption, the Next text and Skip back to their
        /// first-step state. It does not change lTipoSensore, so the sensor caption stays as it
        /// was.
        /// </summary>
        private void bAnnulla_Click(object sender, EventArgs e)
        {
            // Refreshes the parent's reading for the channel that was being calibrated, passing
            // true.
            if (lTipoSensore.Text == "SENSORE UMIDITA\'")
            {
                thisformInvoke.Read_UR_OUT(true);
            }

            if (lTipoSensore.Text == "SENSORE TEMPERATURA")
            {
                thisformInvoke.Read_T_OUT(true);
            }

            lbUrtReadingValue.Text = "-----------------------";
            txtTempDes.Text = string.Empty;

            this.SendToBack();

            this.Visible = false;
            gbSignal.Text = "Point 1 Signal";
            bNext.Text = "Next";

            bSkip.Enabled = true;
            // DoEvents lets pending window messages, such as the hide and the caption changes, be
            // processed between the parent reads. Both channels are then read again with true,
            // whichever sensor was active.
            System.Windows.Forms.Application.DoEvents();
            thisformInvoke.Read_UR_OUT(true);
            System.Windows.Forms.Application.DoEvents();
            thisformInvoke.Read_T_OUT(true);
            System.Windows.Forms.Application.DoEvents();
        }

        private void ucCalWizard_Load(object sender, EventArgs e)
        {
            // Keeps the countdown group box above the other controls of this wizard.
            gBTimerWizUrt.BringToFront();
        }

        /// <summary>
        /// Next advances a sequence keyed on the two label texts: humidity point 1, then humidity
        /// point 2, then temperature point 1. Any other combination, including temperature point 2,
        /// does nothing here; the last temperature point is finished through OK.
        /// </summary>
        private void bNext_Click(object sender, EventArgs e)
        {
            if (lTipoSensore.Text == "SENSORE UMIDITA\'" && gbSignal.Text == "Point 1 Signal")
            {
                // TryParse in the current culture only validates. On success the text is parsed
                // again under the invariant culture with commas turned into dots, so "23,4" gives
                // 23.4 whatever separator the machine uses. On failure an error is shown and the
                // step does not advance.
                if (float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point1_Reading) == true)
                {
                    UR_OUT_Point1_Reading = float.Parse(lbUrtReadingValue.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (float.TryParse(txtTempDes.Text, out UR_OUT_Point1_ValueDES) == true)
                {
                    UR_OUT_Point1_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                //Pronto per Punto 2
                gbSignal.Text = "Point 2 Signal";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                // OK becomes usable once point 1 is stored, since bOK_Click reads the point 1
                // fields as already filled.
                bOK.Enabled = true;
            }
            else if (lTipoSensore.Text == "SENSORE UMIDITA\'" && gbSignal.Text == "Point 2 Signal")
            {
                if (float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point2_Reading) == true)
                {
                    UR_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (float.TryParse(txtTempDes.Text, out UR_OUT_Point2_ValueDES) == true)
                {
                    UR_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Unlike bOK_Click, this path applies no -100 to 100 range check before writing
                // the results to the parent's text boxes.
                string ERRORE_Log = null;
                if (thisformInvoke.CalcolaGainEOffset(ref UR_Gain, ref UR_Offset, UR_OUT_Point1_Reading, UR_OUT_Point1_ValueDES, UR_OUT_Point2_Reading, UR_OUT_Point2_ValueDES, ref ERRORE_Log) == false)
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                //Pronto per Sensore Nuovo
                gbSignal.Text = "Point 1 Signal";
                // Changing the caption to temperature moves the sequence to the temperature
                // channel. Skip is disabled below, which leaves Next and OK as the ways forward.
                lTipoSensore.Text = "SENSORE TEMPERATURA";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                bOK.Enabled = false;

                // The humidity read is called with true and the temperature read with false;
                // bSkip_Click makes the same pair of calls when it moves to temperature.
                thisformInvoke.Read_UR_OUT(true);
                thisformInvoke.Read_T_OUT(false);

                bSkip.Enabled = false;

                // Aggiorna TB
                thisformInvoke.ucCalURT_Lora.tbUrGain.Text = UR_Gain.ToString();
                thisformInvoke.ucCalURT_Lora.tbOffsetUR.Text = UR_Offset.ToString();
            }
            else if (lTipoSensore.Text == "SENSORE TEMPERATURA" && gbSignal.Text == "Point 1 Signal")
            {
                if (float.TryParse(lbUrtReadingValue.Text, out T_OUT_Point1_Reading) == true)
                {
                    T_OUT_Point1_Reading = float.Parse(lbUrtReadingValue.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (float.TryParse(txtTempDes.Text, out T_OUT_Point1_ValueDES) == true)
                {
                    T_OUT_Point1_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                //Pronto per Punto 2
                gbSignal.Text = "Point 2 Signal";
                txtTempDes.Text = string.Empty;
                lbUrtReadingValue.Text = "-----------------------";
                bOK.Enabled = true;

                // With Next and Skip disabled, only OK or Cancel can end the temperature channel.
                bSkip.Enabled = false;
                bNext.Enabled = false;
            }
        }

        /// <summary>
        /// Skip moves straight to temperature point 1 without computing any humidity values. It
        /// leaves the UR fields and the parent's humidity text boxes untouched.
        /// </summary>
        private void bSkip_Click(object sender, EventArgs e)
        {
            lTipoSensore.Text = "SENSORE TEMPERATURA";
            gbSignal.Text = "Point 1 Signal";
            bSkip.Enabled = false;
            bOK.Enabled = false;
            lbUrtReadingValue.Text = "-----------------------";
            txtTempDes.Text = string.Empty;

            thisformInvoke.Read_UR_OUT(true);
            thisformInvoke.Read_T_OUT(false);
        }

        /// <summary>
        /// OK finishes the current channel from the point 2 values on screen and the point 1 values
        /// already stored by bNext_Click. Both channels are read from the parent first, with
        /// DoEvents between the calls so pending messages are processed.
        /// </summary>
        private void bOK_Click(object sender, EventArgs e)
        {
            string ERRORE_Log = null;
            System.Windows.Forms.Application.DoEvents();

            thisformInvoke.Read_UR_OUT(true);
            System.Windows.Forms.Application.DoEvents();
            thisformInvoke.Read_T_OUT(true);
            System.Windows.Forms.Application.DoEvents();

            if (lTipoSensore.Text == "SENSORE UMIDITA\'")
            {
                if (float.TryParse(lbUrtReadingValue.Text, out UR_OUT_Point2_Reading) == true)
                {
                    UR_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (float.TryParse(txtTempDes.Text, out UR_OUT_Point2_ValueDES) == true)
                {
                    UR_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // With gain 1.05 and offset -2.3 both checks pass. A gain of 150 or an offset of
                // -100.5 shows an error and keeps the wizard open. The bounds are inclusive, so
                // exactly -100 or 100 is accepted.
                if (thisformInvoke.CalcolaGainEOffset(ref UR_Gain, ref UR_Offset, UR_OUT_Point1_Reading, UR_OUT_Point1_ValueDES, UR_OUT_Point2_Reading, UR_OUT_Point2_ValueDES, ref ERRORE_Log) == false)
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (UR_Gain < -100 || UR_Gain > 100)
                {
                    MessageBox.Show("Il Valore Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (UR_Offset < -100 || UR_Offset > 100)
                {
                    MessageBox.Show("Il Valore Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Aggiorna TB
                thisformInvoke.ucCalURT_Lora.tbUrGain.Text = UR_Gain.ToString();
                thisformInvoke.ucCalURT_Lora.tbOffsetUR.Text = UR_Offset.ToString();

                // Hiding is the last step and is reached only when parsing, the calculation and
                // both range checks succeed.
                this.SendToBack();
                this.Visible = false;
            }
            else if (lTipoSensore.Text == "SENSORE TEMPERATURA")
            {
                if (float.TryParse(lbUrtReadingValue.Text, out T_OUT_Point2_Reading) == true)
                {
                    T_OUT_Point2_Reading = float.Parse(lbUrtReadingValue.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (float.TryParse(txtTempDes.Text, out T_OUT_Point2_ValueDES) == true)
                {
                    T_OUT_Point2_ValueDES = float.Parse(txtTempDes.Text.Replace(',', '.'), System.Globalization.CultureInfo.InvariantCulture);
                }
                else
                {
                    MessageBox.Show("Valore Non Valido per il Calcolo della Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Same flow for temperature, writing the results to the temperature gain and
                // offset boxes instead.
                if (thisformInvoke.CalcolaGainEOffset(ref T_Gain, ref T_Offset, T_OUT_Point1_Reading, T_OUT_Point1_ValueDES, T_OUT_Point2_Reading, T_OUT_Point2_ValueDES, ref ERRORE_Log) == false)
                {
                    MessageBox.Show("Errore nel Calcolo Valori di Calibrazione.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (T_Gain < -100 || T_Gain > 100)
                {
                    MessageBox.Show("Il Valore Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                if (T_Offset < -100 || T_Offset > 100)
                {
                    MessageBox.Show("Il Valore Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }

                // Aggiorna TB
                thisformInvoke.ucCalURT_Lora.tbTempGain.Text = T_Gain.ToString();
                thisformInvoke.ucCalURT_Lora.tbTempOffset.Text = T_Offset.ToString();

                this.SendToBack();
                this.Visible = false;
            }
        }

        /// <summary>
        /// Filters the characters typed into the desired-value box. The checks look only at the
        /// current whole text, not at the caret position or a selection, and the first rule that
        /// matches decides.
        /// </summary>
        private void txtTempDes_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Blocks a zero typed right after a lone minus, so "-0" cannot be typed.
            if (e.KeyChar == '0' && this.txtTempDes.Text.Length == 1
                               && this.txtTempDes.Text == "-")
            {
                e.Handled = true;
                return;
            }

            // Refuses a comma as the first character or right after a lone minus, so the text
            // cannot start with "," or "-,".
            if (e.KeyChar == ',' && this.txtTempDes.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' && this.txtTempDes.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' && this.txtTempDes.Text.IndexOf('-') < 0
                                 && this.txtTempDes.Text.Length == 0 && this.txtTempDes.Text.IndexOf(',') >= 0)
            {
                return;
            }

            // A first comma or a first minus is accepted here. A second one of either falls
            // through to the numeric check below.
            if (e.KeyChar == ',' && this.txtTempDes.Text.IndexOf(',') < 0)
            {
                return;
            }

            if (e.KeyChar == '-' && this.txtTempDes.Text.IndexOf('-') < 0)
            {
                return;
            }

            // Any other character is accepted only if the parent's IsNumeric accepts it, or if it
            // is backspace (character code 8).
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
            {
                e.Handled = true;
            }
        }

        #endregion
    }
}
