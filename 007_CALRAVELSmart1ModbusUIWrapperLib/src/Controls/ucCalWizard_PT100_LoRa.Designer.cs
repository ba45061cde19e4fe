using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public partial class ucCalWizard_PT100_LoRa : UserControl
    {
        public System.Windows.Forms.Button bAnnulla;
        public System.Windows.Forms.Label lTemp;
        public System.Windows.Forms.Button bNext;
        public System.Windows.Forms.GroupBox gbSignal;
        public System.Windows.Forms.Label lbTempReadingValue;
        public System.Windows.Forms.Label lbValueInput;
        public System.Windows.Forms.Label lbTempReading;
        public System.Windows.Forms.TextBox txtTempDes;
        public System.Windows.Forms.GroupBox gBTimer;
        public System.Windows.Forms.Label lbTimer5Minuti;
        public System.Windows.Forms.Label lbTimer;
        public System.Windows.Forms.Button bOK;

        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            { components.Dispose(); }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.bAnnulla = new System.Windows.Forms.Button();
            this.lTemp = new System.Windows.Forms.Label();
            this.bNext = new System.Windows.Forms.Button();
            this.gbSignal = new System.Windows.Forms.GroupBox();
            this.lbTempReadingValue = new System.Windows.Forms.Label();
            this.lbValueInput = new System.Windows.Forms.Label();
            this.lbTempReading = new System.Windows.Forms.Label();
            this.txtTempDes = new System.Windows.Forms.TextBox();
            this.gBTimer = new System.Windows.Forms.GroupBox();
            this.lbTimer5Minuti = new System.Windows.Forms.Label();
            this.lbTimer = new System.Windows.Forms.Label();
            this.bOK = new System.Windows.Forms.Button();
            this.gbSignal.SuspendLayout();
            this.gBTimer.SuspendLayout();
            this.SuspendLayout();
            // 
            // bAnnulla
            // 
            this.bAnnulla.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bAnnulla.Location = new System.Drawing.Point(432, 300);
            this.bAnnulla.Name = "bAnnulla";
            this.bAnnulla.Size = new System.Drawing.Size(128, 36);
            this.bAnnulla.TabIndex = 3;
            this.bAnnulla.Text = "Cancel";
            this.bAnnulla.UseVisualStyleBackColor = true;
            this.bAnnulla.Click += new System.EventHandler(this.bAnnulla_Click);
            // 
            // lTemp
            // 
            this.lTemp.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTemp.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTemp.Location = new System.Drawing.Point(33, 15);
            this.lTemp.Name = "lTemp";
            this.lTemp.AutoSize = true;
            this.lTemp.Size = new System.Drawing.Size(111, 17);
            this.lTemp.TabIndex = 103;
            this.lTemp.Text = "TEMPERATURE";
            this.lTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bNext
            // 
            this.bNext.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bNext.Location = new System.Drawing.Point(164, 300);
            this.bNext.Name = "bNext";
            this.bNext.Size = new System.Drawing.Size(128, 36);
            this.bNext.TabIndex = 1;
            this.bNext.Text = "Next";
            this.bNext.UseVisualStyleBackColor = true;
            this.bNext.Click += new System.EventHandler(this.bNext_Click);
            // 
            // gbSignal
            // 
            this.gbSignal.Controls.Add(this.lbTempReadingValue);
            this.gbSignal.Controls.Add(this.lbValueInput);
            this.gbSignal.Controls.Add(this.lbTempReading);
            this.gbSignal.Controls.Add(this.txtTempDes);
            this.gbSignal.Location = new System.Drawing.Point(36, 54);
            this.gbSignal.Name = "gbSignal";
            this.gbSignal.Size = new System.Drawing.Size(280, 145);
            this.gbSignal.TabIndex = 108;
            this.gbSignal.TabStop = false;
            this.gbSignal.Text = "Point 1 Signal";
            // 
            // lbTempReadingValue
            // 
            this.lbTempReadingValue.BackColor = System.Drawing.SystemColors.Menu;
            this.lbTempReadingValue.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lbTempReadingValue.Location = new System.Drawing.Point(153, 47);
            this.lbTempReadingValue.Name = "lbTempReadingValue";
            this.lbTempReadingValue.Size = new System.Drawing.Size(71, 23);
            this.lbTempReadingValue.TabIndex = 110;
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
            this.txtTempDes.Location = new System.Drawing.Point(153, 91);
            this.txtTempDes.Name = "txtTempDes";
            this.txtTempDes.Size = new System.Drawing.Size(71, 22);
            this.txtTempDes.TabIndex = 0;
            this.txtTempDes.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtTempDes_KeyPress);
            // 
            // gBTimer
            // 
            this.gBTimer.Controls.Add(this.lbTimer5Minuti);
            this.gBTimer.Controls.Add(this.lbTimer);
            this.gBTimer.Location = new System.Drawing.Point(334, 101);
            this.gBTimer.Name = "gBTimer";
            this.gBTimer.Size = new System.Drawing.Size(219, 97);
            this.gBTimer.TabIndex = 160;
            this.gBTimer.TabStop = false;
            // 
            // lbTimer5Minuti
            // 
            this.lbTimer5Minuti.BackColor = System.Drawing.Color.Black;
            this.lbTimer5Minuti.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.lbTimer5Minuti.Font = new System.Drawing.Font("LCD", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
            this.lbTimer5Minuti.Location = new System.Drawing.Point(144, 43);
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
            // bOK
            // 
            this.bOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bOK.Location = new System.Drawing.Point(298, 300);
            this.bOK.Name = "bOK";
            this.bOK.Size = new System.Drawing.Size(128, 36);
            this.bOK.TabIndex = 2;
            this.bOK.Text = "OK";
            this.bOK.UseVisualStyleBackColor = true;
            this.bOK.Click += new System.EventHandler(this.bOK_Click);
            // 
            // ucCalWizard_PT100_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.gBTimer);
            this.Controls.Add(this.bOK);
            this.Controls.Add(this.gbSignal);
            this.Controls.Add(this.bNext);
            this.Controls.Add(this.bAnnulla);
            this.Controls.Add(this.lTemp);
            this.Name = "ucCalWizard_PT100_LoRa";
            this.Size = new System.Drawing.Size(611, 348);
            this.Load += new System.EventHandler(this.ucCalWizard_Load);
            this.gbSignal.ResumeLayout(false);
            this.gbSignal.PerformLayout();
            this.gBTimer.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
