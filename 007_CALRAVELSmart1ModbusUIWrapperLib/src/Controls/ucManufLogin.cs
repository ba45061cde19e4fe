/*
 * Manufacturer login panel. The password box keeps only keys that pass the form's IsNumeric, plus
 * Backspace. Enter or the button checks that the text parses as a number not above 65535 before
 * handing it to the owning fURTBB form. On valid input the form's action is set to manufacturer
 * login, the manufacturer fields are reset, the trimmed password is passed on and the panel
 * disables itself.
 */
using CALRAVEL.Smart1.Modbus.UI.WrapperLib;
using System;
using System.Windows.Forms;

using CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;


namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucManufLogin : UserControl
    {
        private fURTBB thisformInvoke = null;
        public ucManufLogin(fURTBB formInvoke)
        {
            this.thisformInvoke = formInvoke;
            InitializeComponent();
            this.txtPwdURTBB.PasswordChar = '*';
            // This Focus call runs before the control is shown. txtPwdURTBB_Focus repeats it after
            // Refresh and Update have repainted the box.
            this.txtPwdURTBB.Focus();
        }

        public void txtPwdURTBB_Focus()
        {
            this.txtPwdURTBB.Refresh();
            this.txtPwdURTBB.Update();
            this.txtPwdURTBB.Focus();
        }

        private void bLoginManuf_Click(object sender, EventArgs e)
        {
            if (this.txtPwdURTBB.Text == "")
            {
                MessageBox.Show("Password Numerica Errata!", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                txtPwdURTBB.Text = "";
                txtPwdURTBB.Focus();
                return;
            }
            long pwdValue;
            // Example: "70000" or "12a" is rejected and the box cleared, while "1234" goes on.
            if (!long.TryParse(this.txtPwdURTBB.Text, out pwdValue) || pwdValue > 65535)
            {
                MessageBox.Show("Password Numerica Errata!", String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
                txtPwdURTBB.Text = "";
                txtPwdURTBB.Focus();
                return;
            }
            this.thisformInvoke.bTimeOutErrShown = false;
            // ActionNow is set before ManagePasswordManufacturer runs. The panel is disabled only
            // after that call, so no second login can start from it.
            this.thisformInvoke.ActionNow = fURTBB.Action.ManufLogin;
            this.thisformInvoke.ResettaCampi(thisformInvoke.ucManufacturer.Name);
            this.thisformInvoke.ManagePasswordManufacturer(this.txtPwdURTBB.Text.Trim());
            this.Enabled = false;
        }

        private void txtPwdURTBB_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter runs the login at once, ahead of the numeric filter.
            if (e.KeyChar == (char)Keys.Return)
            {
                this.bLoginManuf_Click(sender, e);
                return;
            }

            if (!this.thisformInvoke.IsNumeric(e.KeyChar.ToString()) && e.KeyChar != (Char)Keys.Back)
            {
                e.Handled = true;
                return;
            }
        }
    }
}
