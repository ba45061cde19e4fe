/*
 * A WinForms panel that shows relative humidity, temperature, dew point, two digital input states,
 * loop type and scaled loop value. It does no device work of its own: the Read button, the polling
 * button and each timer tick are all forwarded to the fLoRaWAN form given to the constructor. The
 * polling button flips its own caption before notifying the form.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    public class uc_RealTime_LoopEn1_LoRa : UserControl
    {
        private fLoRaWAN thisformInvoke;
        private System.ComponentModel.IContainer components;
        internal Label lDewPoint_Value;
        internal Label lDewPoint;
        internal Label lTempValue;
        internal Label lTemp;
        internal Label lURValue;
        internal Label lUR;
        internal Label lUmUR;
        internal Label lUmTemp;
        internal Label lUmDewPoint;
        internal Label label1;
        internal Label lLoopType;
        internal Label lLoopTypeValue;
        internal Label lLoopScaled;
        internal Label lLoopScaledValue;
        internal Button bStopPolling;
        internal Button bReadRealTime;
        public Timer timerX;
        internal Label lDI1Status;
        internal Label lDI1StatusValue;
        internal Label lDI2StatusValue;
        internal Label lDI2Status;
        internal Label lbLoopScaledUM;
        internal Label lInput;
        internal Label lOutput;

        public uc_RealTime_LoopEn1_LoRa(fLoRaWAN formInvoke)
        {
            thisformInvoke = formInvoke;

            InitializeComponent();

            // 60000 ms gives one tick per minute; nothing here starts the timer.
            timerX.Interval = 60000;

            // This replaces the designer caption "Stop Polling", so the panel opens in the stopped
            // state that the click handler's text check expects.
            bStopPolling.Text = "Start Polling";
            bStopPolling.Enabled = true;
            bReadRealTime.Enabled = true;
        }

        private void bReadRealTime_Click(object sender, EventArgs e)
        {
            // A fixed identifier string naming this panel is passed to the form.
            thisformInvoke.BReadRealTimeClick("ucRealTime_Lora_LoopEnabled1");
        }

        private void timerX_Tick(object sender, EventArgs e)
        {
            // Each tick only asks the form to reset its action time; no label changes here.
            thisformInvoke.ResetTimerX_ActionTime();
        }

        private void bStopPolling_Click(object sender, EventArgs e)
        {
            // The caption text is the only polling state kept here, so changing either string
            // breaks the toggle.
            if (bStopPolling.Text == "Start Polling")
            {
                bStopPolling.Text = "Stop Polling";
            }
            else
            {
                bStopPolling.Text = "Start Polling";
            }

            thisformInvoke.bStopPollingClick();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.lDewPoint_Value = new System.Windows.Forms.Label();
            this.lDewPoint = new System.Windows.Forms.Label();
            this.lTempValue = new System.Windows.Forms.Label();
            this.lTemp = new System.Windows.Forms.Label();
            this.lURValue = new System.Windows.Forms.Label();
            this.lUR = new System.Windows.Forms.Label();
            this.lUmUR = new System.Windows.Forms.Label();
            this.lUmTemp = new System.Windows.Forms.Label();
            this.lUmDewPoint = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lLoopType = new System.Windows.Forms.Label();
            this.lLoopTypeValue = new System.Windows.Forms.Label();
            this.lLoopScaled = new System.Windows.Forms.Label();
            this.lLoopScaledValue = new System.Windows.Forms.Label();
            this.bStopPolling = new System.Windows.Forms.Button();
            this.bReadRealTime = new System.Windows.Forms.Button();
            this.timerX = new System.Windows.Forms.Timer(this.components);
            this.lDI1Status = new System.Windows.Forms.Label();
            this.lDI1StatusValue = new System.Windows.Forms.Label();
            this.lDI2StatusValue = new System.Windows.Forms.Label();
            this.lDI2Status = new System.Windows.Forms.Label();
            this.lbLoopScaledUM = new System.Windows.Forms.Label();
            this.lInput = new System.Windows.Forms.Label();
            this.lOutput = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lDewPoint_Value
            // 
            this.lDewPoint_Value.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDewPoint_Value.AutoSize = true;
            this.lDewPoint_Value.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDewPoint_Value.Location = new System.Drawing.Point(278, 75);
            this.lDewPoint_Value.Name = "lDewPoint_Value";
            this.lDewPoint_Value.Size = new System.Drawing.Size(197, 17);
            this.lDewPoint_Value.TabIndex = 82;
            this.lDewPoint_Value.Text = "---------------------------";
            this.lDewPoint_Value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDewPoint
            // 
            this.lDewPoint.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDewPoint.AutoSize = true;
            this.lDewPoint.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDewPoint.Location = new System.Drawing.Point(123, 75);
            this.lDewPoint.Name = "lDewPoint";
            this.lDewPoint.Size = new System.Drawing.Size(89, 17);
            this.lDewPoint.TabIndex = 81;
            this.lDewPoint.Text = "Dew Point: ";
            this.lDewPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lTempValue
            // 
            this.lTempValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTempValue.AutoSize = true;
            this.lTempValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTempValue.Location = new System.Drawing.Point(278, 50);
            this.lTempValue.Name = "lTempValue";
            this.lTempValue.Size = new System.Drawing.Size(197, 17);
            this.lTempValue.TabIndex = 80;
            this.lTempValue.Text = "---------------------------";
            this.lTempValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lTemp
            // 
            this.lTemp.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTemp.AutoSize = true;
            this.lTemp.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTemp.Location = new System.Drawing.Point(123, 50);
            this.lTemp.Name = "lTemp";
            this.lTemp.Size = new System.Drawing.Size(56, 17);
            this.lTemp.TabIndex = 79;
            this.lTemp.Text = "Temp: ";
            this.lTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lURValue
            // 
            this.lURValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lURValue.AutoSize = true;
            this.lURValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lURValue.Location = new System.Drawing.Point(278, 24);
            this.lURValue.Name = "lURValue";
            this.lURValue.Size = new System.Drawing.Size(197, 17);
            this.lURValue.TabIndex = 78;
            this.lURValue.Text = "---------------------------";
            this.lURValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUR
            // 
            this.lUR.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUR.AutoSize = true;
            this.lUR.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUR.Location = new System.Drawing.Point(123, 24);
            this.lUR.Name = "lUR";
            this.lUR.Size = new System.Drawing.Size(39, 17);
            this.lUR.TabIndex = 77;
            this.lUR.Text = "UR: ";
            this.lUR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmUR
            // 
            this.lUmUR.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmUR.AutoSize = true;
            this.lUmUR.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmUR.Location = new System.Drawing.Point(500, 21);
            this.lUmUR.Name = "lUmUR";
            this.lUmUR.Size = new System.Drawing.Size(35, 17);
            this.lUmUR.TabIndex = 83;
            this.lUmUR.Text = "[%]";
            this.lUmUR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmTemp
            // 
            this.lUmTemp.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmTemp.AutoSize = true;
            this.lUmTemp.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmTemp.Location = new System.Drawing.Point(497, 50);
            this.lUmTemp.Name = "lUmTemp";
            this.lUmTemp.Size = new System.Drawing.Size(38, 17);
            this.lUmTemp.TabIndex = 84;
            this.lUmTemp.Text = "[°C]";
            this.lUmTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmDewPoint
            // 
            this.lUmDewPoint.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmDewPoint.AutoSize = true;
            this.lUmDewPoint.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmDewPoint.Location = new System.Drawing.Point(499, 74);
            this.lUmDewPoint.Name = "lUmDewPoint";
            this.lUmDewPoint.Size = new System.Drawing.Size(38, 17);
            this.lUmDewPoint.TabIndex = 85;
            this.lUmDewPoint.Text = "[°C]";
            this.lUmDewPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label1
            // 
            this.label1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(123, 180);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(414, 17);
            this.label1.TabIndex = 86;
            this.label1.Text = "----------------------------------------------------------";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lLoopType
            // 
            this.lLoopType.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lLoopType.AutoSize = true;
            this.lLoopType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLoopType.Location = new System.Drawing.Point(123, 210);
            this.lLoopType.Name = "lLoopType";
            this.lLoopType.Size = new System.Drawing.Size(92, 17);
            this.lLoopType.TabIndex = 87;
            this.lLoopType.Text = "Loop Type: ";
            this.lLoopType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lLoopTypeValue
            // 
            this.lLoopTypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lLoopTypeValue.AutoSize = true;
            this.lLoopTypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLoopTypeValue.Location = new System.Drawing.Point(278, 210);
            this.lLoopTypeValue.Name = "lLoopTypeValue";
            this.lLoopTypeValue.Size = new System.Drawing.Size(197, 17);
            this.lLoopTypeValue.TabIndex = 88;
            this.lLoopTypeValue.Text = "---------------------------";
            this.lLoopTypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lLoopScaled
            // 
            this.lLoopScaled.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lLoopScaled.AutoSize = true;
            this.lLoopScaled.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLoopScaled.Location = new System.Drawing.Point(123, 231);
            this.lLoopScaled.Name = "lLoopScaled";
            this.lLoopScaled.Size = new System.Drawing.Size(104, 17);
            this.lLoopScaled.TabIndex = 89;
            this.lLoopScaled.Text = "Loop Scaled: ";
            this.lLoopScaled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lLoopScaledValue
            // 
            this.lLoopScaledValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lLoopScaledValue.AutoSize = true;
            this.lLoopScaledValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lLoopScaledValue.Location = new System.Drawing.Point(278, 231);
            this.lLoopScaledValue.Name = "lLoopScaledValue";
            this.lLoopScaledValue.Size = new System.Drawing.Size(197, 17);
            this.lLoopScaledValue.TabIndex = 90;
            this.lLoopScaledValue.Text = "---------------------------";
            this.lLoopScaledValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // bStopPolling
            // 
            this.bStopPolling.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bStopPolling.BackColor = System.Drawing.SystemColors.Control;
            this.bStopPolling.Location = new System.Drawing.Point(118, 308);
            this.bStopPolling.Name = "bStopPolling";
            this.bStopPolling.Size = new System.Drawing.Size(135, 29);
            this.bStopPolling.TabIndex = 131;
            this.bStopPolling.Text = "Stop Polling";
            this.bStopPolling.UseVisualStyleBackColor = false;
            this.bStopPolling.Click += new System.EventHandler(this.bStopPolling_Click);
            // 
            // bReadRealTime
            // 
            this.bReadRealTime.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bReadRealTime.BackColor = System.Drawing.SystemColors.Control;
            this.bReadRealTime.Location = new System.Drawing.Point(288, 308);
            this.bReadRealTime.Name = "bReadRealTime";
            this.bReadRealTime.Size = new System.Drawing.Size(135, 29);
            this.bReadRealTime.TabIndex = 130;
            this.bReadRealTime.Text = "Read";
            this.bReadRealTime.UseVisualStyleBackColor = false;
            this.bReadRealTime.Click += new System.EventHandler(this.bReadRealTime_Click);
            // 
            // timerX
            // 
            this.timerX.Tick += new System.EventHandler(this.timerX_Tick);
            // 
            // lDI1Status
            // 
            this.lDI1Status.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDI1Status.AutoSize = true;
            this.lDI1Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDI1Status.Location = new System.Drawing.Point(123, 125);
            this.lDI1Status.Name = "lDI1Status";
            this.lDI1Status.Size = new System.Drawing.Size(96, 17);
            this.lDI1Status.TabIndex = 132;
            this.lDI1Status.Text = "DI1 Status: ";
            this.lDI1Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDI1StatusValue
            // 
            this.lDI1StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDI1StatusValue.AutoSize = true;
            this.lDI1StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDI1StatusValue.Location = new System.Drawing.Point(277, 125);
            this.lDI1StatusValue.Name = "lDI1StatusValue";
            this.lDI1StatusValue.Size = new System.Drawing.Size(197, 17);
            this.lDI1StatusValue.TabIndex = 133;
            this.lDI1StatusValue.Text = "---------------------------";
            this.lDI1StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDI2StatusValue
            // 
            this.lDI2StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDI2StatusValue.AutoSize = true;
            this.lDI2StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDI2StatusValue.Location = new System.Drawing.Point(277, 145);
            this.lDI2StatusValue.Name = "lDI2StatusValue";
            this.lDI2StatusValue.Size = new System.Drawing.Size(197, 17);
            this.lDI2StatusValue.TabIndex = 135;
            this.lDI2StatusValue.Text = "---------------------------";
            this.lDI2StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDI2Status
            // 
            this.lDI2Status.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDI2Status.AutoSize = true;
            this.lDI2Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDI2Status.Location = new System.Drawing.Point(123, 145);
            this.lDI2Status.Name = "lDI2Status";
            this.lDI2Status.Size = new System.Drawing.Size(96, 17);
            this.lDI2Status.TabIndex = 134;
            this.lDI2Status.Text = "DI2 Status: ";
            this.lDI2Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lbLoopScaledUM
            // 
            this.lbLoopScaledUM.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lbLoopScaledUM.AutoSize = true;
            this.lbLoopScaledUM.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lbLoopScaledUM.Location = new System.Drawing.Point(497, 229);
            this.lbLoopScaledUM.Name = "lbLoopScaledUM";
            this.lbLoopScaledUM.Size = new System.Drawing.Size(43, 17);
            this.lbLoopScaledUM.TabIndex = 136;
            this.lbLoopScaledUM.Text = "[mA]";
            this.lbLoopScaledUM.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lInput
            // 
            this.lInput.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lInput.AutoSize = true;
            this.lInput.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lInput.Location = new System.Drawing.Point(12, 86);
            this.lInput.Name = "lInput";
            this.lInput.Size = new System.Drawing.Size(61, 18);
            this.lInput.TabIndex = 137;
            this.lInput.Text = "INPUT";
            this.lInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lOutput
            // 
            this.lOutput.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lOutput.AutoSize = true;
            this.lOutput.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lOutput.Location = new System.Drawing.Point(12, 217);
            this.lOutput.Name = "lOutput";
            this.lOutput.Size = new System.Drawing.Size(76, 18);
            this.lOutput.TabIndex = 138;
            this.lOutput.Text = "OUTPUT";
            this.lOutput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // uc_RealTime_LoopEn1_LoRa
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lOutput);
            this.Controls.Add(this.lInput);
            this.Controls.Add(this.lbLoopScaledUM);
            this.Controls.Add(this.lDI2StatusValue);
            this.Controls.Add(this.lDI2Status);
            this.Controls.Add(this.lDI1StatusValue);
            this.Controls.Add(this.lDI1Status);
            this.Controls.Add(this.bStopPolling);
            this.Controls.Add(this.bReadRealTime);
            this.Controls.Add(this.lLoopScaledValue);
            this.Controls.Add(this.lLoopScaled);
            this.Controls.Add(this.lLoopTypeValue);
            this.Controls.Add(this.lLoopType);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lUmDewPoint);
            this.Controls.Add(this.lUmTemp);
            this.Controls.Add(this.lUmUR);
            this.Controls.Add(this.lDewPoint_Value);
            this.Controls.Add(this.lDewPoint);
            this.Controls.Add(this.lTempValue);
            this.Controls.Add(this.lTemp);
            this.Controls.Add(this.lURValue);
            this.Controls.Add(this.lUR);
            this.Name = "uc_RealTime_LoopEn1_LoRa";
            this.Size = new System.Drawing.Size(639, 343);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
