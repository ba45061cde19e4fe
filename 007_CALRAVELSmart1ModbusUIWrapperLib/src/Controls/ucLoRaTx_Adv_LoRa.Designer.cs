namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucLoRaTx_Adv_LoRa
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.groupBoxOutput2 = new System.Windows.Forms.GroupBox();
            this.lAkn = new System.Windows.Forms.Label();
            this.cb_LORA_ACK = new System.Windows.Forms.CheckBox();
            this.lToolTipRetries = new System.Windows.Forms.Label();
            this.nudRetries = new System.Windows.Forms.NumericUpDown();
            this.l20mA_Loop2 = new System.Windows.Forms.Label();
            this.bSetTransm = new System.Windows.Forms.Button();
            this.toolTipX = new System.Windows.Forms.ToolTip(this.components);
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.bResetFactory = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.bResetModule = new System.Windows.Forms.Button();
            this.label2 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.bSendData = new System.Windows.Forms.Button();
            this.groupBoxOutput2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudRetries)).BeginInit();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // groupBoxOutput2
            this.groupBoxOutput2.Controls.Add(this.lAkn);
            this.groupBoxOutput2.Controls.Add(this.cb_LORA_ACK);
            this.groupBoxOutput2.Controls.Add(this.lToolTipRetries);
            this.groupBoxOutput2.Controls.Add(this.nudRetries);
            this.groupBoxOutput2.Controls.Add(this.l20mA_Loop2);
            this.groupBoxOutput2.Controls.Add(this.bSetTransm); 
            this.groupBoxOutput2.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0))); 
            this.groupBoxOutput2.Location = new System.Drawing.Point(47, 33);
            this.groupBoxOutput2.Name = "groupBoxOutput2";
            this.groupBoxOutput2.Size = new System.Drawing.Size(477, 102); 
            this.groupBoxOutput2.TabIndex = 135;
            this.groupBoxOutput2.TabStop = false;
            this.groupBoxOutput2.Text = "LoRa Tx Advanced Settings";
            // lAkn
            this.lAkn.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lAkn.AutoSize = true;
            this.lAkn.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lAkn.Location = new System.Drawing.Point(19, 45);
            this.lAkn.Name = "lAkn";
            this.lAkn.Size = new System.Drawing.Size(105, 17);
            this.lAkn.TabIndex = 147;
            this.lAkn.Text = "Acknowledge:";
            this.lAkn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // cb_LORA_ACK
            this.cb_LORA_ACK.AutoSize = true; 
            this.cb_LORA_ACK.Location = new System.Drawing.Point(129, 45);
            this.cb_LORA_ACK.Name = "cb_LORA_ACK";
            this.cb_LORA_ACK.Size = new System.Drawing.Size(18, 17);
            this.cb_LORA_ACK.TabIndex = 146;
            this.cb_LORA_ACK.UseVisualStyleBackColor = true; 
            // lToolTipRetries
            this.lToolTipRetries.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.lToolTipRetries.AutoSize = true;
            this.lToolTipRetries.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTipRetries.Location = new System.Drawing.Point(163, 63);
            this.lToolTipRetries.Name = "lToolTipRetries";
            this.lToolTipRetries.Size = new System.Drawing.Size(18, 20);
            this.lToolTipRetries.TabIndex = 145;
            this.lToolTipRetries.Tag = ".";
            this.lToolTipRetries.Text = "?";
            this.lToolTipRetries.Visible = false;
            this.lToolTipRetries.MouseHover += new System.EventHandler(this.lToolTipRetries_MouseHover);
            // nudRetries
            this.nudRetries.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.nudRetries.Location = new System.Drawing.Point(90, 62);
            this.nudRetries.Maximum = new decimal(new int[] {
            8,
            0,
            0,
            0});
            this.nudRetries.Minimum = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudRetries.Name = "nudRetries";
            this.nudRetries.Size = new System.Drawing.Size(47, 22);
            this.nudRetries.TabIndex = 6;
            this.nudRetries.Value = new decimal(new int[] {
            1,
            0,
            0,
            0});
            this.nudRetries.Visible = false;
            // l20mA_Loop2
            this.l20mA_Loop2.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.l20mA_Loop2.AutoSize = true;
            this.l20mA_Loop2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.l20mA_Loop2.Location = new System.Drawing.Point(19, 65);
            this.l20mA_Loop2.Name = "l20mA_Loop2";
            this.l20mA_Loop2.Size = new System.Drawing.Size(63, 17);
            this.l20mA_Loop2.TabIndex = 137;
            this.l20mA_Loop2.Text = "Retries:";
            this.l20mA_Loop2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.l20mA_Loop2.Visible = false;
            // bSetTransm
            this.bSetTransm.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.bSetTransm.BackColor = System.Drawing.SystemColors.Control;
            this.bSetTransm.Location = new System.Drawing.Point(250, 41);
            this.bSetTransm.Name = "bSetTransm";
            this.bSetTransm.Size = new System.Drawing.Size(129, 29);
            this.bSetTransm.TabIndex = 7;
            this.bSetTransm.Tag = "";
            this.bSetTransm.Text = "Set";
            this.bSetTransm.UseVisualStyleBackColor = false;
            this.bSetTransm.Click += new System.EventHandler(this.bSetTransm_Click);
            // toolTipX
            this.toolTipX.AutomaticDelay = 0;
            // groupBox1
            this.groupBox1.Controls.Add(this.bResetFactory);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.bResetModule);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.bSendData);
            this.groupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBox1.Location = new System.Drawing.Point(47, 151);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(477, 160);
            this.groupBox1.TabIndex = 136;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "LoRa Advanced Configuration"; 
            // bResetFactory
            this.bResetFactory.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.bResetFactory.BackColor = System.Drawing.SystemColors.Control;
            this.bResetFactory.Location = new System.Drawing.Point(250, 109);
            this.bResetFactory.Name = "bResetFactory";
            this.bResetFactory.Size = new System.Drawing.Size(129, 29);
            this.bResetFactory.TabIndex = 150;
            this.bResetFactory.Tag = ".";
            this.bResetFactory.Text = "Reset";
            this.bResetFactory.UseVisualStyleBackColor = false;
            this.bResetFactory.Click += new System.EventHandler(this.bResetFactory_Click);
            // label3
            this.label3.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(19, 116);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(150, 17);
            this.label3.TabIndex = 149;
            this.label3.Text = "LoRa Factory Reset:";
            this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // bResetModule
            this.bResetModule.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.bResetModule.BackColor = System.Drawing.SystemColors.Control;
            this.bResetModule.Location = new System.Drawing.Point(250, 71);
            this.bResetModule.Name = "bResetModule";
            this.bResetModule.Size = new System.Drawing.Size(129, 29);
            this.bResetModule.TabIndex = 148;
            this.bResetModule.Tag = ".";
            this.bResetModule.Text = "Reset";
            this.bResetModule.UseVisualStyleBackColor = false;
            this.bResetModule.Click += new System.EventHandler(this.bResetModule_Click);
            // label2
            this.label2.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(19, 41);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(131, 17);
            this.label2.TabIndex = 147;
            this.label2.Text = "Force Send Data:";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // label4
            this.label4.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(19, 77);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(148, 17);
            this.label4.TabIndex = 137;
            this.label4.Text = "LoRa Module Reset:";
            this.label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // bSendData
            this.bSendData.Anchor = System.Windows.Forms.AnchorStyles.None; 
            this.bSendData.BackColor = System.Drawing.SystemColors.Control;
            this.bSendData.Location = new System.Drawing.Point(250, 34);
            this.bSendData.Name = "bSendData";
            this.bSendData.Size = new System.Drawing.Size(129, 29);
            this.bSendData.TabIndex = 7;
            this.bSendData.Tag = ".";
            this.bSendData.Text = "Send";
            this.bSendData.UseVisualStyleBackColor = false;
            this.bSendData.Click += new System.EventHandler(this.bSendData_Click);
            // bSet_IO
            this.bSet_IO = new System.Windows.Forms.Button();
            this.bSet_IO.Location = new System.Drawing.Point(250, 300);
            this.bSet_IO.Name = "bSet_IO";
            this.bSet_IO.Size = new System.Drawing.Size(129, 29);
            this.bSet_IO.Text = "Set I/O";
            this.bSet_IO.Click += new System.EventHandler(this.bSet_IO_Click);
            // cbAdvSetting
            this.cbAdvSetting = new System.Windows.Forms.CheckBox();
            this.cbAdvSetting.Location = new System.Drawing.Point(19, 305);
            this.cbAdvSetting.Name = "cbAdvSetting";
            this.cbAdvSetting.Size = new System.Drawing.Size(200, 24);
            this.cbAdvSetting.Text = "Advanced settings";
            this.cbAdvSetting.CheckedChanged += new System.EventHandler(this.cbAdvSetting_CheckedChanged);
            // ucLoRaTx_Adv_LoRa
            this.Controls.Add(this.bSet_IO);
            this.Controls.Add(this.cbAdvSetting);
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.groupBoxOutput2);
            this.Name = "ucLoRaTx_Adv_LoRa";
            this.Size = new System.Drawing.Size(639, 343);
            this.groupBoxOutput2.ResumeLayout(false);
            this.groupBoxOutput2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudRetries)).EndInit();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion 
        public System.Windows.Forms.GroupBox groupBoxOutput2;
        private System.Windows.Forms.Label lToolTipRetries;
        public System.Windows.Forms.NumericUpDown nudRetries;
        public System.Windows.Forms.Label l20mA_Loop2;
        public System.Windows.Forms.Button bSetTransm;
        private System.Windows.Forms.ToolTip toolTipX;
        public System.Windows.Forms.Label lAkn;
        internal System.Windows.Forms.CheckBox cb_LORA_ACK;
        public System.Windows.Forms.GroupBox groupBox1;
        public System.Windows.Forms.Button bResetFactory;
        public System.Windows.Forms.Label label3;
        public System.Windows.Forms.Button bResetModule;
        public System.Windows.Forms.Label label2;
        public System.Windows.Forms.Label label4;
        public System.Windows.Forms.Button bSendData;
        public System.Windows.Forms.Button bSet_IO;
        public System.Windows.Forms.CheckBox cbAdvSetting;
    }
}
