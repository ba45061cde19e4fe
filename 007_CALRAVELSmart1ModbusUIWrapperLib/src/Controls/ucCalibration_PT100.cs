/*
 * A WinForms panel for viewing and changing the PT100 gain and offset calibration of a device,
 * working through the owning fURTBB form. Each button handler writes state on that form, such as
 * ActionNow, bTimeOutErrShown, StartDateWriting or the PT100 values, and then calls one of the
 * form's methods to carry on. The two text boxes are filtered key by key as the user types. Set
 * Parameters checks the whole values again before anything is stored. The wizard panel this
 * control brings forward is also reached through the same form.
 */
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls

{
    /// <summary>
    /// Built entirely in code by InitializeComponent. The constructor needs the owning form because
    /// every handler reaches it through thisformInvoke.
    /// </summary>
    public class ucCalibration_PT100 : UserControl

    {
        /// <summary>
        /// Owning form, read and written by the handlers, so it has to be non-null from
        /// construction on.
        /// </summary>
        private fURTBB thisformInvoke;
        private IContainer components;

        public SplitContainer splitContainerCalPT100;
        public GroupBox groupBoxPpanel;
        public Button bGetParams;
        public Button bSetParams;
        public Button bExit;
        public Button bCalWizard;
        public GroupBox gBTimer;
        public Label lbTimer;
        public Label lbTimer5Minuti;
        public TableLayoutPanel TLP_URT;
        public Label lCalPar1;
        public Label lGain;
        public Label Label14;
        public TextBox tbOffset_PT100;
        public Label labelCAL;
        public TextBox tbGain_PT100;


        public ucCalibration_PT100(fURTBB formInvoke)
        {
            thisformInvoke = formInvoke;
            InitializeComponent();
            // Only the gain box gets a length cap. Four characters allow "-100" or "-9,5" but not
            // "100,5". The offset box keeps the TextBox default.
            tbGain_PT100.MaxLength = 4;
        }


        /// <summary>
        /// Resets the form's timeout-message flag and stamps StartDateWriting before asking
        /// GetCalibrationValues for the PT100 set.
        /// </summary>
        private void bGetParams_Click(object sender, System.EventArgs e)
        {
            thisformInvoke.bTimeOutErrShown = false;
            tbGain_PT100.Text = string.Empty;
            tbOffset_PT100.Text = string.Empty;
            thisformInvoke.StartDateWriting = System.DateTime.Now;
            // clear the text on the text boxes, to avoid them keeping text not consistent with the data on the device
            tbGain_PT100.Text = string.Empty;
            tbOffset_PT100.Text = string.Empty;
            thisformInvoke.GetCalibrationValues(fURTBB.URTBB_TYPE.PT100);
        }

        /// <summary>
        /// Clears both boxes, hands the form back to the ManufLogin action, and hides this panel
        /// behind its siblings.
        /// </summary>
        private void bExit_Click(object sender, System.EventArgs e)
        {
            tbGain_PT100.Text = string.Empty;
            tbOffset_PT100.Text = string.Empty;
            thisformInvoke.ActionNow = fURTBB.Action.ManufLogin;
            SendToBack();
            Visible = false;
        }

        private void tbGain_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == '-' & tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0)
                return;
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) & e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        private void tbOffset_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == '-' & tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0)
                return;
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) & e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        private void ucCalibration_PT100_Load(object sender, System.EventArgs e)
        {
            thisformInvoke.LeggiValoreRegistro_PT100_RAW();
        }

        /// <summary>
        /// The checks run in a fixed order. If the gain box is empty, the handler returns silently;
        /// if exactly one box is filled, it shows a warning; then each value is range-checked; then
        /// both are compared with the values the form already holds. Only after all of these pass
        /// are the new values stored on the form.
        /// </summary>
        private void bSetParams_Click(object sender, System.EventArgs e)
        {
            if (tbGain_PT100.Text.Length == 0 & tbGain_PT100.Text.Length == 0 & tbGain_PT100.Text.Length == 0 & tbGain_PT100.Text.Length == 0)
            {
                return;
            }
            else if (tbGain_PT100.Text.Length > 0 & tbOffset_PT100.Text.Length == 0 | tbGain_PT100.Text.Length == 0 & tbOffset_PT100.Text.Length > 0)
            {
                MessageBox.Show("Dati Calibrazione Insufficienti.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }
            else
            {
                // At this point both boxes hold text, because the branches above return whenever
                // either one is empty.
                if (tbGain_PT100.Text.Length > 0)
                {
                    // On failure, the message tells the user the range is -100 to 100, and nothing
                    // is stored.
                    if (fURTBB.IsOutOfCalibrationRange(tbGain_PT100.Text))
                    {
                        MessageBox.Show("Il Valore PT100 Gain è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }

                if (tbOffset_PT100.Text.Length > 0)
                {
                    if (fURTBB.IsOutOfCalibrationRange(tbOffset_PT100.Text))
                    {
                        MessageBox.Show("Il Valore PT100 Offset è fuori Range -100÷100.", "Attenzione", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        return;
                    }
                }

                // The comma is swapped for a dot and parsed with the invariant culture, so "1,5"
                // becomes 1.5f whatever the locale. This comparison has to run before the
                // assignments below overwrite PT100_GAIN_Value and PT100_OFFSET_Value. If both
                // match, ValoriNonCambiati(false) is called and the handler stops.
                if (float.Parse(tbGain_PT100.Text.Trim().Replace(',', '.'), CultureInfo.InvariantCulture) == thisformInvoke.PT100_GAIN_Value & float.Parse(tbOffset_PT100.Text.Trim().Replace(',', '.'), CultureInfo.InvariantCulture) == thisformInvoke.PT100_OFFSET_Value)
                {
                    thisformInvoke.ValoriNonCambiati(false);
                    return;
                }

                // The action, both values and the start time are all set on the form before
                // ManagePasswordManufacturer is called, so they are already in place when it runs.
                thisformInvoke.bTimeOutErrShown = false;
                thisformInvoke.ActionNow = fURTBB.Action.SetCalParams_PT100;
                if (tbGain_PT100.Text.Length > 0)
                    thisformInvoke.PT100_GAIN_Value = float.Parse(tbGain_PT100.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
                else
                    thisformInvoke.PT100_GAIN_Value = -101f;
                if (tbOffset_PT100.Text.Length > 0)
                    thisformInvoke.PT100_OFFSET_Value = float.Parse(tbOffset_PT100.Text.Replace(',', '.'), CultureInfo.InvariantCulture);
                else
                    thisformInvoke.PT100_OFFSET_Value = -101f;
                thisformInvoke.StartDateWriting = System.DateTime.Now;
                thisformInvoke.ManagePasswordManufacturer();
            }
        }

        /// <summary>
        /// Brings the form's wizard panel forward with its timer box shown, its reading label reset
        /// to dashes, the desired-temperature box empty and Next enabled. It then sets the
        /// CalWizard action and calls Read_PT100_OUT(false).
        /// </summary>
        private void bCalWizard_Click(object sender, System.EventArgs e)
        {
            thisformInvoke.ucCalWIZ_PT100.Visible = true;
            thisformInvoke.ucCalWIZ_PT100.BringToFront();
            thisformInvoke.ucCalWIZ_PT100.gBTimer.Visible = true;
            thisformInvoke.ActionNow = fURTBB.Action.CalWizard;
            thisformInvoke.ucCalWIZ_PT100.lbTempReadingValue.Text = "-----------------------";
            thisformInvoke.ucCalWIZ_PT100.txtTempDes.Text = string.Empty;
            thisformInvoke.ucCalWIZ_PT100.bNext.Enabled = true;
            thisformInvoke.Read_PT100_OUT(false);
        }


        /// <summary>
        /// Gain box entry rules. A 0 is refused as the first character or straight after a lone
        /// "-", so a value like 0,5 cannot be typed. A comma is refused first or right after "-",
        /// and only one comma or dot is accepted. Otherwise only digits and backspace get through.
        /// </summary>
        private void tbGain_PT100_KeyPress(object sender, KeyPressEventArgs e)
        {
            // The refusals below look at the whole current text, not the caret position. For
            // example, typing '0' into an empty box is refused, but after "5" a '0' gives "50".
            if (e.KeyChar == '0' & tbGain_PT100.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '0' & tbGain_PT100.Text.Length == 1 & tbGain_PT100.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' & tbGain_PT100.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' & tbGain_PT100.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' & tbGain_PT100.Text.IndexOf('-') < 0 && tbGain_PT100.Text.Length == 0 & tbGain_PT100.Text.IndexOf(',') >= 0)
                return;
            // A dot is not covered by the leading-comma checks above, so "." is accepted as the
            // first character. Once either separator is present, both ',' and '.' fall through to
            // the IsNumeric test.
            if ((e.KeyChar == ',' | e.KeyChar == '.') & tbGain_PT100.Text.IndexOfAny(new[] { ',', '.' }) < 0)
                return;
            // A minus is accepted wherever the caret is, as long as the text holds no minus yet.
            if (e.KeyChar == '-' & tbGain_PT100.Text.IndexOf('-') < 0)
                return;

            // Checked one character at a time; backspace is let through.
            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) & e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Same rules as the gain box, applied to the offset text. The offset box has no MaxLength
        /// set, so its length is not capped here.
        /// </summary>
        private void tbOffset_PT100_KeyPress(object sender, KeyPressEventArgs e)
        {
            if (e.KeyChar == '0' & tbOffset_PT100.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '0' & tbOffset_PT100.Text.Length == 1 & tbOffset_PT100.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' & tbOffset_PT100.Text.Length == 0)
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == ',' & tbOffset_PT100.Text == "-")
            {
                e.Handled = true;
                return;
            }

            if (e.KeyChar == '-' & tbOffset_PT100.Text.IndexOf('-') < 0 && tbOffset_PT100.Text.Length == 0 & tbOffset_PT100.Text.IndexOf(',') >= 0)
                return;
            if ((e.KeyChar == ',' | e.KeyChar == '.') & tbOffset_PT100.Text.IndexOfAny(new[] { ',', '.' }) < 0)
                return;
            if (e.KeyChar == '-' & tbOffset_PT100.Text.IndexOf('-') < 0)
                return;

            if (!thisformInvoke.IsNumeric(e.KeyChar.ToString()) & e.KeyChar != (char)Keys.Back)
            {
                e.Handled = true;
            }
        }

        /// <summary>
        /// Releases the designer container when one exists, then lets the base control dispose of
        /// itself and its child controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the control tree in one pass, with layout suspended on each container while
        /// children are added and resumed at the end. The split container shows only Panel1. The
        /// table puts the "UR" header in column 1 of row 0, with gain and offset in rows 1 and 2.
        /// Only the two _PT100 KeyPress handlers and the four button Click handlers are attached
        /// here, and the countdown label starts at "5:00".
        /// </summary>
        private void InitializeComponent()
        {
            splitContainerCalPT100 = new SplitContainer();
            groupBoxPpanel = new GroupBox();
            labelCAL = new Label();
            TLP_URT = new TableLayoutPanel();
            lCalPar1 = new Label();
            tbGain_PT100 = new TextBox();
            lGain = new Label();
            Label14 = new Label();
            tbOffset_PT100 = new TextBox();
            gBTimer = new GroupBox();
            lbTimer5Minuti = new Label();
            lbTimer = new Label();
            bCalWizard = new Button();
            bExit = new Button();
            bSetParams = new Button();
            bGetParams = new Button();
            ((ISupportInitialize)splitContainerCalPT100).BeginInit();
            splitContainerCalPT100.Panel1.SuspendLayout();
            splitContainerCalPT100.SuspendLayout();
            groupBoxPpanel.SuspendLayout();
            TLP_URT.SuspendLayout();
            gBTimer.SuspendLayout();
            SuspendLayout();

            // splitContainerCalPT100
            splitContainerCalPT100.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            splitContainerCalPT100.Location = new Point(40, 3);
            splitContainerCalPT100.Name = "splitContainerCalPT100";
            splitContainerCalPT100.Orientation = Orientation.Horizontal;
            splitContainerCalPT100.Panel1.Controls.Add(groupBoxPpanel);
            splitContainerCalPT100.Panel2Collapsed = true;
            splitContainerCalPT100.Size = new Size(488, 337);
            splitContainerCalPT100.SplitterDistance = 71;
            splitContainerCalPT100.TabIndex = 133;

            // groupBoxPpanel
            groupBoxPpanel.Controls.Add(labelCAL);
            groupBoxPpanel.Controls.Add(TLP_URT);
            groupBoxPpanel.Controls.Add(gBTimer);
            groupBoxPpanel.Controls.Add(bCalWizard);
            groupBoxPpanel.Controls.Add(bExit);
            groupBoxPpanel.Controls.Add(bSetParams);
            groupBoxPpanel.Controls.Add(bGetParams);
            groupBoxPpanel.Font = new Font("Microsoft Sans Serif", 7.8F, FontStyle.Bold, GraphicsUnit.Point, 0);
            groupBoxPpanel.Location = new Point(12, 6);
            groupBoxPpanel.Name = "groupBoxPpanel";
            groupBoxPpanel.Size = new Size(463, 328);
            groupBoxPpanel.TabIndex = 133;
            groupBoxPpanel.TabStop = false;
            groupBoxPpanel.Text = "Protected Panel";

            // labelCAL
            labelCAL.BackColor = SystemColors.Window;
            labelCAL.BorderStyle = BorderStyle.FixedSingle;
            labelCAL.Font = new Font("Microsoft Sans Serif", 10.8F, FontStyle.Bold, GraphicsUnit.Point, 0);
            labelCAL.Location = new Point(74, 58);
            labelCAL.Name = "labelCAL";
            labelCAL.Size = new Size(315, 37);
            labelCAL.TabIndex = 162;
            labelCAL.Text = "Calibration";
            labelCAL.TextAlign = ContentAlignment.MiddleCenter;

            // TLP_URT
            TLP_URT.CellBorderStyle = TableLayoutPanelCellBorderStyle.Single;
            TLP_URT.ColumnCount = 2;
            TLP_URT.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 20F));
            TLP_URT.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 40F));
            TLP_URT.Controls.Add(lCalPar1, 1, 0);
            TLP_URT.Controls.Add(tbGain_PT100, 1, 1);
            TLP_URT.Controls.Add(lGain, 0, 1);
            TLP_URT.Controls.Add(Label14, 0, 2);
            TLP_URT.Controls.Add(tbOffset_PT100, 1, 2);
            TLP_URT.Location = new Point(74, 99);
            TLP_URT.Margin = new Padding(4);
            TLP_URT.Name = "TLP_URT";
            TLP_URT.RowCount = 3;
            TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 51.72414F));
            TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 24.13793F));
            TLP_URT.RowStyles.Add(new RowStyle(SizeType.Percent, 24.13793F));
            TLP_URT.RowStyles.Add(new RowStyle(SizeType.Absolute, 20F));
            TLP_URT.Size = new Size(315, 127);
            TLP_URT.TabIndex = 160;

            // lCalPar1
            lCalPar1.AutoSize = true;
            lCalPar1.Dock = DockStyle.Fill;
            lCalPar1.Font = new Font("Microsoft Sans Serif", 10.2F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lCalPar1.Location = new Point(110, 1);
            lCalPar1.Margin = new Padding(4, 0, 4, 0);
            lCalPar1.Name = "lCalPar1";
            lCalPar1.Size = new Size(200, 63);
            lCalPar1.TabIndex = 4;
            lCalPar1.Text = "UR";
            lCalPar1.TextAlign = ContentAlignment.MiddleCenter;

            // tbGain_PT100
            tbGain_PT100.Dock = DockStyle.Fill;
            tbGain_PT100.Font = new Font("Verdana", 6.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            tbGain_PT100.Location = new Point(110, 69);
            tbGain_PT100.Margin = new Padding(4);
            tbGain_PT100.Name = "tbGain_PT100";
            tbGain_PT100.Size = new Size(200, 21);
            tbGain_PT100.TabIndex = 2;
            tbGain_PT100.KeyPress += new KeyPressEventHandler(tbGain_PT100_KeyPress);

            // lGain
            lGain.AutoSize = true;
            lGain.Dock = DockStyle.Fill;
            lGain.Location = new Point(5, 65);
            lGain.Margin = new Padding(4, 0, 4, 0);
            lGain.Name = "lGain";
            lGain.Size = new Size(96, 29);
            lGain.TabIndex = 0;
            lGain.Text = "Gain";
            lGain.TextAlign = ContentAlignment.MiddleCenter;

            // Label14
            Label14.AutoSize = true;
            Label14.Dock = DockStyle.Fill;
            Label14.Location = new Point(5, 95);
            Label14.Margin = new Padding(4, 0, 4, 0);
            Label14.Name = "Label14";
            Label14.Size = new Size(96, 31);
            Label14.TabIndex = 2;
            Label14.Text = "Offset";
            Label14.TextAlign = ContentAlignment.MiddleCenter;

            // tbOffset_PT100
            tbOffset_PT100.Dock = DockStyle.Fill;
            tbOffset_PT100.Font = new Font("Verdana", 6.75F, FontStyle.Regular, GraphicsUnit.Point, 0);
            tbOffset_PT100.Location = new Point(110, 99);
            tbOffset_PT100.Margin = new Padding(4);
            tbOffset_PT100.Name = "tbOffset_PT100";
            tbOffset_PT100.Size = new Size(200, 21);
            tbOffset_PT100.TabIndex = 4;
            tbOffset_PT100.KeyPress += new KeyPressEventHandler(tbOffset_PT100_KeyPress);

            // gBTimer
            gBTimer.Controls.Add(lbTimer5Minuti);
            gBTimer.Controls.Add(lbTimer);
            gBTimer.Location = new Point(6, 225);
            gBTimer.Name = "gBTimer";
            gBTimer.Size = new Size(219, 97);
            gBTimer.TabIndex = 159;
            gBTimer.TabStop = false;

            // lbTimer5Minuti
            lbTimer5Minuti.BackColor = Color.Black;
            lbTimer5Minuti.BorderStyle = BorderStyle.Fixed3D;
            lbTimer5Minuti.Font = new Font("LCD", 12F, FontStyle.Bold, GraphicsUnit.Point, 0);
            lbTimer5Minuti.ForeColor = Color.Lime;
            lbTimer5Minuti.Location = new Point(144, 43);
            lbTimer5Minuti.Name = "lbTimer5Minuti";
            lbTimer5Minuti.Size = new Size(69, 29);
            lbTimer5Minuti.TabIndex = 160;
            lbTimer5Minuti.Text = "5:00";
            lbTimer5Minuti.TextAlign = ContentAlignment.MiddleCenter;

            // lbTimer
            lbTimer.Anchor = AnchorStyles.None;
            lbTimer.Font = new Font("Verdana", 7.8F, FontStyle.Regular, GraphicsUnit.Point, 0);
            lbTimer.Location = new Point(10, 15);
            lbTimer.Name = "lbTimer";
            lbTimer.Size = new Size(128, 76);
            lbTimer.TabIndex = 159;
            lbTimer.Text = "Tempo rimanente per la scrittura Manufacturer";
            lbTimer.TextAlign = ContentAlignment.MiddleLeft;

            // bCalWizard
            bCalWizard.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bCalWizard.BackColor = SystemColors.Control;
            bCalWizard.Font = new Font("Microsoft Sans Serif", 7.8F, FontStyle.Regular, GraphicsUnit.Point, 0);
            bCalWizard.Location = new Point(231, 279);
            bCalWizard.Name = "bCalWizard";
            bCalWizard.Size = new Size(121, 43);
            bCalWizard.TabIndex = 4;
            bCalWizard.Text = "Calibration Wizard";
            bCalWizard.UseVisualStyleBackColor = false;
            bCalWizard.Click += new System.EventHandler(bCalWizard_Click);

            // bExit
            bExit.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bExit.BackColor = SystemColors.Control;
            bExit.Font = new Font("Microsoft Sans Serif", 7.8F, FontStyle.Regular, GraphicsUnit.Point, 0);
            bExit.Location = new Point(355, 290);
            bExit.Name = "bExit";
            bExit.Size = new Size(103, 32);
            bExit.TabIndex = 5;
            bExit.Text = "Cancel";
            bExit.UseVisualStyleBackColor = false;
            bExit.Click += new System.EventHandler(bExit_Click);

            // bSetParams
            bSetParams.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bSetParams.BackColor = SystemColors.Control;
            bSetParams.Location = new Point(242, 24);
            bSetParams.Name = "bSetParams";
            bSetParams.Size = new Size(150, 29);
            bSetParams.TabIndex = 1;
            bSetParams.Text = "Set Parameters";
            bSetParams.UseVisualStyleBackColor = false;
            bSetParams.Click += new System.EventHandler(bSetParams_Click);

            // bGetParams
            bGetParams.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            bGetParams.BackColor = SystemColors.Control;
            bGetParams.Location = new Point(75, 24);
            bGetParams.Name = "bGetParams";
            bGetParams.Size = new Size(150, 29);
            bGetParams.TabIndex = 0;
            bGetParams.Text = "Get Parameters";
            bGetParams.UseVisualStyleBackColor = false;
            bGetParams.Click += new System.EventHandler(bGetParams_Click);

            // ucCalibration_PT100
            AutoScaleDimensions = new SizeF(8F, 16F);
            AutoScaleMode = AutoScaleMode.Font;
            Controls.Add(splitContainerCalPT100);
            Name = "ucCalibration_PT100";
            Size = new Size(639, 343);
            splitContainerCalPT100.Panel1.ResumeLayout(false);
            ((ISupportInitialize)splitContainerCalPT100).EndInit();
            splitContainerCalPT100.ResumeLayout(false);
            groupBoxPpanel.ResumeLayout(false);
            TLP_URT.ResumeLayout(false);
            TLP_URT.PerformLayout();
            gBTimer.ResumeLayout(false);
            ResumeLayout(false);
        }
    }
}
