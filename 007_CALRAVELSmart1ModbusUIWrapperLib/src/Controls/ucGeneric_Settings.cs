/*
 * A Windows Forms user control for editing RS485 link settings: device ID, baud rate, data bits,
 * parity, stop bit and terminal resistor. It writes them through the host form passed to the
 * constructor, setting that form's properties and then calling WriteVARS with a variable name or
 * WriteSettings for the whole set. The per-field Set buttons are hidden at construction, which
 * leaves Set Parameters as the visible way to write. That handler compares the screen values with
 * the host's current ones to decide how much to write.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public class ucGeneric_Settings : UserControl
    {
        public ucGeneric_Settings(fURTBB formInvoke)
        {
            try
            {
                this.fURTBB_formInvoke = formInvoke;
                // The controls are created here, so this call must come before the item lists
                // below are filled.
                this.InitializeComponent();
                // With DropDownList the text can only be one of the listed items, or empty before
                // a choice. Baud rate and data bits start empty, which is the case
                // bSetParams_Click rejects.
                this.cbBuadrate.DropDownStyle = ComboBoxStyle.DropDownList;
                this.cbBuadrate.Items.Add("2400");
                this.cbBuadrate.Items.Add("4800");
                this.cbBuadrate.Items.Add("9600");
                this.cbBuadrate.Items.Add("19200");
                this.cbBuadrate.Items.Add("38400");
                this.cbBuadrate.Items.Add("57600");
                this.cbBuadrate.Items.Add("115200");
                this.cbDataBIT.DropDownStyle = ComboBoxStyle.DropDownList;
                this.cbDataBIT.Items.Add("7");
                this.cbDataBIT.Items.Add("8");
                this.cbDataBIT.Items.Add("9");
                this.cbParity.DropDownStyle = ComboBoxStyle.DropDownList;
                this.cbParity.Items.Add("NONE");
                this.cbParity.Items.Add("ODD");
                this.cbParity.Items.Add("EVEN");
                this.cbStopBit.DropDownStyle = ComboBoxStyle.DropDownList;
                this.cbStopBit.Items.Add("1");
                this.cbStopBit.Items.Add("1.5");
                this.cbStopBit.Items.Add("2");
                // Hiding these buttons leaves their handlers unreachable by the user, though they
                // stay wired to Click.
                this.bSetDevID.Visible = false;
                this.bSetBudrate.Visible = false;
                this.bSetDataBIT.Visible = false;
                this.bSetParity.Visible = false;
                this.bStopBit.Visible = false;
                this.bTerminalResistor.Visible = false;
            }
            catch { }
        }

        /// <summary>
        /// The NumericUpDown is limited to 1..255 in InitializeComponent, so the ID sent is always
        /// in that range.
        /// </summary>
        private void bSetDevID_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            this.fURTBB_formInvoke.DeviceID = Convert.ToInt32(this.nuUpSetDevID.Value);
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_SLAVE_ADDR");
        }

        private void bSetBudrate_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            this.fURTBB_formInvoke.BaudRate = this.cbBuadrate.Text;
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_BAUDRATE");
        }

        private void bSetDataBIT_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            this.fURTBB_formInvoke.DataBits = Convert.ToInt32(this.cbDataBIT.Text);
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_DATABITS");
        }

        private void bSetParity_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            // The host receives the mapped word, e.g. "ODD" becomes "DISPARI", not the combo text.
            this.fURTBB_formInvoke.Parity = this.Get_PARITY_VALUE(this.cbParity.Text);
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_PARITY");
        }

        private void bStopBit_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            // Stop bits map as "1" to "0", "1.5" to "1" and "2" to "2". With no selection StopBit
            // keeps its old value, and WriteVARS still runs.
            switch (this.cbStopBit.SelectedItem as string)
            {
                case "1":
                    this.fURTBB_formInvoke.StopBit = "0";
                    break;
                case "2":
                    this.fURTBB_formInvoke.StopBit = "2";
                    break;
                case "1.5":
                    this.fURTBB_formInvoke.StopBit = "1";
                    break;
            }
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_STOPBIT");
        }

        private void bTerminalResistor_Click(object sender, EventArgs e)
        {
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            // The action is set before the flag and the write, so the host knows a resistor-only
            // write is in progress.
            this.fURTBB_formInvoke.ActionNow = fURTBB.Action.SettingsWritingTermRes;
            this.fURTBB_formInvoke.TerminalResistor = (this.chbTerminalResistor.Checked ? 1 : 0);
            this.fURTBB_formInvoke.WriteVARS("VAR_RS485_TERM_EN");
        }

        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            // The range shown matches the Minimum and Maximum of nuUpSetDevID.
            this.toolTipX.Show("Min Value: 1 ÷ Max Value: 255", this.lToolTip1);
        }

        /// <summary>
        /// Any text other than the three listed values, including empty, returns null.
        /// </summary>
        private string Get_PARITY_VALUE(string comboValue)
        {
            switch (comboValue)
            {
                case "NONE":
                    return "NO PARITY";
                case "ODD":
                    return "DISPARI";
                case "EVEN":
                    return "PARI";
            }
            return null;
        }

        /// <summary>
        /// Chooses the smallest write. If nothing changed, it only reports that. If only the
        /// resistor differs, it writes just that flag. Otherwise it writes the whole set. Without
        /// a baud rate or data bits selected it writes nothing and asks for them.
        /// </summary>
        private void bSetParams_Click(object sender, EventArgs e)
        {
            if (this.cbBuadrate.Text == string.Empty || this.cbDataBIT.Text == string.Empty)
            {
                MessageBox.Show("Il Campo Baud Rate o Data Bit non può essere non valorizzato.", "Attenzione!", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            // Because the combos are DropDownList and baud rate was checked non-empty,
            // SelectedItem is set here. Parity is compared as the combo's display text, which is
            // also what the full write below stores.
            if (this.fURTBB_formInvoke.DeviceID == Convert.ToInt32(this.nuUpSetDevID.Text) &&
                this.fURTBB_formInvoke.BaudRate == this.cbBuadrate.SelectedItem.ToString() &&
                this.fURTBB_formInvoke.DataBits == Convert.ToInt32(this.cbDataBIT.Text) &&
                this.fURTBB_formInvoke.Parity == this.cbParity.Text &&
                this.fURTBB_formInvoke.StopBit.ToString() == this.cbStopBit.Text &&
                this.fURTBB_formInvoke.TerminalResistor == Convert.ToInt32(this.chbTerminalResistor.Checked))
            {
                // Nothing is written. The host is only told that the values are unchanged.
                this.fURTBB_formInvoke.ValoriNonCambiati(false);
                return;
            }
            // This branch is reached only if the first test failed, and it repeats every test but
            // the last, so the resistor is the sole difference. This path does not reset
            // bTimeOutErrShown.
            if (this.fURTBB_formInvoke.DeviceID == Convert.ToInt32(this.nuUpSetDevID.Text) &&
                this.fURTBB_formInvoke.BaudRate == this.cbBuadrate.SelectedItem.ToString() &&
                this.fURTBB_formInvoke.DataBits == Convert.ToInt32(this.cbDataBIT.Text) &&
                this.fURTBB_formInvoke.Parity == this.cbParity.Text &&
                this.fURTBB_formInvoke.StopBit.ToString() == this.cbStopBit.Text &&
                this.fURTBB_formInvoke.TerminalResistor != Convert.ToInt32(this.chbTerminalResistor.Checked))
            {
                this.fURTBB_formInvoke.ActionNow = fURTBB.Action.SettingsWritingTermRes;
                this.fURTBB_formInvoke.TerminalResistor = (this.chbTerminalResistor.Checked ? 1 : 0);
                this.fURTBB_formInvoke.WriteVARS("VAR_RS485_TERM_EN");
                return;
            }
            // All host properties are filled in first and then sent in one WriteSettings call.
            this.fURTBB_formInvoke.bTimeOutErrShown = false;
            this.fURTBB_formInvoke.ActionNow = fURTBB.Action.SettingsWriting;
            this.fURTBB_formInvoke.DeviceID = Convert.ToInt32(this.nuUpSetDevID.Text);
            this.fURTBB_formInvoke.BaudRate = this.cbBuadrate.SelectedItem.ToString();
            this.fURTBB_formInvoke.DataBits = Convert.ToInt32(this.cbDataBIT.Text);
            this.fURTBB_formInvoke.Parity = this.cbParity.Text;
            // This uses the same stop-bit mapping as bStopBit_Click. An unmatched or empty text
            // leaves the previous StopBit.
            switch (this.cbStopBit.Text)
            {
                case "1":
                    this.fURTBB_formInvoke.StopBit = "0";
                    break;
                case "1.5":
                    this.fURTBB_formInvoke.StopBit = "1";
                    break;
                case "2":
                    this.fURTBB_formInvoke.StopBit = "2";
                    break;
            }
            // Convert.ToInt32 on a bool gives 1 when checked and 0 otherwise, the same as the
            // ternary used elsewhere.
            this.fURTBB_formInvoke.TerminalResistor = Convert.ToInt32(this.chbTerminalResistor.Checked);
            this.fURTBB_formInvoke.WriteSettings();
        }

        protected override void Dispose(bool disposing)
        {
            // components owns the ToolTip created with it, so disposing the container also
            // releases the tooltip.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates, places and wires every child control. It sets the device ID range to 1..255
        /// with a default of 1. BeginInit/EndInit and SuspendLayout/ResumeLayout bracket the
        /// property setup so layout runs once at the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new Container();
            this.bSetDevID = new Button();
            this.lDeviceID = new Label();
            this.lBuadrate = new Label();
            this.nuUpSetDevID = new NumericUpDown();
            this.cbBuadrate = new ComboBox();
            this.bSetBudrate = new Button();
            this.lDataBIT = new Label();
            this.cbDataBIT = new ComboBox();
            this.bSetDataBIT = new Button();
            this.lParity = new Label();
            this.cbParity = new ComboBox();
            this.bSetParity = new Button();
            this.lStopBit = new Label();
            this.cbStopBit = new ComboBox();
            this.bStopBit = new Button();
            this.lTerminalResistor = new Label();
            this.chbTerminalResistor = new CheckBox();
            this.bTerminalResistor = new Button();
            this.toolTipX = new ToolTip(this.components);
            this.lToolTip1 = new Label();
            this.bSetParams = new Button();
            this.nuUpSetDevID.BeginInit();
            base.SuspendLayout();
            this.bSetDevID.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bSetDevID.Location = new Point(372, 30);
            this.bSetDevID.Name = "bSetDevID";
            this.bSetDevID.Size = new Size(114, 29);
            this.bSetDevID.TabIndex = 105;
            this.bSetDevID.Text = "Set";
            this.bSetDevID.UseVisualStyleBackColor = true;
            this.bSetDevID.Click += new EventHandler(this.bSetDevID_Click);
            this.lDeviceID.Anchor = AnchorStyles.None;
            this.lDeviceID.AutoSize = true;
            this.lDeviceID.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lDeviceID.Location = new Point(40, 34);
            this.lDeviceID.Name = "lDeviceID";
            this.lDeviceID.Size = new Size(85, 17);
            this.lDeviceID.TabIndex = 103;
            this.lDeviceID.Text = "Device ID: ";
            this.lDeviceID.TextAlign = ContentAlignment.MiddleLeft;
            this.lBuadrate.Anchor = AnchorStyles.None;
            this.lBuadrate.AutoSize = true;
            this.lBuadrate.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lBuadrate.Location = new Point(40, 74);
            this.lBuadrate.Name = "lBuadrate";
            this.lBuadrate.Size = new Size(92, 17);
            this.lBuadrate.TabIndex = 107;
            this.lBuadrate.Text = "Baud Rate: ";
            this.lBuadrate.TextAlign = ContentAlignment.MiddleLeft;
            this.nuUpSetDevID.Location = new Point(176, 34);
            this.nuUpSetDevID.Maximum = new decimal(new int[]
            {
                255,
                0,
                0,
                0
            });
            this.nuUpSetDevID.Minimum = new decimal(new int[]
            {
                1,
                0,
                0,
                0
            });
            this.nuUpSetDevID.Name = "nuUpSetDevID";
            this.nuUpSetDevID.Size = new Size(71, 22);
            this.nuUpSetDevID.TabIndex = 136;
            this.nuUpSetDevID.Value = new decimal(new int[]
            {
                1,
                0,
                0,
                0
            });
            this.cbBuadrate.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cbBuadrate.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.cbBuadrate.FormattingEnabled = true;
            this.cbBuadrate.Location = new Point(176, 71);
            this.cbBuadrate.Name = "cbBuadrate";
            this.cbBuadrate.Size = new Size(135, 24);
            this.cbBuadrate.TabIndex = 138;
            this.bSetBudrate.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bSetBudrate.Location = new Point(372, 69);
            this.bSetBudrate.Name = "bSetBudrate";
            this.bSetBudrate.Size = new Size(114, 29);
            this.bSetBudrate.TabIndex = 139;
            this.bSetBudrate.Text = "Set";
            this.bSetBudrate.UseVisualStyleBackColor = true;
            this.bSetBudrate.Click += new EventHandler(this.bSetBudrate_Click);
            this.lDataBIT.Anchor = AnchorStyles.None;
            this.lDataBIT.AutoSize = true;
            this.lDataBIT.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lDataBIT.Location = new Point(40, 114);
            this.lDataBIT.Name = "lDataBIT";
            this.lDataBIT.Size = new Size(80, 17);
            this.lDataBIT.TabIndex = 140;
            this.lDataBIT.Text = "Data BIT: ";
            this.lDataBIT.TextAlign = ContentAlignment.MiddleLeft;
            this.cbDataBIT.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.cbDataBIT.FormattingEnabled = true;
            this.cbDataBIT.Location = new Point(176, 111);
            this.cbDataBIT.Name = "cbDataBIT";
            this.cbDataBIT.Size = new Size(135, 24);
            this.cbDataBIT.TabIndex = 141;
            this.bSetDataBIT.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bSetDataBIT.Location = new Point(372, 108);
            this.bSetDataBIT.Name = "bSetDataBIT";
            this.bSetDataBIT.Size = new Size(114, 29);
            this.bSetDataBIT.TabIndex = 142;
            this.bSetDataBIT.Text = "Set";
            this.bSetDataBIT.UseVisualStyleBackColor = true;
            this.bSetDataBIT.Click += new EventHandler(this.bSetDataBIT_Click);
            this.lParity.Anchor = AnchorStyles.None;
            this.lParity.AutoSize = true;
            this.lParity.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lParity.Location = new Point(40, 156);
            this.lParity.Name = "lParity";
            this.lParity.Size = new Size(58, 17);
            this.lParity.TabIndex = 143;
            this.lParity.Text = "Parity: ";
            this.lParity.TextAlign = ContentAlignment.MiddleLeft;
            this.cbParity.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.cbParity.FormattingEnabled = true;
            this.cbParity.Location = new Point(176, 153);
            this.cbParity.Name = "cbParity";
            this.cbParity.Size = new Size(135, 24);
            this.cbParity.TabIndex = 144;
            this.bSetParity.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bSetParity.Location = new Point(372, 150);
            this.bSetParity.Name = "bSetParity";
            this.bSetParity.Size = new Size(114, 29);
            this.bSetParity.TabIndex = 145;
            this.bSetParity.Text = "Set";
            this.bSetParity.UseVisualStyleBackColor = true;
            this.bSetParity.Click += new EventHandler(this.bSetParity_Click);
            this.lStopBit.Anchor = AnchorStyles.None;
            this.lStopBit.AutoSize = true;
            this.lStopBit.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lStopBit.Location = new Point(40, 198);
            this.lStopBit.Name = "lStopBit";
            this.lStopBit.Size = new Size(77, 17);
            this.lStopBit.TabIndex = 146;
            this.lStopBit.Text = "Stop Bit: ";
            this.lStopBit.TextAlign = ContentAlignment.MiddleLeft;
            this.cbStopBit.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.cbStopBit.FormattingEnabled = true;
            this.cbStopBit.Location = new Point(176, 195);
            this.cbStopBit.Name = "cbStopBit";
            this.cbStopBit.Size = new Size(135, 24);
            this.cbStopBit.TabIndex = 147;
            this.bStopBit.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bStopBit.Location = new Point(372, 193);
            this.bStopBit.Name = "bStopBit";
            this.bStopBit.Size = new Size(114, 29);
            this.bStopBit.TabIndex = 148;
            this.bStopBit.Text = "Set";
            this.bStopBit.UseVisualStyleBackColor = true;
            this.bStopBit.Click += new EventHandler(this.bStopBit_Click);
            this.lTerminalResistor.Anchor = AnchorStyles.None;
            this.lTerminalResistor.AutoSize = true;
            this.lTerminalResistor.Font = new Font("Verdana", 7.8f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lTerminalResistor.Location = new Point(40, 244);
            this.lTerminalResistor.Name = "lTerminalResistor";
            this.lTerminalResistor.Size = new Size(139, 17);
            this.lTerminalResistor.TabIndex = 149;
            this.lTerminalResistor.Text = "Terminal Resistor: ";
            this.lTerminalResistor.TextAlign = ContentAlignment.MiddleLeft;
            this.chbTerminalResistor.AutoSize = true;
            this.chbTerminalResistor.Location = new Point(176, 245);
            this.chbTerminalResistor.Name = "chbTerminalResistor";
            this.chbTerminalResistor.Size = new Size(18, 17);
            this.chbTerminalResistor.TabIndex = 150;
            this.chbTerminalResistor.UseVisualStyleBackColor = true;
            this.bTerminalResistor.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bTerminalResistor.Location = new Point(372, 236);
            this.bTerminalResistor.Name = "bTerminalResistor";
            this.bTerminalResistor.Size = new Size(114, 29);
            this.bTerminalResistor.TabIndex = 151;
            this.bTerminalResistor.Text = "Set";
            this.bTerminalResistor.UseVisualStyleBackColor = true;
            this.bTerminalResistor.Click += new EventHandler(this.bTerminalResistor_Click);
            this.toolTipX.AutomaticDelay = 50;
            this.toolTipX.AutoPopDelay = 5000;
            this.toolTipX.InitialDelay = 50;
            this.toolTipX.ReshowDelay = 10;
            this.lToolTip1.AutoSize = true;
            this.lToolTip1.Font = new Font("Microsoft Sans Serif", 10.2f, FontStyle.Regular, GraphicsUnit.Point, 0);
            this.lToolTip1.Location = new Point(260, 34);
            this.lToolTip1.Name = "lToolTip1";
            this.lToolTip1.Size = new Size(18, 20);
            this.lToolTip1.TabIndex = 152;
            this.lToolTip1.Text = "?";
            this.lToolTip1.MouseHover += new EventHandler(this.lToolTip1_MouseHover);
            this.bSetParams.Anchor = (AnchorStyles.Bottom | AnchorStyles.Right);
            this.bSetParams.Location = new Point(323, 271);
            this.bSetParams.Name = "bSetParams";
            this.bSetParams.Size = new Size(163, 29);
            this.bSetParams.TabIndex = 153;
            this.bSetParams.Text = "Set Parameters";
            this.bSetParams.UseVisualStyleBackColor = true;
            this.bSetParams.Click += new EventHandler(this.bSetParams_Click);
            base.AutoScaleDimensions = new SizeF(8f, 16f);
            base.AutoScaleMode = AutoScaleMode.Font;
            base.Controls.Add(this.bSetParams);
            base.Controls.Add(this.lToolTip1);
            base.Controls.Add(this.bTerminalResistor);
            base.Controls.Add(this.chbTerminalResistor);
            base.Controls.Add(this.lTerminalResistor);
            base.Controls.Add(this.bStopBit);
            base.Controls.Add(this.cbStopBit);
            base.Controls.Add(this.lStopBit);
            base.Controls.Add(this.bSetParity);
            base.Controls.Add(this.cbParity);
            base.Controls.Add(this.lParity);
            base.Controls.Add(this.bSetDataBIT);
            base.Controls.Add(this.cbDataBIT);
            base.Controls.Add(this.lDataBIT);
            base.Controls.Add(this.bSetBudrate);
            base.Controls.Add(this.cbBuadrate);
            base.Controls.Add(this.nuUpSetDevID);
            base.Controls.Add(this.lBuadrate);
            base.Controls.Add(this.bSetDevID);
            base.Controls.Add(this.lDeviceID);
            base.Name = "ucGeneric_Settings";
            base.Size = new Size(530, 304);
            this.nuUpSetDevID.EndInit();
            base.ResumeLayout(false);
            base.PerformLayout();
        }

        /// <summary>
        /// This is the host form that every handler reads and writes. It is set once in the
        /// constructor.
        /// </summary>
        private fURTBB fURTBB_formInvoke;
        private Type xType;
        private IContainer components;
        public Button bSetDevID;
        public Label lDeviceID;
        public Label lBuadrate;
        public NumericUpDown nuUpSetDevID;
        public ComboBox cbBuadrate;
        public Button bSetBudrate;
        public Label lDataBIT;
        public ComboBox cbDataBIT;
        public Button bSetDataBIT;
        public Label lParity;
        public ComboBox cbParity;
        public Button bSetParity;
        public Label lStopBit;
        public ComboBox cbStopBit;
        public Button bStopBit;
        public Label lTerminalResistor;
        public CheckBox chbTerminalResistor;
        public Button bTerminalResistor;
        private ToolTip toolTipX;
        private Label lToolTip1;
        public Button bSetParams;
    }
}
