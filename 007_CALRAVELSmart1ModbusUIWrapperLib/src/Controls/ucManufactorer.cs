/*
 * A WinForms panel for manufacturer-level sensor settings: sensor type, serial number, loop-enable
 * flag and a password register, plus a jump into calibration. Each "Set" handler first compares
 * the edited value with the last value held on the owning fURTBB form. If they match, it calls
 * ValoriNonCambiati(true) and stops. Otherwise it clears bTimeOutErrShown, calls
 * PulsantiManufactorer(false), stores the new value on the form and calls WriteVARS with that
 * variable's name. All device state lives on the form given to the constructor, and this control
 * keeps only that reference.
 */
using System;
using System.CodeDom;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public class ucManufactorer : UserControl
    {
        /// <summary>
        /// Owning form, set once in the constructor; every handler except the validator and tooltip
        /// dereferences it.
        /// </summary>
        private fURTBB fURTBB_formInvoke;
        private IContainer components;

        public Button bSetSensorType;

        public Label lSensorType;

        public Label lSensorSN;

        public ComboBox cbSensorType;

        public Button bSetSensorSN;

        public Label lPwdRegister;

        public Button bSetPwdRegister;

        public Button bCalibration;

        public Label lLoopEnabled;

        public CheckBox chbLoopEnabled;

        public Button bLoopEnabled;

        public TextBox tbSensorSN;

        public NumericUpDown nuUpPwdRegister;

        public Label label1;

        public GroupBox gBTimer;

        public Label lbTimer;

        public Label lbTimer5Minuti;

        private ToolTip toolTipX;

        private Label lToolTip1;

        public ucManufactorer(fURTBB formInvoke)
        {
            try
            {
                InitializeComponent();
                // Twenty characters is also the width that bSetSensorSN_Click pads the serial
                // number to.
                tbSensorSN.MaxLength = 20;
                fURTBB_formInvoke = formInvoke;

                // DropDownList allows only the three strings added below, the same texts
                // bCalibration_Click compares SensorType against.
                cbSensorType.DropDownStyle = ComboBoxStyle.DropDownList;
                cbSensorType.Items.Add("Urt Singola");
                cbSensorType.Items.Add("Urt Doppia");
                cbSensorType.Items.Add("PT100");

            }
            catch { }
        }

        private void bSettings_Click(object sender, EventArgs e)
        {
            // With nothing selected, no write is attempted.
            if (cbSensorType.SelectedItem == null)
                return;
            // The check is by exact text, so picking the type the device already reports writes
            // nothing.
            if (fURTBB_formInvoke.previousSensorType == cbSensorType.SelectedItem.ToString())
            {
                fURTBB_formInvoke.ValoriNonCambiati(true);
                return;
            }

            fURTBB_formInvoke.bTimeOutErrShown = false;

            fURTBB_formInvoke.PulsantiManufactorer(false);

            fURTBB_formInvoke.ActionNow = fURTBB.Action.Manufactorer;
            fURTBB_formInvoke.SensorTypeManu = cbSensorType.SelectedItem.ToString();
            fURTBB_formInvoke.WriteVARS("VAR_SENSOR_TYPE");
            fURTBB_formInvoke.StartDateWriting = DateTime.Now;
        }
		
		/// <summary>
		/// The stored bool_chbLoopEnabled is updated before WriteVARS, so clicking again with the
		/// same box state counts as unchanged.
		/// </summary>
		public void bLoopEnabled_Click(object sender, EventArgs e)
        {
            if (fURTBB_formInvoke.bool_chbLoopEnabled == chbLoopEnabled.Checked)
            {
                fURTBB_formInvoke.ValoriNonCambiati(true);
                return;
            }

            fURTBB_formInvoke.bTimeOutErrShown = false;

            fURTBB_formInvoke.PulsantiManufactorer(false);

            fURTBB_formInvoke.loopEnableClick = true;
            fURTBB_formInvoke.bool_chbLoopEnabled = chbLoopEnabled.Checked;
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Manufactorer;
            fURTBB_formInvoke.StartDateWriting = DateTime.Now;
            fURTBB_formInvoke.WriteVARS("VAR_LOOP_ENABLED");
        }

        public void bSetPwdRegister_Click(object sender, EventArgs e)
        {
            // The int reading is cast to decimal to compare with the NumericUpDown value, e.g.
            // reading 1234 and box 1234 means no write.
            if ((decimal)fURTBB_formInvoke.PWD_Manufactorer_Reading == nuUpPwdRegister.Value)
            {
                fURTBB_formInvoke.ValoriNonCambiati(true);
                return;
            }

            fURTBB_formInvoke.bTimeOutErrShown = false;

            fURTBB_formInvoke.PulsantiManufactorer(false);

            // The new value replaces the stored reading before the write, so repeating the same
            // value is then treated as unchanged.
            fURTBB_formInvoke.PWD_Manufactorer_Reading = (int)nuUpPwdRegister.Value;
            fURTBB_formInvoke.StartDateWriting = DateTime.Now;

            fURTBB_formInvoke.PASSWORD_SET_Value = Convert.ToInt32(nuUpPwdRegister.Value);
            fURTBB_formInvoke.WriteVARS("VAR_PASSWORD_SET");
        }

        private void nuUpPwdRegister_Validated(object sender, EventArgs e)
        {
            // Out-of-range input resets the box to 0 and returns focus to it.
            if (nuUpPwdRegister.Value < decimal.Zero || nuUpPwdRegister.Value > 65535)
            {
                System.Windows.Forms.MessageBox.Show("Valore Numerico inserito fuori range!" + Environment.NewLine + "Il range di Valori validi è 0÷65535.",
                                    string.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                nuUpPwdRegister.Value = decimal.Zero;
                nuUpPwdRegister.Focus();
                return;
            }
        }

        private void bSetSensorSN_Click(object sender, EventArgs e)
        {
            // Both sides are trimmed, so the trailing spaces added by padding never count as a
            // change, e.g. stored "AB12" plus 16 spaces equals typed "AB12".
            if (fURTBB_formInvoke.previousSensorSN.Trim() == tbSensorSN.Text.Trim())
            {
                fURTBB_formInvoke.ValoriNonCambiati(true);
                return;
            }

            fURTBB_formInvoke.bTimeOutErrShown = false;

            fURTBB_formInvoke.PulsantiManufactorer(false);
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Manufactorer;

            // se il textBox è piu piccolo del length che deve avere; allora lo completo con gli spazi
            if (tbSensorSN.Text.Trim().Length < 20)
            {
                // Spaces are appended until the raw text is 20 characters, e.g. "AB12" (4
                // characters) gets 16 spaces.
                while (tbSensorSN.Text.Length < 20)
                {
                    tbSensorSN.Text = tbSensorSN.Text + " ";
                }
            }

            // The form receives the padded 20-character value that WriteVARS sends.
            fURTBB_formInvoke.SensorSN = tbSensorSN.Text;

            // qui lo ritolmo al suo valore originale
            tbSensorSN.Text = tbSensorSN.Text.Trim();
            fURTBB_formInvoke.WriteVARS("VAR_SENSOR_SN");
            // Re-enables the owning form after the write is started.
            fURTBB_formInvoke.Enabled = true;
        }

        /// <summary>
        /// Opens the calibration panel chosen by the form's SensorType, not by the combo selection.
        /// It empties that panel's gain and offset boxes before showing it, and an unknown type
        /// shows a warning instead.
        /// </summary>
        private void bCalibration_Click(object sender, EventArgs e)
        {
            fURTBB_formInvoke.ActionNow = fURTBB.Action.Calibration;
            if (fURTBB_formInvoke.SensorType == "PT100")
            {
                fURTBB_formInvoke.ucCalPT100.tbGain_PT100.Text = string.Empty;
                fURTBB_formInvoke.ucCalPT100.tbOffset_PT100.Text = string.Empty;
                fURTBB_formInvoke.ucCalPT100.Visible = true;
                fURTBB_formInvoke.ucCalPT100.BringToFront();
            }
            else if (fURTBB_formInvoke.SensorType == "Urt Singola" || fURTBB_formInvoke.SensorType == "Urt Doppia")
            {
                fURTBB_formInvoke.ucCalURT.tbUrGain.Text = string.Empty;
                fURTBB_formInvoke.ucCalURT.tbOffsetUR.Text = string.Empty;
                fURTBB_formInvoke.ucCalURT.tbTempGain.Text = string.Empty;
                fURTBB_formInvoke.ucCalURT.tbTempOffset.Text = string.Empty;
                fURTBB_formInvoke.ucCalURT.Visible = true;
                fURTBB_formInvoke.ucCalURT.BringToFront();
            }
            else fURTBB_formInvoke.Warning_Error_Messages("ucGeneric_RealTime", "Sensor Type", true);
        }

        private void lToolTip1_MouseHover(object sender, EventArgs e)
        {
            // The tooltip states the same 0–65535 range enforced by the NumericUpDown Maximum and
            // the Validated check.
            toolTipX.Show($"Min Value: 0 ÷ Max Value: 65535", lToolTip1);
        }

        private void chbLoopEnabled_CheckedChanged(object sender, EventArgs e)
        {

        }

        /// <summary>
        /// Disposing the components container also disposes toolTipX, which was created with it.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            this.bSetSensorType = new System.Windows.Forms.Button();
            this.lSensorType = new System.Windows.Forms.Label();
            this.lSensorSN = new System.Windows.Forms.Label();
            this.cbSensorType = new System.Windows.Forms.ComboBox();
            this.bSetSensorSN = new System.Windows.Forms.Button();
            this.lPwdRegister = new System.Windows.Forms.Label();
            this.bSetPwdRegister = new System.Windows.Forms.Button();
            this.bCalibration = new System.Windows.Forms.Button();
            this.lLoopEnabled = new System.Windows.Forms.Label();
            this.chbLoopEnabled = new System.Windows.Forms.CheckBox();
            this.bLoopEnabled = new System.Windows.Forms.Button();
            this.tbSensorSN = new System.Windows.Forms.TextBox();
            this.nuUpPwdRegister = new System.Windows.Forms.NumericUpDown();
            this.label1 = new System.Windows.Forms.Label();
            this.gBTimer = new System.Windows.Forms.GroupBox();
            this.lbTimer = new System.Windows.Forms.Label();
            this.lbTimer5Minuti = new System.Windows.Forms.Label();
            this.toolTipX = new System.Windows.Forms.ToolTip(this.components);
            this.lToolTip1 = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpPwdRegister)).BeginInit();
            this.gBTimer.SuspendLayout();
            this.SuspendLayout();
            // 
            // bSetSensorType
            // 
            this.bSetSensorType.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.bSetSensorType.Location = new System.Drawing.Point(382, 34);
            this.bSetSensorType.Name = "bSetSensorType";
            this.bSetSensorType.Size = new System.Drawing.Size(114, 29);
            this.bSetSensorType.TabIndex = 105;
            this.bSetSensorType.Text = "Set";
            this.bSetSensorType.UseVisualStyleBackColor = true;
            this.bSetSensorType.Click += new System.EventHandler(this.bSettings_Click);
            // 
            // lSensorType
            // 
            this.lSensorType.Anchor = AnchorStyles.None;
            this.lSensorType.AutoSize = true;
            this.lSensorType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.lSensorType.Location = new System.Drawing.Point(36, 38);
            this.lSensorType.Name = "lSensorType";
            this.lSensorType.Size = new System.Drawing.Size(107, 17);
            this.lSensorType.TabIndex = 103;
            this.lSensorType.Text = "Sensor Type: ";
            this.lSensorType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lSensorSN
            // 
            this.lSensorSN.Anchor = AnchorStyles.None;
            this.lSensorSN.AutoSize = true;
            this.lSensorSN.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.lSensorSN.Location = new System.Drawing.Point(36, 74);
            this.lSensorSN.Name = "lSensorSN";
            this.lSensorSN.Size = new System.Drawing.Size(94, 17);
            this.lSensorSN.TabIndex = 107;
            this.lSensorSN.Text = "Sensor SN: ";
            this.lSensorSN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbSensorType
            // 
            this.cbSensorType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.cbSensorType.FormattingEnabled = true;
            this.cbSensorType.Location = new System.Drawing.Point(187, 35);
            this.cbSensorType.Name = "cbSensorType";
            this.cbSensorType.Size = new System.Drawing.Size(135, 24);
            this.cbSensorType.TabIndex = 138;
            // 
            // bSetSensorSN
            // 
            this.bSetSensorSN.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.bSetSensorSN.Location = new System.Drawing.Point(382, 69);
            this.bSetSensorSN.Name = "bSetSensorSN";
            this.bSetSensorSN.Size = new System.Drawing.Size(114, 29);
            this.bSetSensorSN.TabIndex = 139;
            this.bSetSensorSN.Text = "Set";
            this.bSetSensorSN.UseVisualStyleBackColor = true;
            this.bSetSensorSN.Click += new System.EventHandler(this.bSetSensorSN_Click);
            // 
            // lPwdRegister
            // 
            this.lPwdRegister.Anchor = AnchorStyles.None;
            this.lPwdRegister.AutoSize = true;
            this.lPwdRegister.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.lPwdRegister.Location = new System.Drawing.Point(36, 156);
            this.lPwdRegister.Name = "lPwdRegister";
            this.lPwdRegister.Size = new System.Drawing.Size(149, 17);
            this.lPwdRegister.TabIndex = 143;
            this.lPwdRegister.Text = "Password Register: ";
            this.lPwdRegister.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetPwdRegister
            // 
            this.bSetPwdRegister.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.bSetPwdRegister.Location = new System.Drawing.Point(382, 150);
            this.bSetPwdRegister.Name = "bSetPwdRegister";
            this.bSetPwdRegister.Size = new System.Drawing.Size(114, 29);
            this.bSetPwdRegister.TabIndex = 145;
            this.bSetPwdRegister.Text = "Set";
            this.bSetPwdRegister.UseVisualStyleBackColor = true;
            this.bSetPwdRegister.Click += new System.EventHandler(this.bSetPwdRegister_Click);
            // 
            // bCalibration
            // 
            this.bCalibration.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.bCalibration.Location = new System.Drawing.Point(330, 242);
            this.bCalibration.Name = "bCalibration";
            this.bCalibration.Size = new System.Drawing.Size(166, 29);
            this.bCalibration.TabIndex = 148;
            this.bCalibration.Text = "Calibration   >>";
            this.bCalibration.UseVisualStyleBackColor = true;
            this.bCalibration.Click += new System.EventHandler(this.bCalibration_Click);
            // 
            // lLoopEnabled
            // 
            this.lLoopEnabled.Anchor = AnchorStyles.None;
            this.lLoopEnabled.AutoSize = true;
            this.lLoopEnabled.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.lLoopEnabled.Location = new System.Drawing.Point(36, 117);
            this.lLoopEnabled.Name = "lLoopEnabled";
            this.lLoopEnabled.Size = new System.Drawing.Size(114, 17);
            this.lLoopEnabled.TabIndex = 149;
            this.lLoopEnabled.Text = "Loop Enabled: ";
            this.lLoopEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chbLoopEnabled
            // 
            this.chbLoopEnabled.AutoSize = true;
            this.chbLoopEnabled.Location = new System.Drawing.Point(187, 118);
            this.chbLoopEnabled.Name = "chbLoopEnabled";
            this.chbLoopEnabled.Size = new System.Drawing.Size(18, 17);
            this.chbLoopEnabled.TabIndex = 150;
            this.chbLoopEnabled.UseVisualStyleBackColor = true;
            this.chbLoopEnabled.CheckedChanged += new System.EventHandler(this.chbLoopEnabled_CheckedChanged);
            // 
            // bLoopEnabled
            // 
            this.bLoopEnabled.Anchor = ((AnchorStyles)((AnchorStyles.Bottom | AnchorStyles.Right)));
            this.bLoopEnabled.Location = new System.Drawing.Point(382, 109);
            this.bLoopEnabled.Name = "bLoopEnabled";
            this.bLoopEnabled.Size = new System.Drawing.Size(114, 29);
            this.bLoopEnabled.TabIndex = 151;
            this.bLoopEnabled.Text = "Set";
            this.bLoopEnabled.UseVisualStyleBackColor = true;
            this.bLoopEnabled.Click += new System.EventHandler(this.bLoopEnabled_Click);
            // 
            // tbSensorSN
            // 
            this.tbSensorSN.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.tbSensorSN.Location = new System.Drawing.Point(187, 72);
            this.tbSensorSN.MaxLength = 20;
            this.tbSensorSN.Name = "tbSensorSN";
            this.tbSensorSN.Size = new System.Drawing.Size(176, 23);
            this.tbSensorSN.TabIndex = 152;
            // 
            // nuUpPwdRegister
            // 
            this.nuUpPwdRegister.Location = new System.Drawing.Point(187, 154);
            this.nuUpPwdRegister.Maximum = new decimal(new int[] {
            65535,
            0,
            0,
            0});
            this.nuUpPwdRegister.Name = "nuUpPwdRegister";
            this.nuUpPwdRegister.Size = new System.Drawing.Size(71, 22);
            this.nuUpPwdRegister.TabIndex = 153;
            this.nuUpPwdRegister.Validated += new System.EventHandler(this.nuUpPwdRegister_Validated);
            // 
            // label1
            // 
            this.label1.Anchor = AnchorStyles.None;
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.label1.Location = new System.Drawing.Point(55, 190);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(414, 17);
            this.label1.TabIndex = 155;
            this.label1.Text = "----------------------------------------------------------";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // gBTimer
            // 
            this.gBTimer.Controls.Add(this.lbTimer);
            this.gBTimer.Controls.Add(this.lbTimer5Minuti);
            this.gBTimer.Location = new System.Drawing.Point(58, 204);
            this.gBTimer.Name = "gBTimer";
            this.gBTimer.Size = new System.Drawing.Size(219, 97);
            this.gBTimer.TabIndex = 158;
            this.gBTimer.TabStop = false;
            // 
            // lbTimer
            // 
            this.lbTimer.Anchor = AnchorStyles.None;
            this.lbTimer.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular);
            this.lbTimer.ForeColor = System.Drawing.Color.Green;
            this.lbTimer.Location = new System.Drawing.Point(6, 15);
            this.lbTimer.Name = "lbTimer";
            this.lbTimer.Size = new System.Drawing.Size(132, 76);
            this.lbTimer.TabIndex = 159;
            this.lbTimer.Text = "Tempo rimanente per la scrittura Manufactorer";
            this.lbTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbTimer5Minuti
            // 
            this.lbTimer5Minuti.BackColor = System.Drawing.Color.Black;
            this.lbTimer5Minuti.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lbTimer5Minuti.Font = new System.Drawing.Font("LCD", 12F, System.Drawing.FontStyle.Bold);
            this.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
            this.lbTimer5Minuti.Location = new System.Drawing.Point(144, 38);
            this.lbTimer5Minuti.Name = "lbTimer5Minuti";
            this.lbTimer5Minuti.Size = new System.Drawing.Size(69, 29);
            this.lbTimer5Minuti.TabIndex = 158;
            this.lbTimer5Minuti.Text = "5:00";
            this.lbTimer5Minuti.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // toolTipX
            // 
            this.toolTipX.AutomaticDelay = 50;
            this.toolTipX.AutoPopDelay = 5000;
            this.toolTipX.InitialDelay = 50;
            this.toolTipX.ReshowDelay = 10;
            // 
            // lToolTip1
            // 
            this.lToolTip1.AutoSize = true;
            this.lToolTip1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F);
            this.lToolTip1.Location = new System.Drawing.Point(273, 154);
            this.lToolTip1.Name = "lToolTip1";
            this.lToolTip1.Size = new System.Drawing.Size(18, 20);
            this.lToolTip1.TabIndex = 159;
            this.lToolTip1.Text = "?";
            this.lToolTip1.MouseHover += new System.EventHandler(this.lToolTip1_MouseHover);
            // 
            // ucManufactorer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lToolTip1);
            this.Controls.Add(this.gBTimer);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.nuUpPwdRegister);
            this.Controls.Add(this.tbSensorSN);
            this.Controls.Add(this.bLoopEnabled);
            this.Controls.Add(this.chbLoopEnabled);
            this.Controls.Add(this.lLoopEnabled);
            this.Controls.Add(this.bCalibration);
            this.Controls.Add(this.bSetPwdRegister);
            this.Controls.Add(this.lPwdRegister);
            this.Controls.Add(this.bSetSensorSN);
            this.Controls.Add(this.cbSensorType);
            this.Controls.Add(this.lSensorSN);
            this.Controls.Add(this.bSetSensorType);
            this.Controls.Add(this.lSensorType);
            this.Name = "ucManufactorer";
            this.Size = new System.Drawing.Size(530, 304);
            ((System.ComponentModel.ISupportInitialize)(this.nuUpPwdRegister)).EndInit();
            this.gBTimer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
