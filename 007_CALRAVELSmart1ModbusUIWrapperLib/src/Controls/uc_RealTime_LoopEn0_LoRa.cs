/*
 * Displays a fixed panel of labels for UR, temperature, dew point, two DI statuses and two DO
 * types and statuses, each value label starting as a dashed placeholder. Its two buttons and its
 * timer hold no logic and forward to the fLoRaWAN form given to the constructor.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
	public class uc_RealTime_LoopEn0_LoRa : UserControl
	{
		/// <summary>
		/// Owning form that receives every button and timer event; it is not null-checked, so a
		/// null argument fails on the first click or tick.
		/// </summary>
		private fLoRaWAN thisformInvoke;

		private IContainer components;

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

		internal Label lDo1Type;

		internal Label lDo1TypeValue;

		internal Label lDo1Status;

		internal Label lDo1StatusValue;

		internal Label lDo2Type;

		internal Label lDo2TypeValue;

		internal Label lDo2Status;

		internal Label lDo2StatusValue;

		internal Button bStopPolling;

		internal Button bReadRealTime;

		/// <summary>
		/// Public, so code outside the control can start or stop it; nothing here enables it.
		/// </summary>
		public Timer timerX;

		internal Label lDI1Status;

		internal Label lDI1StatusValue;

		internal Label lDI2StatusValue;

		internal Label lDI2Status;

		internal Label lInput;

		internal Label lOutput;

		public uc_RealTime_LoopEn0_LoRa(fLoRaWAN formInvoke)
		{
			thisformInvoke = formInvoke;
			InitializeComponent();
			// Set after InitializeComponent, because timerX is only created there.
			timerX.Interval = 60000; // 60 secondi
		}

		private void bReadRealTime_Click(object sender, EventArgs e)
		{
			// This string tells the form's shared read handler which control made the request.
			thisformInvoke.BReadRealTimeClick("ucRealTime_Lora_LoopEnabled0");
		}

		private void timerX_Tick(object sender, EventArgs e)
		{
			thisformInvoke.ResetTimerX_ActionTime();
		}

		private void bStopPolling_Click(object sender, EventArgs e)
		{
			thisformInvoke.bStopPollingClick();
		}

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
			lDewPoint_Value = new System.Windows.Forms.Label();
			lDewPoint = new System.Windows.Forms.Label();
			lTempValue = new System.Windows.Forms.Label();
			lTemp = new System.Windows.Forms.Label();
			lURValue = new System.Windows.Forms.Label();
			lUR = new System.Windows.Forms.Label();
			lUmUR = new System.Windows.Forms.Label();
			lUmTemp = new System.Windows.Forms.Label();
			lUmDewPoint = new System.Windows.Forms.Label();
			label1 = new System.Windows.Forms.Label();
			lDo1Type = new System.Windows.Forms.Label();
			lDo1TypeValue = new System.Windows.Forms.Label();
			lDo1Status = new System.Windows.Forms.Label();
			lDo1StatusValue = new System.Windows.Forms.Label();
			lDo2Type = new System.Windows.Forms.Label();
			lDo2TypeValue = new System.Windows.Forms.Label();
			lDo2Status = new System.Windows.Forms.Label();
			lDo2StatusValue = new System.Windows.Forms.Label();
			bStopPolling = new System.Windows.Forms.Button();
			bReadRealTime = new System.Windows.Forms.Button();
			timerX = new System.Windows.Forms.Timer(components);
			lDI1Status = new System.Windows.Forms.Label();
			lDI1StatusValue = new System.Windows.Forms.Label();
			lDI2StatusValue = new System.Windows.Forms.Label();
			lDI2Status = new System.Windows.Forms.Label();
			lInput = new System.Windows.Forms.Label();
			lOutput = new System.Windows.Forms.Label();
			SuspendLayout();
			// 
			// lDewPoint_Value
			// 
			lDewPoint_Value.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDewPoint_Value.AutoSize = true;
			lDewPoint_Value.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDewPoint_Value.Location = new System.Drawing.Point(269, 71);
			lDewPoint_Value.Name = "lDewPoint_Value";
			lDewPoint_Value.Size = new System.Drawing.Size(197, 17);
			lDewPoint_Value.TabIndex = 82;
			lDewPoint_Value.Text = "---------------------------";
			lDewPoint_Value.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDewPoint
			// 
			lDewPoint.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDewPoint.AutoSize = true;
			lDewPoint.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDewPoint.Location = new System.Drawing.Point(114, 71);
			lDewPoint.Name = "lDewPoint";
			lDewPoint.Size = new System.Drawing.Size(89, 17);
			lDewPoint.TabIndex = 81;
			lDewPoint.Text = "Dew Point: ";
			lDewPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lTempValue
			// 
			lTempValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lTempValue.AutoSize = true;
			lTempValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lTempValue.Location = new System.Drawing.Point(269, 46);
			lTempValue.Name = "lTempValue";
			lTempValue.Size = new System.Drawing.Size(197, 17);
			lTempValue.TabIndex = 80;
			lTempValue.Text = "---------------------------";
			lTempValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lTemp
			// 
			lTemp.Anchor = System.Windows.Forms.AnchorStyles.None;
			lTemp.AutoSize = true;
			lTemp.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lTemp.Location = new System.Drawing.Point(114, 46);
			lTemp.Name = "lTemp";
			lTemp.Size = new System.Drawing.Size(56, 17);
			lTemp.TabIndex = 79;
			lTemp.Text = "Temp: ";
			lTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lURValue
			// 
			lURValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lURValue.AutoSize = true;
			lURValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lURValue.Location = new System.Drawing.Point(269, 20);
			lURValue.Name = "lURValue";
			lURValue.Size = new System.Drawing.Size(197, 17);
			lURValue.TabIndex = 78;
			lURValue.Text = "---------------------------";
			lURValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lUR
			// 
			lUR.Anchor = System.Windows.Forms.AnchorStyles.None;
			lUR.AutoSize = true;
			lUR.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lUR.Location = new System.Drawing.Point(114, 20);
			lUR.Name = "lUR";
			lUR.Size = new System.Drawing.Size(39, 17);
			lUR.TabIndex = 77;
			lUR.Text = "UR: ";
			lUR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lUmUR
			// 
			lUmUR.Anchor = System.Windows.Forms.AnchorStyles.None;
			lUmUR.AutoSize = true;
			lUmUR.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lUmUR.Location = new System.Drawing.Point(491, 17);
			lUmUR.Name = "lUmUR";
			lUmUR.Size = new System.Drawing.Size(35, 17);
			lUmUR.TabIndex = 83;
			lUmUR.Text = "[%]";
			lUmUR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lUmTemp
			// 
			lUmTemp.Anchor = System.Windows.Forms.AnchorStyles.None;
			lUmTemp.AutoSize = true;
			lUmTemp.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lUmTemp.Location = new System.Drawing.Point(491, 43);
			lUmTemp.Name = "lUmTemp";
			lUmTemp.Size = new System.Drawing.Size(38, 17);
			lUmTemp.TabIndex = 84;
			lUmTemp.Text = "[°C]";
			lUmTemp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lUmDewPoint
			// 
			lUmDewPoint.Anchor = System.Windows.Forms.AnchorStyles.None;
			lUmDewPoint.AutoSize = true;
			lUmDewPoint.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lUmDewPoint.Location = new System.Drawing.Point(490, 70);
			lUmDewPoint.Name = "lUmDewPoint";
			lUmDewPoint.Size = new System.Drawing.Size(38, 17);
			lUmDewPoint.TabIndex = 85;
			lUmDewPoint.Text = "[°C]";
			lUmDewPoint.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label1
			// 
			label1.Anchor = System.Windows.Forms.AnchorStyles.None;
			label1.AutoSize = true;
			label1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			label1.Location = new System.Drawing.Point(114, 152);
			label1.Name = "label1";
			label1.Size = new System.Drawing.Size(414, 17);
			label1.TabIndex = 86;
			label1.Text = "----------------------------------------------------------";
			label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo1Type
			// 
			lDo1Type.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo1Type.AutoSize = true;
			lDo1Type.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo1Type.Location = new System.Drawing.Point(114, 186);
			lDo1Type.Name = "lDo1Type";
			lDo1Type.Size = new System.Drawing.Size(88, 17);
			lDo1Type.TabIndex = 87;
			lDo1Type.Text = "DO1 Type: ";
			lDo1Type.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo1TypeValue
			// 
			lDo1TypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo1TypeValue.AutoSize = true;
			lDo1TypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo1TypeValue.Location = new System.Drawing.Point(269, 186);
			lDo1TypeValue.Name = "lDo1TypeValue";
			lDo1TypeValue.Size = new System.Drawing.Size(197, 17);
			lDo1TypeValue.TabIndex = 88;
			lDo1TypeValue.Text = "---------------------------";
			lDo1TypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo1Status
			// 
			lDo1Status.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo1Status.AutoSize = true;
			lDo1Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo1Status.Location = new System.Drawing.Point(114, 210);
			lDo1Status.Name = "lDo1Status";
			lDo1Status.Size = new System.Drawing.Size(102, 17);
			lDo1Status.TabIndex = 89;
			lDo1Status.Text = "DO1 Status: ";
			lDo1Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo1StatusValue
			// 
			lDo1StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo1StatusValue.AutoSize = true;
			lDo1StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo1StatusValue.Location = new System.Drawing.Point(269, 210);
			lDo1StatusValue.Name = "lDo1StatusValue";
			lDo1StatusValue.Size = new System.Drawing.Size(197, 17);
			lDo1StatusValue.TabIndex = 90;
			lDo1StatusValue.Text = "---------------------------";
			lDo1StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo2Type
			// 
			lDo2Type.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo2Type.AutoSize = true;
			lDo2Type.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo2Type.Location = new System.Drawing.Point(114, 246);
			lDo2Type.Name = "lDo2Type";
			lDo2Type.Size = new System.Drawing.Size(88, 17);
			lDo2Type.TabIndex = 92;
			lDo2Type.Text = "DO2 Type: ";
			lDo2Type.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo2TypeValue
			// 
			lDo2TypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo2TypeValue.AutoSize = true;
			lDo2TypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo2TypeValue.Location = new System.Drawing.Point(269, 246);
			lDo2TypeValue.Name = "lDo2TypeValue";
			lDo2TypeValue.Size = new System.Drawing.Size(197, 17);
			lDo2TypeValue.TabIndex = 93;
			lDo2TypeValue.Text = "---------------------------";
			lDo2TypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo2Status
			// 
			lDo2Status.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo2Status.AutoSize = true;
			lDo2Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo2Status.Location = new System.Drawing.Point(114, 269);
			lDo2Status.Name = "lDo2Status";
			lDo2Status.Size = new System.Drawing.Size(102, 17);
			lDo2Status.TabIndex = 94;
			lDo2Status.Text = "DO2 Status: ";
			lDo2Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDo2StatusValue
			// 
			lDo2StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDo2StatusValue.AutoSize = true;
			lDo2StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDo2StatusValue.Location = new System.Drawing.Point(269, 269);
			lDo2StatusValue.Name = "lDo2StatusValue";
			lDo2StatusValue.Size = new System.Drawing.Size(197, 17);
			lDo2StatusValue.TabIndex = 95;
			lDo2StatusValue.Text = "---------------------------";
			lDo2StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// bStopPolling
			// 
			bStopPolling.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			bStopPolling.BackColor = System.Drawing.SystemColors.Control;
			bStopPolling.Location = new System.Drawing.Point(118, 308);
			bStopPolling.Name = "bStopPolling";
			bStopPolling.Size = new System.Drawing.Size(135, 29);
			bStopPolling.TabIndex = 131;
			bStopPolling.Text = "Stop Polling";
			bStopPolling.UseVisualStyleBackColor = false;
			bStopPolling.Click += new System.EventHandler(bStopPolling_Click);
			// 
			// bReadRealTime
			// 
			bReadRealTime.Anchor = (System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right);
			bReadRealTime.BackColor = System.Drawing.SystemColors.Control;
			bReadRealTime.Location = new System.Drawing.Point(288, 308);
			bReadRealTime.Name = "bReadRealTime";
			bReadRealTime.Size = new System.Drawing.Size(135, 29);
			bReadRealTime.TabIndex = 130;
			bReadRealTime.Text = "Read";
			bReadRealTime.UseVisualStyleBackColor = false;
			bReadRealTime.Click += new System.EventHandler(bReadRealTime_Click);
			// 
			// timerX
			// 
			timerX.Tick += new System.EventHandler(timerX_Tick);
			// 
			// lDI1Status
			// 
			lDI1Status.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDI1Status.AutoSize = true;
			lDI1Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDI1Status.Location = new System.Drawing.Point(114, 107);
			lDI1Status.Name = "lDI1Status";
			lDI1Status.Size = new System.Drawing.Size(96, 17);
			lDI1Status.TabIndex = 132;
			lDI1Status.Text = "DI1 Status: ";
			lDI1Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDI1StatusValue
			// 
			lDI1StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDI1StatusValue.AutoSize = true;
			lDI1StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDI1StatusValue.Location = new System.Drawing.Point(268, 107);
			lDI1StatusValue.Name = "lDI1StatusValue";
			lDI1StatusValue.Size = new System.Drawing.Size(197, 17);
			lDI1StatusValue.TabIndex = 133;
			lDI1StatusValue.Text = "---------------------------";
			lDI1StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDI2StatusValue
			// 
			lDI2StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDI2StatusValue.AutoSize = true;
			lDI2StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDI2StatusValue.Location = new System.Drawing.Point(268, 127);
			lDI2StatusValue.Name = "lDI2StatusValue";
			lDI2StatusValue.Size = new System.Drawing.Size(197, 17);
			lDI2StatusValue.TabIndex = 135;
			lDI2StatusValue.Text = "---------------------------";
			lDI2StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lDI2Status
			// 
			lDI2Status.Anchor = System.Windows.Forms.AnchorStyles.None;
			lDI2Status.AutoSize = true;
			lDI2Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, 0);
			lDI2Status.Location = new System.Drawing.Point(114, 127);
			lDI2Status.Name = "lDI2Status";
			lDI2Status.Size = new System.Drawing.Size(96, 17);
			lDI2Status.TabIndex = 134;
			lDI2Status.Text = "DI2 Status: ";
			lDI2Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lInput
			// 
			lInput.Anchor = System.Windows.Forms.AnchorStyles.None;
			lInput.AutoSize = true;
			lInput.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			lInput.Location = new System.Drawing.Point(17, 81);
			lInput.Name = "lInput";
			lInput.Size = new System.Drawing.Size(61, 18);
			lInput.TabIndex = 136;
			lInput.Text = "INPUT";
			lInput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// lOutput
			// 
			lOutput.Anchor = System.Windows.Forms.AnchorStyles.None;
			lOutput.AutoSize = true;
			lOutput.Font = new System.Drawing.Font("Verdana", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
			lOutput.Location = new System.Drawing.Point(17, 220);
			lOutput.Name = "lOutput";
			lOutput.Size = new System.Drawing.Size(76, 18);
			lOutput.TabIndex = 137;
			lOutput.Text = "OUTPUT";
			lOutput.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// uc_RealTime_LoopEn0_LoRa
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(lOutput);
			Controls.Add(lInput);
			Controls.Add(lDI2StatusValue);
			Controls.Add(lDI2Status);
			Controls.Add(lDI1StatusValue);
			Controls.Add(lDI1Status);
			Controls.Add(bStopPolling);
			Controls.Add(bReadRealTime);
			Controls.Add(lDo2StatusValue);
			Controls.Add(lDo2Status);
			Controls.Add(lDo2TypeValue);
			Controls.Add(lDo2Type);
			Controls.Add(lDo1StatusValue);
			Controls.Add(lDo1Status);
			Controls.Add(lDo1TypeValue);
			Controls.Add(lDo1Type);
			Controls.Add(label1);
			Controls.Add(lUmDewPoint);
			Controls.Add(lUmTemp);
			Controls.Add(lUmUR);
			Controls.Add(lDewPoint_Value);
			Controls.Add(lDewPoint);
			Controls.Add(lTempValue);
			Controls.Add(lTemp);
			Controls.Add(lURValue);
			Controls.Add(lUR);
			Name = "uc_RealTime_LoopEn0_LoRa";
			Size = new System.Drawing.Size(639, 343);
			ResumeLayout(false);
			PerformLayout();

		}
	}
}
