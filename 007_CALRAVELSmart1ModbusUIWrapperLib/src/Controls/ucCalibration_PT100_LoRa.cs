/*
 * Provides a panel for reading and writing a PT100 gain and offset, and hands all device work to
 * the fLoRaWAN form passed to the constructor. Each button sets shared state on that form, such as
 * ActionNow, StartDateWriting, bTimeOutErrShown and the PT100 gain and offset values, and then
 * calls a form method to read, write or open the calibration wizard. Two KeyPress handlers run on
 * each text box, and a key is dropped if either one sets Handled. On Set, the entered text is
 * validated and parsed with comma converted to dot, and the write is skipped when neither value
 * changed.
 */
#nullable disable
using System;
using System.Globalization;
using System.Windows.Forms;

using System.Diagnostics.CodeAnalysis;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

public partial class ucCalibration_PT100_LoRa : UserControl
{

    /// <summary>
    /// The owning form. All reads, writes and wizard control go through it.
    /// </summary>
    private fLoRaWAN thisformInvoke;

    public ucCalibration_PT100_LoRa(fLoRaWAN formInvoke)
    {
        thisformInvoke = formInvoke;
        InitializeComponent();
        // Set after InitializeComponent, which creates the box. Only the gain box gets this limit.
        tbGain_PT100.MaxLength = 4;
    }

    private void bGetParams_Click(object sender, EventArgs e)
    {
        // Clears the timeout flag on the form and stamps a new start time before the read request
        // is issued.
        thisformInvoke.bTimeOutErrShown = false;
        tbGain_PT100.Text = string.Empty;
        tbOffset_PT100.Text = string.Empty;

        thisformInvoke.StartDateWriting = System.DateTime.Now;
        tbGain_PT100.Text = string.Empty;
        tbOffset_PT100.Text = string.Empty;

        thisformInvoke.GetCalibrationValues(fLoRaWAN.URTBB_TYPE.PT100);
    }

    private void bExit_Click(object sender, EventArgs e)
    {
        tbGain_PT100.Text = string.Empty;
        tbOffset_PT100.Text = string.Empty;

        // Hands the form back to the manufacturer-login step before the panel hides itself.
        thisformInvoke.ActionNow = fLoRaWAN.Action.ManufLogin;

        SendToBack();
        Visible = false;
    }

    private void tbGain_KeyPress(object sender, KeyPressEventArgs e)
    {

        // A minus sign is let through only on an empty box. Any other non-digit except backspace
        // (8) goes to IsNumeric, so in this handler a comma is kept only if IsNumeric accepts it.
        if (e.KeyChar == '-' && tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0)
        {
            return;
        }

        if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
        {
            e.Handled = true;
        }
    }

    private void tbOffset_KeyPress(object sender, KeyPressEventArgs e)
    {
        if (e.KeyChar == '-' && tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0)
        {
            return;
        }
        if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
        {
            e.Handled = true;
        }
    }

    private void ucCalibration_PT100_Load(object sender, EventArgs e)
    {
        thisformInvoke.LeggiValoreRegistro_PT100_RAW();
    }

