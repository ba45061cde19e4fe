namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucGeneric_RealTime
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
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
            this.lDewPoint_Value = new System.Windows.Forms.Label();
            this.lDewPoint = new System.Windows.Forms.Label();
            this.lTempValue = new System.Windows.Forms.Label();
            this.lTemp = new System.Windows.Forms.Label();
            this.lURValue = new System.Windows.Forms.Label();
            this.lUR = new System.Windows.Forms.Label();
            this.lSensorTypeValue = new System.Windows.Forms.Label();
            this.lSensorType = new System.Windows.Forms.Label();
            this.lUmUR = new System.Windows.Forms.Label();
            this.lUmTemp = new System.Windows.Forms.Label();
            this.lUmDewPoint = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lDo1Type = new System.Windows.Forms.Label();
            this.lDo1TypeValue = new System.Windows.Forms.Label();
            this.lDo1Status = new System.Windows.Forms.Label();
            this.lDo1StatusValue = new System.Windows.Forms.Label();
            this.lUmLoop1Scaled = new System.Windows.Forms.Label();
            this.lDo2Type = new System.Windows.Forms.Label();
            this.lDo2TypeValue = new System.Windows.Forms.Label();
            this.lDo2Status = new System.Windows.Forms.Label();
            this.lDo2StatusValue = new System.Windows.Forms.Label();
            this.lUmLoop2Scaled = new System.Windows.Forms.Label();
            this.bStopPolling = new System.Windows.Forms.Button();
            this.bReadRealTime = new System.Windows.Forms.Button();
            this.timerX = new System.Windows.Forms.Timer(this.components);
            this.SuspendLayout();
            // 
            // lDewPoint_Value
            // 
            this.lDewPoint_Value.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDewPoint_Value.AutoSize = true;
            this.lDewPoint_Value.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDewPoint_Value.Location = new System.Drawing.Point(227, 104);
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
            this.lDewPoint.Location = new System.Drawing.Point(72, 104);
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
            this.lTempValue.Location = new System.Drawing.Point(227, 72);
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
            this.lTemp.Location = new System.Drawing.Point(72, 72);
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
            this.lURValue.Location = new System.Drawing.Point(227, 42);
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
            this.lUR.Location = new System.Drawing.Point(72, 42);
            this.lUR.Name = "lUR";
            this.lUR.Size = new System.Drawing.Size(39, 17);
            this.lUR.TabIndex = 77;
            this.lUR.Text = "UR: ";
            this.lUR.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lSensorTypeValue
            // 
            this.lSensorTypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lSensorTypeValue.AutoSize = true;
            this.lSensorTypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lSensorTypeValue.Location = new System.Drawing.Point(227, 9);
            this.lSensorTypeValue.Name = "lSensorTypeValue";
            this.lSensorTypeValue.Size = new System.Drawing.Size(197, 17);
            this.lSensorTypeValue.TabIndex = 76;
            this.lSensorTypeValue.Text = "---------------------------";
            this.lSensorTypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lSensorType
            // 
            this.lSensorType.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lSensorType.AutoSize = true;
            this.lSensorType.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lSensorType.Location = new System.Drawing.Point(72, 9);
            this.lSensorType.Name = "lSensorType";
            this.lSensorType.Size = new System.Drawing.Size(107, 17);
            this.lSensorType.TabIndex = 75;
            this.lSensorType.Text = "Sensor Type: ";
            this.lSensorType.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmUR
            // 
            this.lUmUR.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmUR.AutoSize = true;
            this.lUmUR.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmUR.Location = new System.Drawing.Point(449, 39);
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
            this.lUmTemp.Location = new System.Drawing.Point(449, 69);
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
            this.lUmDewPoint.Location = new System.Drawing.Point(448, 103);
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
            this.label1.Location = new System.Drawing.Point(72, 138);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(414, 17);
            this.label1.TabIndex = 86;
            this.label1.Text = "----------------------------------------------------------";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo1Type
            // 
            this.lDo1Type.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo1Type.AutoSize = true;
            this.lDo1Type.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo1Type.Location = new System.Drawing.Point(72, 164);
            this.lDo1Type.Name = "lDo1Type";
            this.lDo1Type.Size = new System.Drawing.Size(88, 17);
            this.lDo1Type.TabIndex = 87;
            this.lDo1Type.Text = "DO1 Type: ";
            this.lDo1Type.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo1TypeValue
            // 
            this.lDo1TypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo1TypeValue.AutoSize = true;
            this.lDo1TypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo1TypeValue.Location = new System.Drawing.Point(227, 164);
            this.lDo1TypeValue.Name = "lDo1TypeValue";
            this.lDo1TypeValue.Size = new System.Drawing.Size(197, 17);
            this.lDo1TypeValue.TabIndex = 88;
            this.lDo1TypeValue.Text = "---------------------------";
            this.lDo1TypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo1Status
            // 
            this.lDo1Status.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo1Status.AutoSize = true;
            this.lDo1Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo1Status.Location = new System.Drawing.Point(72, 198);
            this.lDo1Status.Name = "lDo1Status";
            this.lDo1Status.Size = new System.Drawing.Size(102, 17);
            this.lDo1Status.TabIndex = 89;
            this.lDo1Status.Text = "DO1 Status: ";
            this.lDo1Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo1StatusValue
            // 
            this.lDo1StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo1StatusValue.AutoSize = true;
            this.lDo1StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo1StatusValue.Location = new System.Drawing.Point(227, 198);
            this.lDo1StatusValue.Name = "lDo1StatusValue";
            this.lDo1StatusValue.Size = new System.Drawing.Size(197, 17);
            this.lDo1StatusValue.TabIndex = 90;
            this.lDo1StatusValue.Text = "---------------------------";
            this.lDo1StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmLoop1Scaled
            // 
            this.lUmLoop1Scaled.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmLoop1Scaled.AutoSize = true;
            this.lUmLoop1Scaled.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmLoop1Scaled.Location = new System.Drawing.Point(444, 196);
            this.lUmLoop1Scaled.Name = "lUmLoop1Scaled";
            this.lUmLoop1Scaled.Size = new System.Drawing.Size(43, 17);
            this.lUmLoop1Scaled.TabIndex = 91;
            this.lUmLoop1Scaled.Text = "[mA]";
            this.lUmLoop1Scaled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lUmLoop1Scaled.Visible = false;
            // 
            // lDo2Type
            // 
            this.lDo2Type.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo2Type.AutoSize = true;
            this.lDo2Type.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo2Type.Location = new System.Drawing.Point(72, 234);
            this.lDo2Type.Name = "lDo2Type";
            this.lDo2Type.Size = new System.Drawing.Size(88, 17);
            this.lDo2Type.TabIndex = 92;
            this.lDo2Type.Text = "DO2 Type: ";
            this.lDo2Type.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo2TypeValue
            // 
            this.lDo2TypeValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo2TypeValue.AutoSize = true;
            this.lDo2TypeValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo2TypeValue.Location = new System.Drawing.Point(227, 234);
            this.lDo2TypeValue.Name = "lDo2TypeValue";
            this.lDo2TypeValue.Size = new System.Drawing.Size(197, 17);
            this.lDo2TypeValue.TabIndex = 93;
            this.lDo2TypeValue.Text = "---------------------------";
            this.lDo2TypeValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo2Status
            // 
            this.lDo2Status.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo2Status.AutoSize = true;
            this.lDo2Status.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo2Status.Location = new System.Drawing.Point(72, 271);
            this.lDo2Status.Name = "lDo2Status";
            this.lDo2Status.Size = new System.Drawing.Size(102, 17);
            this.lDo2Status.TabIndex = 94;
            this.lDo2Status.Text = "DO2 Status: ";
            this.lDo2Status.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lDo2StatusValue
            // 
            this.lDo2StatusValue.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lDo2StatusValue.AutoSize = true;
            this.lDo2StatusValue.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lDo2StatusValue.Location = new System.Drawing.Point(227, 271);
            this.lDo2StatusValue.Name = "lDo2StatusValue";
            this.lDo2StatusValue.Size = new System.Drawing.Size(197, 17);
            this.lDo2StatusValue.TabIndex = 95;
            this.lDo2StatusValue.Text = "---------------------------";
            this.lDo2StatusValue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lUmLoop2Scaled
            // 
            this.lUmLoop2Scaled.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lUmLoop2Scaled.AutoSize = true;
            this.lUmLoop2Scaled.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lUmLoop2Scaled.Location = new System.Drawing.Point(446, 269);
            this.lUmLoop2Scaled.Name = "lUmLoop2Scaled";
            this.lUmLoop2Scaled.Size = new System.Drawing.Size(43, 17);
            this.lUmLoop2Scaled.TabIndex = 96;
            this.lUmLoop2Scaled.Text = "[mA]";
            this.lUmLoop2Scaled.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.lUmLoop2Scaled.Visible = false;
            // 
            // bStopPolling
            // 
            this.bStopPolling.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bStopPolling.BackColor = System.Drawing.SystemColors.Control;
            this.bStopPolling.Location = new System.Drawing.Point(118, 301);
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
            this.bReadRealTime.Location = new System.Drawing.Point(288, 301);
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
            // ucGeneric_RealTime
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.bStopPolling);
            this.Controls.Add(this.bReadRealTime);
            this.Controls.Add(this.lUmLoop2Scaled);
            this.Controls.Add(this.lDo2StatusValue);
            this.Controls.Add(this.lDo2Status);
            this.Controls.Add(this.lDo2TypeValue);
            this.Controls.Add(this.lDo2Type);
            this.Controls.Add(this.lUmLoop1Scaled);
            this.Controls.Add(this.lDo1StatusValue);
            this.Controls.Add(this.lDo1Status);
            this.Controls.Add(this.lDo1TypeValue);
            this.Controls.Add(this.lDo1Type);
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
            this.Controls.Add(this.lSensorTypeValue);
            this.Controls.Add(this.lSensorType);
            this.Name = "ucGeneric_RealTime";
            this.Size = new System.Drawing.Size(639, 343);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.Label lDewPoint_Value;
        internal System.Windows.Forms.Label lDewPoint;
        internal System.Windows.Forms.Label lTempValue;
        internal System.Windows.Forms.Label lTemp;
        internal System.Windows.Forms.Label lURValue;
        internal System.Windows.Forms.Label lUR;
        internal System.Windows.Forms.Label lSensorTypeValue;
        internal System.Windows.Forms.Label lSensorType;
        internal System.Windows.Forms.Label lUmUR;
        internal System.Windows.Forms.Label lUmTemp;
        internal System.Windows.Forms.Label lUmDewPoint;
        internal System.Windows.Forms.Label label1;
        internal System.Windows.Forms.Label lDo1Type;
        internal System.Windows.Forms.Label lDo1TypeValue;
        internal System.Windows.Forms.Label lDo1Status;
        internal System.Windows.Forms.Label lDo1StatusValue;
        internal System.Windows.Forms.Label lUmLoop1Scaled;
        internal System.Windows.Forms.Label lDo2Type;
        internal System.Windows.Forms.Label lDo2TypeValue;
        internal System.Windows.Forms.Label lDo2Status;
        internal System.Windows.Forms.Label lDo2StatusValue;
        internal System.Windows.Forms.Label lUmLoop2Scaled;
        internal System.Windows.Forms.Button bStopPolling;
        internal System.Windows.Forms.Button bReadRealTime;
        public System.Windows.Forms.Timer timerX;
    }
}
