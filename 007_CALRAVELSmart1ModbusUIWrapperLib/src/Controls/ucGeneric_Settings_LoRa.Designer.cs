namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucGeneric_Settings_LoRa
    {
        /// <summary> 
        /// Variabile di progettazione necessaria.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Liberare le risorse in uso.
        /// </summary>
        /// <param name="disposing">ha valore true se le risorse gestite devono essere eliminate, false in caso contrario.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Codice generato da Progettazione componenti

        /// <summary> 
        /// Metodo necessario per il supporto della finestra di progettazione. Non modificare 
        /// il contenuto del metodo con l'editor di codice.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.toolTipX = new System.Windows.Forms.ToolTip(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbBuadrate = new System.Windows.Forms.ComboBox();
            this.bSetParams = new System.Windows.Forms.Button();
            this.lToolTip1 = new System.Windows.Forms.Label();
            this.bTerminalResistor = new System.Windows.Forms.Button();
            this.chbTerminalResistor = new System.Windows.Forms.CheckBox();
            this.lTerminalResistor = new System.Windows.Forms.Label();
            this.bStopBit = new System.Windows.Forms.Button();
            this.cbStopBit = new System.Windows.Forms.ComboBox();
            this.lStopBit = new System.Windows.Forms.Label();
            this.bSetParity = new System.Windows.Forms.Button();
            this.cbParity = new System.Windows.Forms.ComboBox();
            this.lParity = new System.Windows.Forms.Label();
            this.bSetDataBIT = new System.Windows.Forms.Button();
            this.cbDataBIT = new System.Windows.Forms.ComboBox();
            this.lDataBIT = new System.Windows.Forms.Label();
            this.bSetBudrate = new System.Windows.Forms.Button();
            this.nuUpSetDevID = new System.Windows.Forms.NumericUpDown();
            this.lBuadrate = new System.Windows.Forms.Label();
            this.bSetDevID = new System.Windows.Forms.Button();
            this.lDeviceID = new System.Windows.Forms.Label();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.bSyncro = new System.Windows.Forms.Button();
            this.lbDevTime = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lbPcTime = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.cbAdvSetting = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpSetDevID)).BeginInit();
            this.groupBox2.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolTipX
            // 
            this.toolTipX.AutomaticDelay = 50;
            this.toolTipX.AutoPopDelay = 5000;
            this.toolTipX.InitialDelay = 50;
            this.toolTipX.ReshowDelay = 10;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.cbBuadrate);
            this.groupBox1.Controls.Add(this.bSetParams);
            this.groupBox1.Controls.Add(this.lToolTip1);
            this.groupBox1.Controls.Add(this.bTerminalResistor);
            this.groupBox1.Controls.Add(this.chbTerminalResistor);
            this.groupBox1.Controls.Add(this.lTerminalResistor);
            this.groupBox1.Controls.Add(this.bStopBit);
            this.groupBox1.Controls.Add(this.cbStopBit);
            this.groupBox1.Controls.Add(this.lStopBit);
            this.groupBox1.Controls.Add(this.bSetParity);
            this.groupBox1.Controls.Add(this.cbParity);
            this.groupBox1.Controls.Add(this.lParity);
            this.groupBox1.Controls.Add(this.bSetDataBIT);
            this.groupBox1.Controls.Add(this.cbDataBIT);
            this.groupBox1.Controls.Add(this.lDataBIT);
            this.groupBox1.Controls.Add(this.bSetBudrate);
            this.groupBox1.Controls.Add(this.nuUpSetDevID);
            this.groupBox1.Controls.Add(this.lBuadrate);
            this.groupBox1.Controls.Add(this.bSetDevID);
            this.groupBox1.Controls.Add(this.lDeviceID);
            this.groupBox1.Location = new System.Drawing.Point(11, 4);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(572, 241);
            this.groupBox1.TabIndex = 154;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Serial";
            // 
            // cbBuadrate
            // 
            this.cbBuadrate.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cbBuadrate.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbBuadrate.FormattingEnabled = true;
            this.cbBuadrate.Location = new System.Drawing.Point(158, 54);
            this.cbBuadrate.Name = "cbBuadrate";
            this.cbBuadrate.Size = new System.Drawing.Size(135, 24);
            this.cbBuadrate.TabIndex = 174;
            // 
            // bSetParams
            // 
            this.bSetParams.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetParams.Location = new System.Drawing.Point(317, 202);
            this.bSetParams.Name = "bSetParams";
            this.bSetParams.Size = new System.Drawing.Size(163, 25);
            this.bSetParams.TabIndex = 173;
            this.bSetParams.Text = "Set Parameters";
            this.bSetParams.UseVisualStyleBackColor = true;
            this.bSetParams.Click += new System.EventHandler(this.bSetParams_Click_1);
            this.bSetDevID.Click += new System.EventHandler(this.bSetDevID_Click);
            this.bSetBudrate.Click += new System.EventHandler(this.bSetBudrate_Click);
            this.bSetDataBIT.Click += new System.EventHandler(this.bSetDataBIT_Click);
            this.bSetParity.Click += new System.EventHandler(this.bSetParity_Click);
            this.bStopBit.Click += new System.EventHandler(this.bStopBit_Click);
            this.bTerminalResistor.Click += new System.EventHandler(this.bTerminalResistor_Click);
            this.lToolTip1.MouseHover += new System.EventHandler(this.lToolTip1_MouseHover);
            // 
            // lToolTip1
            // 
            this.lToolTip1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lToolTip1.AutoSize = true;
            this.lToolTip1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip1.Location = new System.Drawing.Point(242, 27);
            this.lToolTip1.Name = "lToolTip1";
            this.lToolTip1.Size = new System.Drawing.Size(18, 20);
            this.lToolTip1.TabIndex = 172;
            this.lToolTip1.Text = "?";
            // 
            // bTerminalResistor
            // 
            this.bTerminalResistor.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bTerminalResistor.Location = new System.Drawing.Point(317, 171);
            this.bTerminalResistor.Name = "bTerminalResistor";
            this.bTerminalResistor.Size = new System.Drawing.Size(114, 25);
            this.bTerminalResistor.TabIndex = 171;
            this.bTerminalResistor.Text = "Set";
            this.bTerminalResistor.UseVisualStyleBackColor = true;
            // 
            // chbTerminalResistor
            // 
            this.chbTerminalResistor.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.chbTerminalResistor.AutoSize = true;
            this.chbTerminalResistor.Location = new System.Drawing.Point(159, 180);
            this.chbTerminalResistor.Name = "chbTerminalResistor";
            this.chbTerminalResistor.Size = new System.Drawing.Size(18, 17);
            this.chbTerminalResistor.TabIndex = 170;
            this.chbTerminalResistor.UseVisualStyleBackColor = true;
            // 
            // lTerminalResistor
            // 
            this.lTerminalResistor.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTerminalResistor.AutoSize = true;
            this.lTerminalResistor.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTerminalResistor.Location = new System.Drawing.Point(13, 179);
            this.lTerminalResistor.Name = "lTerminalResistor";
            this.lTerminalResistor.Size = new System.Drawing.Size(139, 17);
            this.lTerminalResistor.TabIndex = 169;
            this.lTerminalResistor.Text = "Terminal Resistor: ";
            this.lTerminalResistor.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bStopBit
            // 
            this.bStopBit.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bStopBit.Location = new System.Drawing.Point(317, 143);
            this.bStopBit.Name = "bStopBit";
            this.bStopBit.Size = new System.Drawing.Size(114, 25);
            this.bStopBit.TabIndex = 168;
            this.bStopBit.Text = "Set";
            this.bStopBit.UseVisualStyleBackColor = true;
            // 
            // cbStopBit
            // 
            this.cbStopBit.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cbStopBit.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbStopBit.FormattingEnabled = true;
            this.cbStopBit.Location = new System.Drawing.Point(158, 147);
            this.cbStopBit.Name = "cbStopBit";
            this.cbStopBit.Size = new System.Drawing.Size(135, 24);
            this.cbStopBit.TabIndex = 167;
            // 
            // lStopBit
            // 
            this.lStopBit.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lStopBit.AutoSize = true;
            this.lStopBit.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lStopBit.Location = new System.Drawing.Point(13, 147);
            this.lStopBit.Name = "lStopBit";
            this.lStopBit.Size = new System.Drawing.Size(77, 17);
            this.lStopBit.TabIndex = 166;
            this.lStopBit.Text = "Stop Bit: ";
            this.lStopBit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetParity
            // 
            this.bSetParity.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bSetParity.Location = new System.Drawing.Point(317, 111);
            this.bSetParity.Name = "bSetParity";
            this.bSetParity.Size = new System.Drawing.Size(114, 25);
            this.bSetParity.TabIndex = 165;
            this.bSetParity.Text = "Set";
            this.bSetParity.UseVisualStyleBackColor = true;
            // 
            // cbParity
            // 
            this.cbParity.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cbParity.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbParity.FormattingEnabled = true;
            this.cbParity.Location = new System.Drawing.Point(158, 115);
            this.cbParity.Name = "cbParity";
            this.cbParity.Size = new System.Drawing.Size(135, 24);
            this.cbParity.TabIndex = 164;
            // 
            // lParity
            // 
            this.lParity.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lParity.AutoSize = true;
            this.lParity.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lParity.Location = new System.Drawing.Point(13, 115);
            this.lParity.Name = "lParity";
            this.lParity.Size = new System.Drawing.Size(58, 17);
            this.lParity.TabIndex = 163;
            this.lParity.Text = "Parity: ";
            this.lParity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetDataBIT
            // 
            this.bSetDataBIT.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bSetDataBIT.Location = new System.Drawing.Point(317, 80);
            this.bSetDataBIT.Name = "bSetDataBIT";
            this.bSetDataBIT.Size = new System.Drawing.Size(114, 25);
            this.bSetDataBIT.TabIndex = 162;
            this.bSetDataBIT.Text = "Set";
            this.bSetDataBIT.UseVisualStyleBackColor = true;
            // 
            // cbDataBIT
            // 
            this.cbDataBIT.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.cbDataBIT.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbDataBIT.FormattingEnabled = true;
            this.cbDataBIT.Location = new System.Drawing.Point(158, 84);
            this.cbDataBIT.Name = "cbDataBIT";
            this.cbDataBIT.Size = new System.Drawing.Size(135, 24);
            this.cbDataBIT.TabIndex = 161;
            // 
            // lDataBIT
            // 
            this.lDataBIT.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDataBIT.AutoSize = true;
            this.lDataBIT.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDataBIT.Location = new System.Drawing.Point(13, 84);
            this.lDataBIT.Name = "lDataBIT";
            this.lDataBIT.Size = new System.Drawing.Size(76, 17);
            this.lDataBIT.TabIndex = 160;
            this.lDataBIT.Text = "Data Bit: ";
            this.lDataBIT.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetBudrate
            // 
            this.bSetBudrate.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bSetBudrate.Location = new System.Drawing.Point(317, 51);
            this.bSetBudrate.Name = "bSetBudrate";
            this.bSetBudrate.Size = new System.Drawing.Size(114, 25);
            this.bSetBudrate.TabIndex = 159;
            this.bSetBudrate.Text = "Set";
            this.bSetBudrate.UseVisualStyleBackColor = true;
            // 
            // nuUpSetDevID
            // 
            this.nuUpSetDevID.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.nuUpSetDevID.Location = new System.Drawing.Point(158, 26);
            this.nuUpSetDevID.Maximum = new decimal(new int[] {
            255,
            0,
            0,
            0});
            this.nuUpSetDevID.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nuUpSetDevID.Name = "nuUpSetDevID";
            this.nuUpSetDevID.Size = new System.Drawing.Size(71, 22);
            this.nuUpSetDevID.TabIndex = 157;
            this.nuUpSetDevID.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            // 
            // lBuadrate
            // 
            this.lBuadrate.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lBuadrate.AutoSize = true;
            this.lBuadrate.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lBuadrate.Location = new System.Drawing.Point(12, 56);
            this.lBuadrate.Name = "lBuadrate";
            this.lBuadrate.Size = new System.Drawing.Size(92, 17);
            this.lBuadrate.TabIndex = 156;
            this.lBuadrate.Text = "Baud Rate: ";
            this.lBuadrate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bSetDevID
            // 
            this.bSetDevID.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.bSetDevID.Location = new System.Drawing.Point(317, 23);
            this.bSetDevID.Name = "bSetDevID";
            this.bSetDevID.Size = new System.Drawing.Size(114, 22);
            this.bSetDevID.TabIndex = 155;
            this.bSetDevID.Text = "Set";
            this.bSetDevID.UseVisualStyleBackColor = true;
            // 
            // lDeviceID
            // 
            this.lDeviceID.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDeviceID.AutoSize = true;
            this.lDeviceID.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDeviceID.Location = new System.Drawing.Point(13, 28);
            this.lDeviceID.Name = "lDeviceID";
            this.lDeviceID.Size = new System.Drawing.Size(85, 17);
            this.lDeviceID.TabIndex = 154;
            this.lDeviceID.Text = "Device ID: ";
            this.lDeviceID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.bSyncro);
            this.groupBox2.Controls.Add(this.lbDevTime);
            this.groupBox2.Controls.Add(this.label3);
            this.groupBox2.Controls.Add(this.lbPcTime);
            this.groupBox2.Controls.Add(this.label1);
            this.groupBox2.Location = new System.Drawing.Point(11, 246);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(572, 67);
            this.groupBox2.TabIndex = 155;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Real Time Clock";
            // 
            // bSyncro
            // 
            this.bSyncro.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSyncro.Location = new System.Drawing.Point(317, 24);
            this.bSyncro.Name = "bSyncro";
            this.bSyncro.Size = new System.Drawing.Size(163, 25);
            this.bSyncro.TabIndex = 174;
            this.bSyncro.Text = "Synchronize";
            this.bSyncro.UseVisualStyleBackColor = true;
            this.bSyncro.Click += new System.EventHandler(this.bSyncro_Click);
            // 
            // lbDevTime
            // 
            this.lbDevTime.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbDevTime.AutoSize = true;
            this.lbDevTime.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbDevTime.Location = new System.Drawing.Point(162, 39);
            this.lbDevTime.Name = "lbDevTime";
            this.lbDevTime.Size = new System.Drawing.Size(102, 17);
            this.lbDevTime.TabIndex = 158;
            this.lbDevTime.Text = "Device Time: ";
            this.lbDevTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label3
            // 
            this.label3.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(28, 39);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(102, 17);
            this.label3.TabIndex = 157;
            this.label3.Text = "Device Time: ";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbPcTime
            // 
            this.lbPcTime.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbPcTime.AutoSize = true;
            this.lbPcTime.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbPcTime.Location = new System.Drawing.Point(162, 19);
            this.lbPcTime.Name = "lbPcTime";
            this.lbPcTime.Size = new System.Drawing.Size(127, 17);
            this.lbPcTime.TabIndex = 156;
            this.lbPcTime.Text = "Computer Time: ";
            this.lbPcTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(28, 19);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(127, 17);
            this.label1.TabIndex = 155;
            this.label1.Text = "Computer Time: ";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbAdvSetting
            // 
            this.cbAdvSetting.AutoSize = true;
            this.cbAdvSetting.Location = new System.Drawing.Point(11, 319);
            this.cbAdvSetting.Name = "cbAdvSetting";
            this.cbAdvSetting.Size = new System.Drawing.Size(186, 21);
            this.cbAdvSetting.TabIndex = 156;
            this.cbAdvSetting.Text = "Show Advanced Settings";
            this.cbAdvSetting.UseVisualStyleBackColor = true;
            this.cbAdvSetting.Click += new System.EventHandler(this.cbAdvSetting_Click);
            // 
            // ucGeneric_Settings_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbAdvSetting);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Name = "ucGeneric_Settings_LoRa";
            this.Size = new System.Drawing.Size(639, 343);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpSetDevID)).EndInit();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.ToolTip toolTipX;
        private System.Windows.Forms.GroupBox groupBox1;
        public System.Windows.Forms.Button bSetParams;
        private System.Windows.Forms.Label lToolTip1;
        public System.Windows.Forms.Button bTerminalResistor;
        public System.Windows.Forms.CheckBox chbTerminalResistor;
        public System.Windows.Forms.Label lTerminalResistor;
        public System.Windows.Forms.Button bStopBit;
        public System.Windows.Forms.ComboBox cbStopBit;
        public System.Windows.Forms.Label lStopBit;
        public System.Windows.Forms.Button bSetParity;
        public System.Windows.Forms.ComboBox cbParity;
        public System.Windows.Forms.Label lParity;
        public System.Windows.Forms.Button bSetDataBIT;
        public System.Windows.Forms.ComboBox cbDataBIT;
        public System.Windows.Forms.Label lDataBIT;
        public System.Windows.Forms.Button bSetBudrate;
        public System.Windows.Forms.NumericUpDown nuUpSetDevID;
        public System.Windows.Forms.Label lBuadrate;
        public System.Windows.Forms.Button bSetDevID;
        public System.Windows.Forms.Label lDeviceID;
        private System.Windows.Forms.GroupBox groupBox2;
        public System.Windows.Forms.Button bSyncro;
        public System.Windows.Forms.Label lbDevTime;
        public System.Windows.Forms.Label label3;
        public System.Windows.Forms.Label lbPcTime;
        public System.Windows.Forms.Label label1;
        internal System.Windows.Forms.CheckBox cbAdvSetting;
        public System.Windows.Forms.ComboBox cbBuadrate;
    }
}