    private void bSetParams_Click(object sender, EventArgs e)
    {
        // Every test here reads the gain box, so an empty gain returns without a message.
        if (tbGain_PT100.Text.Length == 0 && tbGain_PT100.Text.Length == 0 && tbGain_PT100.Text.Length == 0 && tbGain_PT100.Text.Length == 0)
        {
            return;
        }
        // Having exactly one of the two values filled is rejected with a warning.
        if ((tbGain_PT100.Text.Length > 0 && tbOffset_PT100.Text.Length == 0)
            || (tbGain_PT100.Text.Length == 0 && tbOffset_PT100.Text.Length > 0))
        {
            MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
            return;
        }

        if (tbGain_PT100.Text.Length > 0)
        {
            if (fURTBB.IsOutOfCalibrationRange(tbGain_PT100.Text))
            {
                MessageBox.Show("Il Valore PT100 Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
        }
        if (tbOffset_PT100.Text.Length > 0)
        {
            if (fURTBB.IsOutOfCalibrationRange(tbOffset_PT100.Text))
            {
                MessageBox.Show("Il Valore PT100 Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                return;
            }
        }

        // Both texts are trimmed, commas become dots, and they are parsed with the invariant
        // culture; for example "1,5" becomes 1.5. If both match the values the form already holds,
        // nothing is written and ValoriNonCambiati reports it.
        if (float.Parse(tbGain_PT100.Text.Trim().Replace(",", "."), CultureInfo.InvariantCulture) == thisformInvoke.PT100_GAIN_Value && float.Parse(tbOffset_PT100.Text.Trim().Replace(",", "."), CultureInfo.InvariantCulture) == thisformInvoke.PT100_OFFSET_Value)
        {
            thisformInvoke.ValoriNonCambiati(false);
            return;
        }

        thisformInvoke.bTimeOutErrShown = false;

        // The action and both values are stored on the form before ManagePasswordManufacturer
        // runs, so that call finds them in place.
        thisformInvoke.ActionNow = fLoRaWAN.Action.SetCalParams_PT100;

        if (tbGain_PT100.Text.Length > 0)
        {
            thisformInvoke.PT100_GAIN_Value = float.Parse(tbGain_PT100.Text.Replace(",", "."), CultureInfo.InvariantCulture);
        }
        else
        {
            // An empty box is stored as -101, which is below the -100 bound quoted in the range
            // messages.
            thisformInvoke.PT100_GAIN_Value = -101;
        }

        if (tbOffset_PT100.Text.Length > 0)
        {
            thisformInvoke.PT100_OFFSET_Value = float.Parse(tbOffset_PT100.Text.Replace(",", "."), CultureInfo.InvariantCulture);
        }
        else
        {
            thisformInvoke.PT100_OFFSET_Value = -101;
        }

        thisformInvoke.StartDateWriting = System.DateTime.Now;
        thisformInvoke.ManagePasswordManufacturer();
    }

    private void bCalWizard_Click(object sender, EventArgs e)
    {
        // Shows the wizard control on the form and resets its reading label, desired-temperature
        // box and Next button before the first PT100 read.
        thisformInvoke.ucCalWIZ_PT100_Lora.Visible = true;
        thisformInvoke.ucCalWIZ_PT100_Lora.BringToFront();
        thisformInvoke.ucCalWIZ_PT100_Lora.gBTimer.Visible = true;
        thisformInvoke.ActionNow = fLoRaWAN.Action.CalWizard;
        thisformInvoke.ucCalWIZ_PT100_Lora.lbTempReadingValue.Text = "-----------------------";        
        thisformInvoke.ucCalWIZ_PT100_Lora.txtTempDes.Text = string.Empty;
        thisformInvoke.ucCalWIZ_PT100_Lora.bNext.Enabled = true;
        thisformInvoke.Read_PT100_OUT(false);
    }

    private void tbGain_PT100_KeyPress(object sender, KeyPressEventArgs e)
    {
        // Runs before tbGain_KeyPress. A leading 0, a 0 straight after "-", and a comma at the
        // start or after a lone "-" are all refused. For example, typing "-0" keeps only "-".
        if (e.KeyChar == '0' && tbGain_PT100.Text.Length == 0)
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == '0' && tbGain_PT100.Text.Length == 1 && tbGain_PT100.Text == "-")
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == ',' && tbGain_PT100.Text.Length == 0)
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == ',' && tbGain_PT100.Text == "-")
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == '-' && tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0 && tbGain_PT100.Text.IndexOf(',') >= 0)
        {
            return;
        }
        // Allows only the first comma and only the first minus, wherever the caret is. Anything
        // else falls through to the digit and backspace check.
        if (e.KeyChar == ',' && tbGain_PT100.Text.IndexOf(',') < 0)
        {
            return;
        }
        if (e.KeyChar == '-' && tbGain_PT100.Text.IndexOf('-') < 0)
        {
            return;
        }
        if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
        {
            e.Handled = true;
        }
    }

    private void tbOffset_PT100_KeyPress(object sender, KeyPressEventArgs e)
    {
        // Applies the same leading-zero, comma and minus rules as the gain box, but to the offset
        // text.
        if (e.KeyChar == '0' && tbOffset_PT100.Text.Length == 0)
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == '0' && tbOffset_PT100.Text.Length == 1 && tbOffset_PT100.Text == "-")
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == ',' && tbOffset_PT100.Text.Length == 0)
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == ',' && tbOffset_PT100.Text == "-")
        {
            e.Handled = true;
            return;
        }
        if (e.KeyChar == '-' && tbOffset_PT100.Text.IndexOf('-') < 0 && tbOffset_PT100.Text.Length == 0 && tbOffset_PT100.Text.IndexOf(',') >= 0)
        {
            return;
        }
        if (e.KeyChar == ',' && tbOffset_PT100.Text.IndexOf(',') < 0)
        {
            return;
        }
        if (e.KeyChar == '-' && tbOffset_PT100.Text.IndexOf('-') < 0)
        {
            return;
        }
        if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != 8)
        {
            e.Handled = true;
        }
    }
}
