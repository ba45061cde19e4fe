namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucSetupOutput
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
            this.splitContainerOutput1 = new System.Windows.Forms.SplitContainer();
            this.groupBoxOutput1 = new System.Windows.Forms.GroupBox();
            this.lToolTip2 = new System.Windows.Forms.Label();
            this.lToolTip1 = new System.Windows.Forms.Label();
            this.nuUpDownHysteresis_Output1 = new System.Windows.Forms.NumericUpDown();
            this.lHysteresis_Output1 = new System.Windows.Forms.Label();
            this.nuUpDownThreshold_Output1 = new System.Windows.Forms.NumericUpDown();
            this.lThreshold_Output1 = new System.Windows.Forms.Label();
            this.cbTypeOutput1 = new System.Windows.Forms.ComboBox();
            this.bSetOutput1 = new System.Windows.Forms.Button();
            this.lTypeLoop1 = new System.Windows.Forms.Label();
            this.splitContainerLoop2 = new System.Windows.Forms.SplitContainer();
            this.groupBoxOutput2 = new System.Windows.Forms.GroupBox();
            this.lToolTip4 = new System.Windows.Forms.Label();
            this.lToolTip3 = new System.Windows.Forms.Label();
            this.nuUpDownHysteresis_Output2 = new System.Windows.Forms.NumericUpDown();
            this.l20mA_Loop2 = new System.Windows.Forms.Label();
            this.nuUpDownThreshold_Output2 = new System.Windows.Forms.NumericUpDown();
            this.lThreshold_Output2 = new System.Windows.Forms.Label();
            this.cbTypeOutput2 = new System.Windows.Forms.ComboBox();
            this.bSetOutput2 = new System.Windows.Forms.Button();
            this.lTypeLoop2 = new System.Windows.Forms.Label();
            this.toolTipX = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerOutput1)).BeginInit();
            this.splitContainerOutput1.Panel1.SuspendLayout();
            this.splitContainerOutput1.SuspendLayout();
            this.groupBoxOutput1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownHysteresis_Output1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownThreshold_Output1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerLoop2)).BeginInit();
            this.splitContainerLoop2.Panel1.SuspendLayout();
            this.splitContainerLoop2.SuspendLayout();
            this.groupBoxOutput2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownHysteresis_Output2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownThreshold_Output2)).BeginInit();
            this.SuspendLayout();
            // 
            // splitContainerOutput1
            // 
            this.splitContainerOutput1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainerOutput1.Location = new System.Drawing.Point(74, 3);
            this.splitContainerOutput1.Name = "splitContainerOutput1";
            this.splitContainerOutput1.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerOutput1.Panel1
            // 
            this.splitContainerOutput1.Panel1.Controls.Add(this.groupBoxOutput1);
            // 
            // splitContainerOutput1.Panel2Collapsed
            // 
            this.splitContainerOutput1.Panel2Collapsed = true;
            this.splitContainerOutput1.Size = new System.Drawing.Size(478, 167);
            this.splitContainerOutput1.SplitterDistance = 71;
            this.splitContainerOutput1.TabIndex = 133;
            // 
            // groupBoxOutput1
            // 
            this.groupBoxOutput1.Controls.Add(this.lToolTip2);
            this.groupBoxOutput1.Controls.Add(this.lToolTip1);
            this.groupBoxOutput1.Controls.Add(this.nuUpDownHysteresis_Output1);
            this.groupBoxOutput1.Controls.Add(this.lHysteresis_Output1);
            this.groupBoxOutput1.Controls.Add(this.nuUpDownThreshold_Output1);
            this.groupBoxOutput1.Controls.Add(this.lThreshold_Output1);
            this.groupBoxOutput1.Controls.Add(this.cbTypeOutput1);
            this.groupBoxOutput1.Controls.Add(this.bSetOutput1);
            this.groupBoxOutput1.Controls.Add(this.lTypeLoop1);
            this.groupBoxOutput1.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxOutput1.Location = new System.Drawing.Point(3, 6);
            this.groupBoxOutput1.Name = "groupBoxOutput1";
            this.groupBoxOutput1.Size = new System.Drawing.Size(467, 155);
            this.groupBoxOutput1.TabIndex = 133;
            this.groupBoxOutput1.TabStop = false;
            this.groupBoxOutput1.Text = "Output 1";
            // 
            // lToolTip2
            // 
            this.lToolTip2.AutoSize = true;
            this.lToolTip2.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip2.Location = new System.Drawing.Point(228, 105);
            this.lToolTip2.Name = "lToolTip2";
            this.lToolTip2.Size = new System.Drawing.Size(18, 20);
            this.lToolTip2.TabIndex = 143;
            this.lToolTip2.Text = "?";
            this.lToolTip2.MouseHover += new System.EventHandler(this.lToolTip2_MouseHover);
            // 
            // lToolTip1
            // 
            this.lToolTip1.AutoSize = true;
            this.lToolTip1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip1.Location = new System.Drawing.Point(228, 67);
            this.lToolTip1.Name = "lToolTip1";
            this.lToolTip1.Size = new System.Drawing.Size(18, 20);
            this.lToolTip1.TabIndex = 142;
            this.lToolTip1.Text = "?";
            this.lToolTip1.MouseHover += new System.EventHandler(this.lToolTip1_MouseHover);
            // 
            // nuUpDownHysteresis_Output1
            // 
            this.nuUpDownHysteresis_Output1.DecimalPlaces = 1;
            this.nuUpDownHysteresis_Output1.Location = new System.Drawing.Point(125, 105);
            this.nuUpDownHysteresis_Output1.Maximum = new decimal(new int[] {
            200,
            0,
            0,
            0});
            this.nuUpDownHysteresis_Output1.Minimum = new decimal(new int[] {
            200,
            0,
            0,
            -2147483648});
            this.nuUpDownHysteresis_Output1.Name = "nuUpDownHysteresis_Output1";
            this.nuUpDownHysteresis_Output1.Size = new System.Drawing.Size(90, 22);
            this.nuUpDownHysteresis_Output1.TabIndex = 2;
            this.nuUpDownHysteresis_Output1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.nuUpDownHysteresis_Output1_KeyPress);
            // 
            // lHysteresis_Output1
            // 
            this.lHysteresis_Output1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lHysteresis_Output1.AutoSize = true;
            this.lHysteresis_Output1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lHysteresis_Output1.Location = new System.Drawing.Point(18, 107);
            this.lHysteresis_Output1.Name = "lHysteresis_Output1";
            this.lHysteresis_Output1.Size = new System.Drawing.Size(92, 17);
            this.lHysteresis_Output1.TabIndex = 137;
            this.lHysteresis_Output1.Text = "Hysteresis: ";
            this.lHysteresis_Output1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nuUpDownThreshold_Output1
            // 
            this.nuUpDownThreshold_Output1.DecimalPlaces = 1;
            this.nuUpDownThreshold_Output1.Location = new System.Drawing.Point(125, 67);
            this.nuUpDownThreshold_Output1.Maximum = new decimal(new int[] {
            200,
            0,
            0,
            0});
            this.nuUpDownThreshold_Output1.Minimum = new decimal(new int[] {
            200,
            0,
            0,
            -2147483648});
            this.nuUpDownThreshold_Output1.Name = "nuUpDownThreshold_Output1";
            this.nuUpDownThreshold_Output1.Size = new System.Drawing.Size(90, 22);
            this.nuUpDownThreshold_Output1.TabIndex = 1;
            this.nuUpDownThreshold_Output1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.nuUpDownThreshold_Output1_KeyPress);
            // 
            // lThreshold_Output1
            // 
            this.lThreshold_Output1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lThreshold_Output1.AutoSize = true;
            this.lThreshold_Output1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lThreshold_Output1.Location = new System.Drawing.Point(18, 69);
            this.lThreshold_Output1.Name = "lThreshold_Output1";
            this.lThreshold_Output1.Size = new System.Drawing.Size(89, 17);
            this.lThreshold_Output1.TabIndex = 134;
            this.lThreshold_Output1.Text = "Threshold: ";
            this.lThreshold_Output1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbTypeOutput1
            // 
            this.cbTypeOutput1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbTypeOutput1.FormattingEnabled = true;
            this.cbTypeOutput1.Location = new System.Drawing.Point(125, 29);
            this.cbTypeOutput1.Name = "cbTypeOutput1";
            this.cbTypeOutput1.Size = new System.Drawing.Size(212, 24);
            this.cbTypeOutput1.TabIndex = 0;
            this.cbTypeOutput1.SelectedValueChanged += new System.EventHandler(this.cbTypeOutput1_SelectedValueChanged);
            // 
            // bSetOutput1
            // 
            this.bSetOutput1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetOutput1.BackColor = System.Drawing.SystemColors.Control;
            this.bSetOutput1.Location = new System.Drawing.Point(341, 120);
            this.bSetOutput1.Name = "bSetOutput1";
            this.bSetOutput1.Size = new System.Drawing.Size(120, 29);
            this.bSetOutput1.TabIndex = 3;
            this.bSetOutput1.Text = "Set Output 1";
            this.bSetOutput1.UseVisualStyleBackColor = false;
            this.bSetOutput1.Click += new System.EventHandler(this.bSetOutput1_Click);
            // 
            // lTypeLoop1
            // 
            this.lTypeLoop1.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTypeLoop1.AutoSize = true;
            this.lTypeLoop1.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTypeLoop1.Location = new System.Drawing.Point(18, 32);
            this.lTypeLoop1.Name = "lTypeLoop1";
            this.lTypeLoop1.Size = new System.Drawing.Size(52, 17);
            this.lTypeLoop1.TabIndex = 77;
            this.lTypeLoop1.Text = "Type: ";
            this.lTypeLoop1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // splitContainerLoop2
            // 
            this.splitContainerLoop2.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainerLoop2.Location = new System.Drawing.Point(74, 173);
            this.splitContainerLoop2.Name = "splitContainerLoop2";
            this.splitContainerLoop2.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerLoop2.Panel1
            // 
            this.splitContainerLoop2.Panel1.Controls.Add(this.groupBoxOutput2);
            // 
            // splitContainerLoop2.Panel2Collapsed
            // 
            this.splitContainerLoop2.Panel2Collapsed = true;
            this.splitContainerLoop2.Size = new System.Drawing.Size(478, 167);
            this.splitContainerLoop2.SplitterDistance = 71;
            this.splitContainerLoop2.TabIndex = 134;
            // 
            // groupBoxOutput2
            // 
            this.groupBoxOutput2.Controls.Add(this.lToolTip4);
            this.groupBoxOutput2.Controls.Add(this.lToolTip3);
            this.groupBoxOutput2.Controls.Add(this.nuUpDownHysteresis_Output2);
            this.groupBoxOutput2.Controls.Add(this.l20mA_Loop2);
            this.groupBoxOutput2.Controls.Add(this.nuUpDownThreshold_Output2);
            this.groupBoxOutput2.Controls.Add(this.lThreshold_Output2);
            this.groupBoxOutput2.Controls.Add(this.cbTypeOutput2);
            this.groupBoxOutput2.Controls.Add(this.bSetOutput2);
            this.groupBoxOutput2.Controls.Add(this.lTypeLoop2);
            this.groupBoxOutput2.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.groupBoxOutput2.Location = new System.Drawing.Point(7, 6);
            this.groupBoxOutput2.Name = "groupBoxOutput2";
            this.groupBoxOutput2.Size = new System.Drawing.Size(467, 155);
            this.groupBoxOutput2.TabIndex = 134;
            this.groupBoxOutput2.TabStop = false;
            this.groupBoxOutput2.Text = "Output 2";
            // 
            // lToolTip4
            // 
            this.lToolTip4.AutoSize = true;
            this.lToolTip4.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip4.Location = new System.Drawing.Point(224, 103);
            this.lToolTip4.Name = "lToolTip4";
            this.lToolTip4.Size = new System.Drawing.Size(18, 20);
            this.lToolTip4.TabIndex = 145;
            this.lToolTip4.Text = "?";
            this.lToolTip4.MouseHover += new System.EventHandler(this.lToolTip4_MouseHover);
            // 
            // lToolTip3
            // 
            this.lToolTip3.AutoSize = true;
            this.lToolTip3.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lToolTip3.Location = new System.Drawing.Point(224, 64);
            this.lToolTip3.Name = "lToolTip3";
            this.lToolTip3.Size = new System.Drawing.Size(18, 20);
            this.lToolTip3.TabIndex = 144;
            this.lToolTip3.Text = "?";
            this.lToolTip3.MouseHover += new System.EventHandler(this.lToolTip3_MouseHover);
            // 
            // nuUpDownHysteresis_Output2
            // 
            this.nuUpDownHysteresis_Output2.DecimalPlaces = 1;
            this.nuUpDownHysteresis_Output2.Location = new System.Drawing.Point(125, 103);
            this.nuUpDownHysteresis_Output2.Maximum = new decimal(new int[] {
            200,
            0,
            0,
            0});
            this.nuUpDownHysteresis_Output2.Minimum = new decimal(new int[] {
            200,
            0,
            0,
            -2147483648});
            this.nuUpDownHysteresis_Output2.Name = "nuUpDownHysteresis_Output2";
            this.nuUpDownHysteresis_Output2.Size = new System.Drawing.Size(83, 22);
            this.nuUpDownHysteresis_Output2.TabIndex = 6;
            this.nuUpDownHysteresis_Output2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.nuUpDownHysteresis_Output2_KeyPress);
            // 
            // l20mA_Loop2
            // 
            this.l20mA_Loop2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.l20mA_Loop2.AutoSize = true;
            this.l20mA_Loop2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.l20mA_Loop2.Location = new System.Drawing.Point(18, 105);
            this.l20mA_Loop2.Name = "l20mA_Loop2";
            this.l20mA_Loop2.Size = new System.Drawing.Size(87, 17);
            this.l20mA_Loop2.TabIndex = 137;
            this.l20mA_Loop2.Text = "Hysteresis:";
            this.l20mA_Loop2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // nuUpDownThreshold_Output2
            // 
            this.nuUpDownThreshold_Output2.DecimalPlaces = 1;
            this.nuUpDownThreshold_Output2.Location = new System.Drawing.Point(125, 64);
            this.nuUpDownThreshold_Output2.Maximum = new decimal(new int[] {
            200,
            0,
            0,
            0});
            this.nuUpDownThreshold_Output2.Minimum = new decimal(new int[] {
            200,
            0,
            0,
            -2147483648});
            this.nuUpDownThreshold_Output2.Name = "nuUpDownThreshold_Output2";
            this.nuUpDownThreshold_Output2.Size = new System.Drawing.Size(86, 22);
            this.nuUpDownThreshold_Output2.TabIndex = 5;
            this.nuUpDownThreshold_Output2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.nuUpDownThreshold_Output2_KeyPress);
            // 
            // lThreshold_Output2
            // 
            this.lThreshold_Output2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lThreshold_Output2.AutoSize = true;
            this.lThreshold_Output2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lThreshold_Output2.Location = new System.Drawing.Point(18, 66);
            this.lThreshold_Output2.Name = "lThreshold_Output2";
            this.lThreshold_Output2.Size = new System.Drawing.Size(84, 17);
            this.lThreshold_Output2.TabIndex = 134;
            this.lThreshold_Output2.Text = "Threshold:";
            this.lThreshold_Output2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cbTypeOutput2
            // 
            this.cbTypeOutput2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cbTypeOutput2.FormattingEnabled = true;
            this.cbTypeOutput2.Location = new System.Drawing.Point(125, 26);
            this.cbTypeOutput2.Name = "cbTypeOutput2";
            this.cbTypeOutput2.Size = new System.Drawing.Size(212, 24);
            this.cbTypeOutput2.TabIndex = 4;
            this.cbTypeOutput2.SelectedValueChanged += new System.EventHandler(this.cbTypeOutput2_SelectedValueChanged);
            // 
            // bSetOutput2
            // 
            this.bSetOutput2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.bSetOutput2.BackColor = System.Drawing.SystemColors.Control;
            this.bSetOutput2.Location = new System.Drawing.Point(341, 120);
            this.bSetOutput2.Name = "bSetOutput2";
            this.bSetOutput2.Size = new System.Drawing.Size(120, 29);
            this.bSetOutput2.TabIndex = 7;
            this.bSetOutput2.Text = "Set Output 2";
            this.bSetOutput2.UseVisualStyleBackColor = false;
            this.bSetOutput2.Click += new System.EventHandler(this.bSetOutput2_Click);
            // 
            // lTypeLoop2
            // 
            this.lTypeLoop2.Anchor = System.Windows.Forms.AnchorStyles.None;
            this.lTypeLoop2.AutoSize = true;
            this.lTypeLoop2.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lTypeLoop2.Location = new System.Drawing.Point(18, 29);
            this.lTypeLoop2.Name = "lTypeLoop2";
            this.lTypeLoop2.Size = new System.Drawing.Size(52, 17);
            this.lTypeLoop2.TabIndex = 77;
            this.lTypeLoop2.Text = "Type: ";
            this.lTypeLoop2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ucSetupOutput
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerLoop2);
            this.Controls.Add(this.splitContainerOutput1);
            this.Name = "ucSetupOutput";
            this.Size = new System.Drawing.Size(639, 343);
            this.splitContainerOutput1.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerOutput1)).EndInit();
            this.splitContainerOutput1.ResumeLayout(false);
            this.groupBoxOutput1.ResumeLayout(false);
            this.groupBoxOutput1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownHysteresis_Output1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownThreshold_Output1)).EndInit();
            this.splitContainerLoop2.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerLoop2)).EndInit();
            this.splitContainerLoop2.ResumeLayout(false);
            this.groupBoxOutput2.ResumeLayout(false);
            this.groupBoxOutput2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownHysteresis_Output2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nuUpDownThreshold_Output2)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        public System.Windows.Forms.SplitContainer splitContainerOutput1;
        public System.Windows.Forms.GroupBox groupBoxOutput1;
        public System.Windows.Forms.NumericUpDown nuUpDownHysteresis_Output1;
        public System.Windows.Forms.Label lHysteresis_Output1;
        public System.Windows.Forms.NumericUpDown nuUpDownThreshold_Output1;
        public System.Windows.Forms.Label lThreshold_Output1;
        public System.Windows.Forms.ComboBox cbTypeOutput1;
        public System.Windows.Forms.Button bSetOutput1;
        public System.Windows.Forms.Label lTypeLoop1;
        public System.Windows.Forms.SplitContainer splitContainerLoop2;
        public System.Windows.Forms.GroupBox groupBoxOutput2;
        public System.Windows.Forms.NumericUpDown nuUpDownHysteresis_Output2;
        public System.Windows.Forms.Label l20mA_Loop2;
        public System.Windows.Forms.NumericUpDown nuUpDownThreshold_Output2;
        public System.Windows.Forms.Label lThreshold_Output2;
        public System.Windows.Forms.ComboBox cbTypeOutput2;
        public System.Windows.Forms.Button bSetOutput2;
        public System.Windows.Forms.Label lTypeLoop2;
        private System.Windows.Forms.ToolTip toolTipX;
        private System.Windows.Forms.Label lToolTip1;
        private System.Windows.Forms.Label lToolTip2;
        private System.Windows.Forms.Label lToolTip3;
        private System.Windows.Forms.Label lToolTip4;
    }
}
