/*
 * Manufacturer login panel that checks a numeric password and hands it to the owning fLoRaWAN
 * form. Key presses are filtered to digits and backspace, and Enter runs the same handler as the
 * button. The click handler rejects empty or out-of-range text, sets the form's action state,
 * clears the manufacturer panel's fields, then passes the trimmed password to
 * ManagePasswordManufacturer.
 */
using System;
using System.Windows.Forms;
using System.Resources;


namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucManufLogin_LoRa : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Owning form; both handlers read or write its state, so it must be non-null.
        /// </summary>
        private fLoRaWAN thisformInvoke;

        public ucManufLogin_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
            txtPwdURTBB.PasswordChar = '*';
            txtPwdURTBB.Focus();
        }

        /// <summary>
        /// Refresh and Update repaint the box synchronously before Focus, so a caller can restore
        /// the caret once the control is on screen.
        /// </summary>
        public void txtPwdURTBB_Focus()
        {
            txtPwdURTBB.Refresh();
            txtPwdURTBB.Update();
            txtPwdURTBB.Focus();
        }

        #region METODI
        private void bLoginManuf_Click(object sender, EventArgs e)
        {
            //Syncronous Manufacturer login
            if (txtPwdURTBB.Text == "")
            {
                MessageBox.Show("Password Numerica Errata!", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                txtPwdURTBB.Text = "";
                txtPwdURTBB.Focus();
                return;
            }
            int pwdValue;
            // Text that is not a number or is too large for int fails TryParse. Text that parses
            // must also be at most 65535: "70000" parses but is rejected, while "65535" passes.
            if (!int.TryParse(txtPwdURTBB.Text, out pwdValue) || pwdValue > 65535)
            {
                MessageBox.Show("Password Numerica Errata!", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
                txtPwdURTBB.Text = "";
                txtPwdURTBB.Focus();
                return;
            }

            // The timeout flag and ActionNow are set before ManagePasswordManufacturer is called,
            // so both are already in place when it runs.
            thisformInvoke.bTimeOutErrShown = false;
            thisformInvoke.ActionNow = fLoRaWAN.Action.ManufLogin;
            thisformInvoke.ResettaCampi(thisformInvoke.ucManufacturer_Lora.Name);
            thisformInvoke.ManagePasswordManufacturer(txtPwdURTBB.Text.Trim());
            // Disabling blocks a second submit while the login is in progress; nothing in this
            // class re-enables it.
            this.Enabled = false;
        }
        #endregion


        #region METODI aggiunti x fix SSRS
        private void txtPwdURTBB_KeyPress(object sender, KeyPressEventArgs e)
        {
            //  verifica che il tasto premuto sia invio
            if (e.KeyChar == (char)Keys.Return)
            {
                // Enter submits just like the button.
                bLoginManuf_Click(sender, e);
            }
            else if (!(thisformInvoke.IsNumeric(e.KeyChar.ToString())) && e.KeyChar != (char)Keys.Back)  //aggiunto 27/04/2015 x non accettare caratteri diversi da numerici MA accetta BACKSPACE
            {
                // Marking the key handled drops the character; backspace still passes.
                e.Handled = true;
                return;
            }
        }

        #endregion
    }

}
