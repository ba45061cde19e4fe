namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucCalWizard_Urt_LoRa
    {
        private System.ComponentModel.IContainer components = null;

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
            this.bAnnulla = new System.Windows.Forms.Button();
            this.lTipoSensore = new System.Windows.Forms.Label();
            this.bNext = new System.Windows.Forms.Button();
            this.gbSignal = new System.Windows.Forms.GroupBox();
            this.lbUrtReadingValue = new System.Windows.Forms.Label();
            this.lbValueInput = new System.Windows.Forms.Label();
            this.lbTempReading = new System.Windows.Forms.Label();
            this.txtTempDes = new System.Windows.Forms.TextBox();
            this.bOK = new System.Windows.Forms.Button();
            this.bSkip = new System.Windows.Forms.Button();
            this.gBTimerWizUrt = new System.Windows.Forms.GroupBox();
            this.lbTimer5Minuti = new System.Windows.Forms.Label();
            this.lbTimer = new System.Windows.Forms.Label();
            this.gbSignal.SuspendLayout();
            this.gBTimerWizUrt.SuspendLayout();
            this.SuspendLayout();
            // 
            // bAnnulla
            // 
            this.bAnnulla.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bAnnulla.Location = new System.Drawing.Point(445, 300);
            this.bAnnulla.Name = "bAnnulla";
            this.bAnnulla.Size = new System.Drawing.Size(128, 36);
            this.bAnnulla.TabIndex = 4;
            this.bAnnulla.Text = "Cancel";
            this.bAnnulla.UseVisualStyleBackColor = true;
            this.bAnnulla.Click += new System.EventHandler(this.bAnnulla_Click);
            // 
            // lTipoSensore
            // 
            this.lTipoSensore.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTipoSensore.AutoSize = true;
            this.lTipoSensore.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTipoSensore.Location = new System.Drawing.Point(14, 10);
            this.lTipoSensore.Name = "lTipoSensore";
            this.lTipoSensore.Size = new System.Drawing.Size(146, 17);
            this.lTipoSensore.TabIndex = 103;
            this.lTipoSensore.Text = "SENSORE UMIDITA\'";
            this.lTipoSensore.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bNext
            // 
            this.bNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bNext.Location = new System.Drawing.Point(177, 300);
            this.bNext.Name = "bNext";
            this.bNext.Size = new System.Drawing.Size(128, 36);
            this.bNext.TabIndex = 2;
            this.bNext.Text = "Next";
            this.bNext.UseVisualStyleBackColor = true;
            this.bNext.Click += new System.EventHandler(this.bNext_Click);
            // 
            // gbSignal
            // 
            this.gbSignal.Controls.Add(this.lbUrtReadingValue);
            this.gbSignal.Controls.Add(this.lbValueInput);
            this.gbSignal.Controls.Add(this.lbTempReading);
            this.gbSignal.Controls.Add(this.txtTempDes);
            this.gbSignal.Location = new System.Drawing.Point(17, 54);
            this.gbSignal.Name = "gbSignal";
            this.gbSignal.Size = new System.Drawing.Size(280, 145);
            this.gbSignal.TabIndex = 108;
            this.gbSignal.TabStop = false;
            this.gbSignal.Text = "Point 1 Signal";
            // 
            // lbUrtReadingValue
            // 
            this.lbUrtReadingValue.BackColor = System.Drawing.SystemColors.Menu;
            this.lbUrtReadingValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbUrtReadingValue.Location = new System.Drawing.Point(171, 47);
            this.lbUrtReadingValue.Name = "lbUrtReadingValue";
            this.lbUrtReadingValue.Size = new System.Drawing.Size(71, 23);
            this.lbUrtReadingValue.TabIndex = 110;
            // 
            // lbValueInput
            // 
            this.lbValueInput.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbValueInput.AutoSize = true;
            this.lbValueInput.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbValueInput.Location = new System.Drawing.Point(15, 92);
            this.lbValueInput.Name = "lbValueInput";
            this.lbValueInput.Size = new System.Drawing.Size(132, 17);
            this.lbValueInput.TabIndex = 109;
            this.lbValueInput.Text = "Valore Desiderato";
            this.lbValueInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbTempReading
            // 
            this.lbTempReading.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbTempReading.AutoSize = true;
            this.lbTempReading.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTempReading.Location = new System.Drawing.Point(15, 48);
            this.lbTempReading.Name = "lbTempReading";
            this.lbTempReading.Size = new System.Drawing.Size(93, 17);
            this.lbTempReading.TabIndex = 108;
            this.lbTempReading.Text = "Valore Letto";
            this.lbTempReading.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtTempDes
            // 
            this.txtTempDes.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtTempDes.Location = new System.Drawing.Point(171, 90);
            this.txtTempDes.Name = "txtTempDes";
            this.txtTempDes.Size = new System.Drawing.Size(71, 22);
            this.txtTempDes.TabIndex = 0;
            this.txtTempDes.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTempDes_KeyPress);
            // 
            // bOK
            // 
            this.bOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bOK.Location = new System.Drawing.Point(311, 300);
            this.bOK.Name = "bOK";
            this.bOK.Size = new System.Drawing.Size(128, 36);
            this.bOK.TabIndex = 3;
            this.bOK.Text = "OK";
            this.bOK.UseVisualStyleBackColor = true;
            this.bOK.Click += new System.EventHandler(this.bOK_Click);
            // 
            // bSkip
            // 
            this.bSkip.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSkip.Location = new System.Drawing.Point(43, 300);
            this.bSkip.Name = "bSkip";
            this.bSkip.Size = new System.Drawing.Size(128, 36);
            this.bSkip.TabIndex = 1;
            this.bSkip.Text = "SKIP";
            this.bSkip.UseVisualStyleBackColor = true;
            this.bSkip.Click += new System.EventHandler(this.bSkip_Click);
            // 
            // gBTimerWizUrt
            // 
            this.gBTimerWizUrt.Controls.Add(this.lbTimer5Minuti);
            this.gBTimerWizUrt.Controls.Add(this.lbTimer);
            this.gBTimerWizUrt.Location = new System.Drawing.Point(314, 101);
            this.gBTimerWizUrt.Name = "gBTimerWizUrt";
            this.gBTimerWizUrt.Size = new System.Drawing.Size(219, 97);
            this.gBTimerWizUrt.TabIndex = 164;
            this.gBTimerWizUrt.TabStop = false;
            // 
            // lbTimer5Minuti
            // 
            this.lbTimer5Minuti.BackColor = System.Drawing.Color.Black;
            this.lbTimer5Minuti.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lbTimer5Minuti.Font = new System.Drawing.Font("LCD", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
            this.lbTimer5Minuti.Location = new System.Drawing.Point(144, 40);
            this.lbTimer5Minuti.Name = "lbTimer5Minuti";
            this.lbTimer5Minuti.Size = new System.Drawing.Size(69, 29);
            this.lbTimer5Minuti.TabIndex = 160;
            this.lbTimer5Minuti.Text = "5:00";
            this.lbTimer5Minuti.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbTimer
            // 
            this.lbTimer.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbTimer.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTimer.Location = new System.Drawing.Point(10, 15);
            this.lbTimer.Name = "lbTimer";
            this.lbTimer.Size = new System.Drawing.Size(128, 76);
            this.lbTimer.TabIndex = 159;
            this.lbTimer.Text = "Tempo rimanente per la scrittura Manufactorer";
            this.lbTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ucCalWizard_Urt_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gBTimerWizUrt);
            this.Controls.Add(this.bSkip);
            this.Controls.Add(this.bOK);
            this.Controls.Add(this.gbSignal);
            this.Controls.Add(this.bNext);
            this.Controls.Add(this.bAnnulla);
            this.Controls.Add(this.lTipoSensore);
            this.Name = "ucCalWizard_Urt_LoRa";
            this.Size = new System.Drawing.Size(611, 348);
            this.Load += new System.EventHandler(this.ucCalWizard_Load);
            this.gbSignal.ResumeLayout(false);
            this.gbSignal.PerformLayout();
            this.gBTimerWizUrt.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        public System.Windows.Forms.Button bAnnulla;
        public System.Windows.Forms.Label lTipoSensore;
        public System.Windows.Forms.Button bNext;
        public System.Windows.Forms.GroupBox gbSignal;
        public System.Windows.Forms.Label lbUrtReadingValue;
        public System.Windows.Forms.Label lbValueInput;
        public System.Windows.Forms.Label lbTempReading;
        public System.Windows.Forms.TextBox txtTempDes;
        public System.Windows.Forms.Button bOK;
        public System.Windows.Forms.Button bSkip;
        public System.Windows.Forms.GroupBox gBTimerWizUrt;
        public System.Windows.Forms.Label lbTimer5Minuti;
        public System.Windows.Forms.Label lbTimer;
    }
}
