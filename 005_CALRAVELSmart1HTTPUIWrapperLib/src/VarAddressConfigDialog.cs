/*
 * A modal dialog base with an OK and a Cancel button in a two-column table anchored to the
 * bottom-right corner. Callers fill the public properties, call MyShowDialog and read the
 * properties back when it returns OK. Cancel, Esc and the close box end it with Cancel. OK and
 * Enter both run OK_Button_Click, which closes only when the overridable ValidaCampi returns true.
 * The base ValidaCampi always returns false, so a plain instance can only be cancelled.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Nodes.Devices
{
    /// <summary>
    /// Base of the variable address dialogs, built like DeviceAddressConfigDialog: the inputs and
    /// the result travel through the iVarAddressConfigDialog properties, and OK closes the dialog
    /// only when the subclass's ValidaCampi accepts the fields.
    /// </summary>
    public class VarAddressConfigDialog : Form, iVarAddressConfigDialog
    {
        public TableLayoutPanel TableLayoutPanel1;
        public Button OK_Button;
        public Button Cancel_Button;

        public VarAddressConfigDialog()
        {
            this.TableLayoutPanel1 = new TableLayoutPanel();
            this.OK_Button = new Button();
            this.Cancel_Button = new Button();
            // Layout is suspended here and resumed at the end of the constructor, so the table and
            // the form are laid out once, after every property is set.
            this.TableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();

            // Anchoring to bottom and right keeps the button pair in the corner when a subclass
            // resizes the form: location 179,117 plus size 200x40 puts its edges at 379 and 157,
            // inside the 387x166 client area.
            this.TableLayoutPanel1.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.TableLayoutPanel1.ColumnCount = 2;
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Controls.Add(this.OK_Button, 0, 0);
            this.TableLayoutPanel1.Controls.Add(this.Cancel_Button, 1, 0);
            this.TableLayoutPanel1.Location = new Point(179, 117);
            this.TableLayoutPanel1.Name = "TableLayoutPanel1";
            this.TableLayoutPanel1.RowCount = 1;
            this.TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 50F));
            this.TableLayoutPanel1.Size = new Size(200, 40);
            this.TableLayoutPanel1.TabIndex = 1;

            this.OK_Button.Anchor = AnchorStyles.None;
            this.OK_Button.Name = "OK_Button";
            this.OK_Button.Size = new Size(89, 28);
            this.OK_Button.TabIndex = 0;
            this.OK_Button.Text = "OK";
            // OK gets no DialogResult of its own, so a click closes the dialog only through
            // OK_Button_Click.
            this.OK_Button.Click += new EventHandler(this.OK_Button_Click);

            this.Cancel_Button.Anchor = AnchorStyles.None;
            // With DialogResult Cancel and the CancelButton assignment below, Esc or a click
            // closes the modal dialog with Cancel even before the Click handler runs.
            this.Cancel_Button.DialogResult = DialogResult.Cancel;
            this.Cancel_Button.Name = "Cancel_Button";
            this.Cancel_Button.Size = new Size(89, 28);
            this.Cancel_Button.TabIndex = 1;
            this.Cancel_Button.Text = "Annulla";
            this.Cancel_Button.Click += new EventHandler(this.Cancel_Button_Click);

            // Enter acts as a click on OK, so it also goes through ValidaCampi.
            this.AcceptButton = this.OK_Button;
            this.CancelButton = this.Cancel_Button;
            this.ClientSize = new Size(387, 166);
            this.Controls.Add(this.TableLayoutPanel1);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "VarAddressConfigDialog";
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "VarAddressConfigDialog";
            this.TableLayoutPanel1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        /// <summary>
        /// String and collection properties start empty rather than null, so a caller that sets
        /// nothing still reads "" or an empty collection.
        /// </summary>
        public string VarAddress { get; set; } = "";
        public int VarAddressInt { get; set; }
        public bool VarScrittura { get; set; }
        public string VarNodoIpString { get; set; } = "";
        public bool VarDataLogger { get; set; }
        public string VarDispositivo { get; set; } = "";
        public bool IsSubVariable { get; set; }
        public List<string> VarTypesList { get; set; } = new List<string>();
        public string VarTypeDesc { get; set; } = "";
        public Dictionary<string, int> dicVarTypeDesc_VarTypeCode_OCPP { get; set; } = new Dictionary<string, int>();

        private void OK_Button_Click(object sender, EventArgs e)
        {
            // As in DeviceAddressConfigDialog, the dialog stays open until the fields validate.
            if (this.ValidaCampi())
            {
                // DialogResult is set before Close, so MyShowDialog returns OK to the caller.
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void Cancel_Button_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// The dialog is modal: this call blocks until it closes and returns OK or Cancel.
        /// </summary>
        public DialogResult MyShowDialog()
        {
            return this.ShowDialog();
        }

        /// <summary>
        /// The base accepts nothing; subclasses check their fields and set VarAddress.
        /// </summary>
        protected virtual bool ValidaCampi()
        {
            // Because this returns false, OK never closes a dialog that does not override it.
            return false;
        }
    }
}
