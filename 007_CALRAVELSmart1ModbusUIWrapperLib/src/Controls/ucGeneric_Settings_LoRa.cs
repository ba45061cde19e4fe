/*
 * Settings panel for a device's serial link and real-time clock. The constructor fills the baud
 * rate, data bit, parity and stop bit lists and hides the per-field Set buttons, so Set
 * Parameters, Synchronize and the advanced-settings box are the visible actions. Each handler
 * copies the chosen values into properties of the owning fLoRaWAN form. It then asks that form to
 * write them, either one variable by name through WriteVARS or all at once through WriteSettings.
 * The form's properties hold the current values, and comparing them with the controls decides
 * whether anything is written.
 */
using System;
using CALRAVEL.Smart1.Modbus.UI.WrapperLib;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucGeneric_Settings_LoRa : UserControl
    {
        /// <summary>
        /// Owning form. Every handler reads and writes its properties and calls its write methods,
        /// so it must not be null when a click arrives.
        /// </summary>
        private fLoRaWAN thisformInvoke;
        private Type xType;

        public ucGeneric_Settings_LoRa(fLoRaWAN formInvoke)
        {
            try
            {
                thisformInvoke = formInvoke;

                InitializeComponent();

                //COMBOBOX BUADRATE
                cbBuadrate.DropDownStyle = ComboBoxStyle.DropDownList;

                // These are the fixed choices. With DropDownList the user can pick only these, so
                // Text is either one of them or empty, which bSetParams_Click_1 checks before
                // writing.
                cbBuadrate.Items.Add("2400");
                cbBuadrate.Items.Add("4800");
                cbBuadrate.Items.Add("9600");
                cbBuadrate.Items.Add("19200");
                cbBuadrate.Items.Add("38400");
                cbBuadrate.Items.Add("57600");
                cbBuadrate.Items.Add("115200");

                //COMBOBOX DATABIT
                cbDataBIT.DropDownStyle = ComboBoxStyle.DropDownList;

                // Every entry here parses with Convert.ToInt32, which the write handlers apply to
                // this text.
                cbDataBIT.Items.Add("7");
                cbDataBIT.Items.Add("8");
                cbDataBIT.Items.Add("9");

                //COMBOBOX PARITY
                cbParity.DropDownStyle = ComboBoxStyle.DropDownList;

                // These are display names. Get_PARITY_VALUE maps them to the strings the
                // single-field parity write sends.
                cbParity.Items.Add("NONE");
                cbParity.Items.Add("ODD");
                cbParity.Items.Add("EVEN");

                //COMBOBOX STOPBIT
                cbStopBit.DropDownStyle = ComboBoxStyle.DropDownList;

                // These are shown stop-bit counts. On write they become the codes "0", "1" and "2"
                // for 1, 1.5 and 2.
                cbStopBit.Items.Add("1");
                cbStopBit.Items.Add("1.5");
                cbStopBit.Items.Add("2");

                // Disable single View button Write
                bSetDevID.Visible = false;
                // With these buttons hidden, settings reach the device only through Set
                // Parameters, although their click handlers remain wired in the designer.
                bSetBudrate.Visible = false;
                bSetDataBIT.Visible = false;
                bSetParity.Visible = false;
                bStopBit.Visible = false;
                bTerminalResistor.Visible = false;
            }
            catch
            {
            }
        }

        private void bSetDevID_Click(object sender, EventArgs e)
        {
            // nuUpSetDevID is limited to 1..255, so the conversion cannot overflow. The property
            // is assigned first and WriteVARS is then called with the variable name, the same
            // order used by the other single-field handlers.
            thisformInvoke.DeviceID = Convert.ToInt32(nuUpSetDevID.Value);
            thisformInvoke.WriteVARS("VAR_RS485_SLAVE_ADDR");
        }

        private void bSetBudrate_Click(object sender, EventArgs e)
        {
            thisformInvoke.BaudRate = cbBuadrate.Text;
            thisformInvoke.WriteVARS("VAR_RS485_BAUDRATE");
        }

        private void bSetDataBIT_Click(object sender, EventArgs e)
        {
            thisformInvoke.DataBits = Convert.ToInt32(cbDataBIT.Text);
            thisformInvoke.WriteVARS("VAR_RS485_DATABITS");
        }

        private void bSetParity_Click(object sender, EventArgs e)
        {
            // A parity text outside the three items yields null here.
            thisformInvoke.Parity = Get_PARITY_VALUE(cbParity.Text);
            thisformInvoke.WriteVARS("VAR_RS485_PARITY");
        }

        private void bStopBit_Click(object sender, EventArgs e)
        {
            // SelectedItem is matched against string patterns. With nothing selected no case
            // matches, StopBit keeps its previous value and WriteVARS still runs.
            switch (cbStopBit.SelectedItem)
            {
                case "1":
                    thisformInvoke.StopBit = "0";
                    break;
                case "1.5":
                    thisformInvoke.StopBit = "1";
                    break;
                case "2":
                    thisformInvoke.StopBit = "2";
                    break;
            }
            thisformInvoke.WriteVARS("VAR_RS485_STOPBIT");
        }

        private void bTerminalResistor_Click(object sender, EventArgs e)
        {

        }

        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            // The range shown matches the Minimum and Maximum of nuUpSetDevID.
            toolTipX.Show("Min Value: 1 ÷ Max Value: 255", lToolTip1);
        }

        /// <summary>
        /// Returns the device's parity string for a combo entry, for example "ODD" gives "DISPARI".
        /// Any other text, including empty, gives null.
        /// </summary>
        string Get_PARITY_VALUE(string comboValue)
        {
            switch (comboValue)
            {
                case "NONE":
                    return "NO PARITY";

                case "ODD":
                    return "DISPARI";

                case "EVEN":
                    return "PARI";

                default:
                    return null;
            }
        }

        /// <summary>
        /// Uses the same three-way comparison as bSetParams_Click_1, but without the empty-field
        /// check or setting ActionNow. When only the terminal resistor differs, it returns without
        /// writing anything.
        /// </summary>
        private void bSetParams_Click(object sender, EventArgs e)
        {
            if (thisformInvoke.DeviceID == Convert.ToInt32(nuUpSetDevID.Text)
                    && thisformInvoke.BaudRate == cbBuadrate.SelectedItem.ToString()
                    && thisformInvoke.DataBits == Convert.ToInt32(cbDataBIT.Text)
                    && thisformInvoke.Parity == cbParity.Text
                    && thisformInvoke.StopBit.ToString() == cbStopBit.Text
                    && thisformInvoke.TerminalResistor == Convert.ToInt32(chbTerminalResistor.Checked))
            {
                thisformInvoke.ValoriNonCambiati(false);
            }
            else if(thisformInvoke.DeviceID == Convert.ToInt32(nuUpSetDevID.Text)
                    && thisformInvoke.BaudRate == cbBuadrate.SelectedItem.ToString()
                    && thisformInvoke.DataBits == Convert.ToInt32(cbDataBIT.Text)
                    && thisformInvoke.Parity == cbParity.Text
                    && thisformInvoke.StopBit.ToString() == cbStopBit.Text
                    && !(thisformInvoke.TerminalResistor == Convert.ToInt32(chbTerminalResistor.Checked)))
            {
                return;
            }
            else
            {
                thisformInvoke.DeviceID = Convert.ToInt32(nuUpSetDevID.Text);
                thisformInvoke.BaudRate = cbBuadrate.SelectedItem.ToString();
                thisformInvoke.DataBits = Convert.ToInt32(cbDataBIT.Text);
                thisformInvoke.Parity = cbParity.Text;

                switch (cbStopBit.Text)
                {
                    case "1":
                        thisformInvoke.StopBit = "0";
                        break;

                    case "1.5":
                        thisformInvoke.StopBit = "1";
                        break;

                    case "2":
                        thisformInvoke.StopBit = "2";
                        break;
                }
                thisformInvoke.TerminalResistor= Convert.ToInt32(chbTerminalResistor.Checked);
                thisformInvoke.WriteSettings();
            }
        }

        private void bSyncro_Click(object sender, EventArgs e)
        {
            // Asks for confirmation first, since the message warns that data held in memory will
            // be erased. Choosing No returns before Write_TimeSyncro is called.
            if (MessageBox.Show("Proseguendo con questa modifica, gli eventuali dati presenti in memoria verranno cancellati."
                            ,"", MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) == DialogResult.No)
            {
                return;
            }
            thisformInvoke.Write_TimeSyncro();
        }

        private void cbAdvSetting_Click(object sender, EventArgs e)
        {
            // Delegates to the form; the checkbox state itself is not passed.
            thisformInvoke.ViewAdvancedSettings();
        }

        private void bSetParams_Click_1(object sender, EventArgs e)
        {
            // Convert.ToInt32 on Checked gives 1 or 0, so an unchecked box matches a stored
            // TerminalResistor of 0. Without a baud rate or data bits selected nothing is
            // compared or written, and the user is asked to choose them.
            if (cbBuadrate.Text == string.Empty || cbDataBIT.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Baud Rate o Data Bit non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // In this first branch every field already matches the form's values, so nothing is
            // written and the form is told the values did not change.
            if (thisformInvoke.DeviceID == Convert.ToInt32(nuUpSetDevID.Text)
                    && thisformInvoke.BaudRate == cbBuadrate.SelectedItem.ToString()
                    && thisformInvoke.DataBits == Convert.ToInt32(cbDataBIT.Text)
                    && thisformInvoke.Parity == cbParity.Text
                    && thisformInvoke.StopBit.ToString() == cbStopBit.Text
                    && thisformInvoke.TerminalResistor == Convert.ToInt32(chbTerminalResistor.Checked))
            {
                thisformInvoke.ValoriNonCambiati(false);
            }
            else if(thisformInvoke.DeviceID == Convert.ToInt32(nuUpSetDevID.Text)
                    && thisformInvoke.BaudRate == cbBuadrate.SelectedItem.ToString()
                    && thisformInvoke.DataBits == Convert.ToInt32(cbDataBIT.Text)
                    && thisformInvoke.Parity == cbParity.Text
                    && thisformInvoke.StopBit.ToString() == cbStopBit.Text
                    && !(thisformInvoke.TerminalResistor == Convert.ToInt32(chbTerminalResistor.Checked)))
            {
                // Only the terminal resistor differs, so just that one variable is written.
                // ActionNow tells the form which write is in progress.
                thisformInvoke.ActionNow = fLoRaWAN.Action.SettingsWritingTermRes;
                thisformInvoke.TerminalResistor= chbTerminalResistor.Checked ? 1 : 0;
                thisformInvoke.WriteVARS("VAR_RS485_TERM_EN");
            }
            else
            {
                // The timeout-error flag is cleared and the action set before any property changes
                // for the full write.
                thisformInvoke.bTimeOutErrShown = false;
                thisformInvoke.ActionNow = fLoRaWAN.Action.SettingsWriting;

                // All values are copied. Parity is stored as the combo text itself, not as the
                // Get_PARITY_VALUE string.
                thisformInvoke.DeviceID = Convert.ToInt32(nuUpSetDevID.Text);
                thisformInvoke.BaudRate = cbBuadrate.SelectedItem.ToString();
                thisformInvoke.DataBits = Convert.ToInt32(cbDataBIT.Text);
                thisformInvoke.Parity = cbParity.Text;

                // Stop bits become codes as in bStopBit_Click, so "1.5" is stored as "1".
                switch (cbStopBit.Text)
                {
                    case "1":
                        thisformInvoke.StopBit = "0";
                        break;

                    case "1.5":
                        thisformInvoke.StopBit = "1";
                        break;

                    case "2":
                        thisformInvoke.StopBit = "2";
                        break;
                }
                thisformInvoke.TerminalResistor= Convert.ToInt32(chbTerminalResistor.Checked);
                // WriteSettings is called only after every property above has been assigned.
                thisformInvoke.WriteSettings();
            }
        }
    }
}
