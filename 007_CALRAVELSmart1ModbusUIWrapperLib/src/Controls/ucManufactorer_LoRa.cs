/*
 * Manufacturer settings panel for the owning fLoRaWAN form. Each Set button compares the edited
 * value with the value the form already holds. If they match, it calls ValoriNonCambiati(true). If
 * they differ, it clears the form's timeout flag, disables the buttons through
 * PulsantiManufactorer(false), stores the new value on the form and calls WriteVARS with a
 * variable name. Calibration opens either the PT100 or the URT calibration panel, based on the
 * form's SensorType.
 */
using System;
using System.Windows.Forms;

using CALRAVEL.Smart1.Modbus.UI.WrapperLib;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucManufactorer_LoRa : System.Windows.Forms.UserControl
    {
        private fLoRaWAN thisformInvoke;

        public ucManufactorer_LoRa(fLoRaWAN formInvoke)
        {
            try
            {
                InitializeComponent();
                this.tbSensorSN.MaxLength = 20;
                this.thisformInvoke = formInvoke;
                // With DropDownList, SelectedItem is either null or one of the two strings added
                // below.
                this.cbSensorType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
                this.cbSensorType.Items.Add("Urt");
                this.cbSensorType.Items.Add("PT100");
            }
            catch { }
        }

        private void bSettings_Click(object sender, EventArgs e)
        {
            // With nothing selected, the click does nothing and shows no message.
            if (cbSensorType.SelectedItem == null)
                return;
            if (thisformInvoke.previousSensorType == cbSensorType.SelectedItem.ToString())
            {
                thisformInvoke.ValoriNonCambiati(true);
                return;
            }

            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.PulsantiManufactorer(false);
            thisformInvoke.ActionNow = fLoRaWAN.Action.Manufactorer;
            // WriteVARS receives only the variable name, so the value must already be stored on
            // the form.
            thisformInvoke.SensorTypeManu = cbSensorType.SelectedItem.ToString();
            thisformInvoke.WriteVARS("VAR_SENSOR_TYPE");
            thisformInvoke.StartDateWriting = DateTime.Now;
        }

        public void bLoopEnabled_Click(object sender, EventArgs e)
        {
            // The form's cached flag is the reference value. If the cache is true and the box is
            // checked, nothing is written.
            if (thisformInvoke.bool_chbLoopEnabled == chbLoopEnabled.Checked)
            {
                thisformInvoke.ValoriNonCambiati(true);
                return;
            }

            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.PulsantiManufactorer(false);
            thisformInvoke.loopEnableClick = true;
            // The cache is updated before the write, so the next click compares against the value
            // just sent.
            thisformInvoke.bool_chbLoopEnabled = chbLoopEnabled.Checked;
            thisformInvoke.ActionNow = fLoRaWAN.Action.Manufactorer;
            thisformInvoke.StartDateWriting = DateTime.Now;
            thisformInvoke.WriteVARS("VAR_LOOP_ENABLED");

        }

        public void bSetPwdRegister_Click(object sender, EventArgs e)
        {
            if (thisformInvoke.PWD_Manufactorer_Reading == nuUpPwdRegister.Value)
            {
                thisformInvoke.ValoriNonCambiati(true);
                return;
            }
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.PulsantiManufactorer(false);
            // The cast stays within int because the designer caps the control's Maximum at 65535.
            thisformInvoke.PWD_Manufactorer_Reading = (int)nuUpPwdRegister.Value;
            thisformInvoke.StartDateWriting = DateTime.Now;
            thisformInvoke.PASSWORD_SET_Value = Convert.ToInt32(nuUpPwdRegister.Value);
            thisformInvoke.WriteVARS("VAR_PASSWORD_SET");
        }

        private void nuUpPwdRegister_Validated(object sender, EventArgs e)
        {
            // 2^16 − 1 = 65535, the same bound as the designer Maximum and the tooltip text.
            if (nuUpPwdRegister.Value < 0 || nuUpPwdRegister.Value > (Convert.ToDecimal(Math.Pow(2, 16)) - 1))
            {
                MessageBox.Show("Valore Numerico inserito fuori range!" + Environment.NewLine + "Il range di Valori validi è 0÷65535.", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                nuUpPwdRegister.Value = 0;
                nuUpPwdRegister.Focus();
                return;
            }
        }

        private void bSetSensorSN_Click(object sender, EventArgs e)
        {
            // Both sides are trimmed, so a value that differs only by leading or trailing spaces
            // counts as unchanged.
            if (thisformInvoke.previousSensorSN.TrimStart().TrimEnd().Trim() == tbSensorSN.Text.TrimStart().TrimEnd().Trim())
            {
                thisformInvoke.ValoriNonCambiati(true);
                return;
            }

            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.PulsantiManufactorer(false);

            // Aggiungere gli spazi fino a 20 caratteri
            if (tbSensorSN.Text.TrimStart().TrimEnd().Trim().Length < 20)
            {
                // Pads with trailing spaces to exactly 20 characters, matching MaxLength. For
                // example, "AB12" becomes "AB12" followed by 16 spaces.
                while (tbSensorSN.Text.Length < 20)
                {
                    tbSensorSN.Text = tbSensorSN.Text + " ";
                }
            }
            // The form receives the padded text, and the box is trimmed back for display.
            thisformInvoke.SensorSN = tbSensorSN.Text;
            tbSensorSN.Text = tbSensorSN.Text.TrimStart().TrimEnd().Trim();


            thisformInvoke.WriteVARS("VAR_SENSOR_SN");
            thisformInvoke.Enabled = true;
        }

        private void bCalibration_Click(object sender, EventArgs e)
        {
            thisformInvoke.ActionNow = fLoRaWAN.Action.Calibration;

            // Matches on exact strings. Any other SensorType reaches the warning branch below.
            if (thisformInvoke.SensorType == "PT100")
            {
                thisformInvoke.ucCalPT100_Lora.tbGain_PT100.Text = String.Empty;
                thisformInvoke.ucCalPT100_Lora.tbOffset_PT100.Text = String.Empty;
                thisformInvoke.ucCalPT100_Lora.Visible = true;
                thisformInvoke.ucCalPT100_Lora.BringToFront();
            }
            else if (thisformInvoke.SensorType == "Urt Singola" || thisformInvoke.SensorType == "Urt Doppia")
            {
                thisformInvoke.ucCalURT_Lora.tbUrGain.Text = String.Empty;
                thisformInvoke.ucCalURT_Lora.tbOffsetUR.Text = String.Empty;
                thisformInvoke.ucCalURT_Lora.tbTempGain.Text = String.Empty;
                thisformInvoke.ucCalURT_Lora.tbTempOffset.Text = String.Empty;
                thisformInvoke.ucCalURT_Lora.Visible = true;
                thisformInvoke.ucCalURT_Lora.BringToFront();
            }
            else
                thisformInvoke.Warning_Error_Messages("ucGeneric_RealTime", "Sensor Type", true);
        }

        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            // The text states the same 0–65535 range that nuUpPwdRegister_Validated enforces.
            toolTipX.Show("Min Value: 0 ÷ Max Value: 65535", lToolTip1);
        }

        private void chbLoopEnabled_CheckedChanged(object sender, EventArgs e)
        {

        }

        private void cbAdvSetting_Click(object sender, EventArgs e)
        {
            thisformInvoke.ViewManufactorerAdvanced();
        }
    }
}
