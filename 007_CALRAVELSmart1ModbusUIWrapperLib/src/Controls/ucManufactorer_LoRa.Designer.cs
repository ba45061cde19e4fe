namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucManufactorer_LoRa
    {
        private System.ComponentModel.IContainer components;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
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
            this.cbAdvSetting = new System.Windows.Forms.CheckBox();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpPwdRegister)).BeginInit();
            this.gBTimer.SuspendLayout();
            this.SuspendLayout();
            // 
            // bSetSensorType
            // 
            this.bSetSensorType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetSensorType.Location = new System.Drawing.Point(382, 39);
            this.bSetSensorType.Name = "bSetSensorType";
            this.bSetSensorType.Size = new System.Drawing.Size(114, 29);
            this.bSetSensorType.TabIndex = 105;
            this.bSetSensorType.Text = "Set";
            this.bSetSensorType.UseVisualStyleBackColor = true;
            this.bSetSensorType.Click += new System.EventHandler(this.bSettings_Click);
            // 
            // lSensorType
            // 
            this.lSensorType.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lSensorType.AutoSize = true;
            this.lSensorType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lSensorType.Location = new System.Drawing.Point(36, 40);
            this.lSensorType.Name = "lSensorType";
            this.lSensorType.Size = new System.Drawing.Size(107, 17);
            this.lSensorType.TabIndex = 103;
            this.lSensorType.Text = "Sensor Type: ";
            this.lSensorType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lSensorSN
            // 
            this.lSensorSN.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lSensorSN.AutoSize = true;
            this.lSensorSN.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lSensorSN.Location = new System.Drawing.Point(36, 76);
            this.lSensorSN.Name = "lSensorSN";
            this.lSensorSN.Size = new System.Drawing.Size(94, 17);
            this.lSensorSN.TabIndex = 107;
            this.lSensorSN.Text = "Sensor SN: ";
            this.lSensorSN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbSensorType
            // 
            this.cbSensorType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbSensorType.FormattingEnabled = true;
            this.cbSensorType.Location = new System.Drawing.Point(187, 38);
            this.cbSensorType.Name = "cbSensorType";
            this.cbSensorType.Size = new System.Drawing.Size(135, 24);
            this.cbSensorType.TabIndex = 138;
            // 
            // bSetSensorSN
            // 
            this.bSetSensorSN.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetSensorSN.Location = new System.Drawing.Point(382, 74);
            this.bSetSensorSN.Name = "bSetSensorSN";
            this.bSetSensorSN.Size = new System.Drawing.Size(114, 29);
            this.bSetSensorSN.TabIndex = 139;
            this.bSetSensorSN.Text = "Set";
            this.bSetSensorSN.UseVisualStyleBackColor = true;
            this.bSetSensorSN.Click += new System.EventHandler(this.bSetSensorSN_Click);
            // 
            // lPwdRegister
            // 
            this.lPwdRegister.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lPwdRegister.AutoSize = true;
            this.lPwdRegister.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lPwdRegister.Location = new System.Drawing.Point(36, 159);
            this.lPwdRegister.Name = "lPwdRegister";
            this.lPwdRegister.Size = new System.Drawing.Size(149, 17);
            this.lPwdRegister.TabIndex = 143;
            this.lPwdRegister.Text = "Password Register: ";
            this.lPwdRegister.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetPwdRegister
            // 
            this.bSetPwdRegister.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetPwdRegister.Location = new System.Drawing.Point(382, 155);
            this.bSetPwdRegister.Name = "bSetPwdRegister";
            this.bSetPwdRegister.Size = new System.Drawing.Size(114, 29);
            this.bSetPwdRegister.TabIndex = 145;
            this.bSetPwdRegister.Text = "Set";
            this.bSetPwdRegister.UseVisualStyleBackColor = true;
            this.bSetPwdRegister.Click += new System.EventHandler(this.bSetPwdRegister_Click);
            // 
            // bCalibration
            // 
            this.bCalibration.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bCalibration.Location = new System.Drawing.Point(330, 243);
            this.bCalibration.Name = "bCalibration";
            this.bCalibration.Size = new System.Drawing.Size(166, 29);
            this.bCalibration.TabIndex = 148;
            this.bCalibration.Text = "Calibration   >>";
            this.bCalibration.UseVisualStyleBackColor = true;
            this.bCalibration.Click += new System.EventHandler(this.bCalibration_Click);
            // 
            // lLoopEnabled
            // 
            this.lLoopEnabled.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lLoopEnabled.AutoSize = true;
            this.lLoopEnabled.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLoopEnabled.Location = new System.Drawing.Point(36, 119);
            this.lLoopEnabled.Name = "lLoopEnabled";
            this.lLoopEnabled.Size = new System.Drawing.Size(114, 17);
            this.lLoopEnabled.TabIndex = 149;
            this.lLoopEnabled.Text = "Loop Enabled: ";
            this.lLoopEnabled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // chbLoopEnabled
            // 
            this.chbLoopEnabled.AutoSize = true;
            this.chbLoopEnabled.Location = new System.Drawing.Point(187, 121);
            this.chbLoopEnabled.Name = "chbLoopEnabled";
            this.chbLoopEnabled.Size = new System.Drawing.Size(18, 17);
            this.chbLoopEnabled.TabIndex = 150;
            this.chbLoopEnabled.UseVisualStyleBackColor = true;
            this.chbLoopEnabled.CheckedChanged += new System.EventHandler(this.chbLoopEnabled_CheckedChanged);
            // 
            // bLoopEnabled
            // 
            this.bLoopEnabled.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bLoopEnabled.Location = new System.Drawing.Point(382, 114);
            this.bLoopEnabled.Name = "bLoopEnabled";
            this.bLoopEnabled.Size = new System.Drawing.Size(114, 29);
            this.bLoopEnabled.TabIndex = 151;
            this.bLoopEnabled.Text = "Set";
            this.bLoopEnabled.UseVisualStyleBackColor = true;
            this.bLoopEnabled.Click += new System.EventHandler(this.bLoopEnabled_Click);
            // 
            // tbSensorSN
            // 
            this.tbSensorSN.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.tbSensorSN.Location = new System.Drawing.Point(187, 75);
            this.tbSensorSN.MaxLength = 20;
            this.tbSensorSN.Name = "tbSensorSN";
            this.tbSensorSN.Size = new System.Drawing.Size(176, 23);
            this.tbSensorSN.TabIndex = 152;
            // 
            // nuUpPwdRegister
            // 
            this.nuUpPwdRegister.Location = new System.Drawing.Point(187, 157);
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
            this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(55, 189);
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
            this.lbTimer.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbTimer.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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
            this.lbTimer5Minuti.Font = new System.Drawing.Font("LCD", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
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
            this.lToolTip1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip1.Location = new System.Drawing.Point(273, 157);
            this.lToolTip1.Name = "lToolTip1";
            this.lToolTip1.Size = new System.Drawing.Size(18, 20);
            this.lToolTip1.TabIndex = 159;
            this.lToolTip1.Text = "?";
            this.lToolTip1.MouseHover += new System.EventHandler(this.lToolTip1_MouseHover);
            // 
            // cbAdvSetting
            // 
            this.cbAdvSetting.AutoSize = true;
            this.cbAdvSetting.Location = new System.Drawing.Point(6, 309);
            this.cbAdvSetting.Name = "cbAdvSetting";
            this.cbAdvSetting.Size = new System.Drawing.Size(179, 21);
            this.cbAdvSetting.TabIndex = 160;
            this.cbAdvSetting.Text = "Show Advanced Setting";
            this.cbAdvSetting.UseVisualStyleBackColor = true;
            this.cbAdvSetting.Click += new System.EventHandler(this.cbAdvSetting_Click);
            // 
            // ucManufactorer_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbAdvSetting);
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
            this.Name = "ucManufactorer_LoRa";
            this.Size = new System.Drawing.Size(530, 330);
            ((System.ComponentModel.ISupportInitialize)(this.nuUpPwdRegister)).EndInit();
            this.gBTimer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        public System.Windows.Forms.Button bSetSensorType;
        public System.Windows.Forms.Label lSensorType;
        public System.Windows.Forms.Label lSensorSN;
        public System.Windows.Forms.ComboBox cbSensorType;
        public System.Windows.Forms.Button bSetSensorSN;
        public System.Windows.Forms.Label lPwdRegister;
        public System.Windows.Forms.Button bSetPwdRegister;
        public System.Windows.Forms.Button bCalibration;
        public System.Windows.Forms.Label lLoopEnabled;
        public System.Windows.Forms.CheckBox chbLoopEnabled;
        public System.Windows.Forms.Button bLoopEnabled;
        public System.Windows.Forms.TextBox tbSensorSN;
        public System.Windows.Forms.NumericUpDown nuUpPwdRegister;
        public System.Windows.Forms.Label label1;
        public System.Windows.Forms.GroupBox gBTimer;
        public System.Windows.Forms.Label lbTimer;
        public System.Windows.Forms.Label lbTimer5Minuti;
        private System.Windows.Forms.ToolTip toolTipX;
        private System.Windows.Forms.Label lToolTip1;
        internal System.Windows.Forms.CheckBox cbAdvSetting;
    }
}
