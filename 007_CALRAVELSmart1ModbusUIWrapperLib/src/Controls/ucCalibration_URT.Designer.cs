namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls
{
    partial class ucCalibration_URT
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
            splitContainerCalPT100 = new System.Windows.Forms.SplitContainer();
            groupBoxPpanel = new System.Windows.Forms.GroupBox();
            labelCAL = new System.Windows.Forms.Label();
            gBTimer = new System.Windows.Forms.GroupBox();
            lbTimer5Minuti = new System.Windows.Forms.Label();
            lbTimer = new System.Windows.Forms.Label();
            TLP_URT = new System.Windows.Forms.TableLayoutPanel();
            lCalPar1 = new System.Windows.Forms.Label();
            tbUrGain = new System.Windows.Forms.TextBox();
            lGain = new System.Windows.Forms.Label();
            tbTempGain = new System.Windows.Forms.TextBox();
            lCalPar2 = new System.Windows.Forms.Label();
            Label14 = new System.Windows.Forms.Label();
            tbOffsetUR = new System.Windows.Forms.TextBox();
            tbTempOffset = new System.Windows.Forms.TextBox();
            bCalWizard = new System.Windows.Forms.Button();
            bExit = new System.Windows.Forms.Button();
            bSetParams = new System.Windows.Forms.Button();
            bGetParams = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)splitContainerCalPT100).BeginInit();
            splitContainerCalPT100.Panel1.SuspendLayout();
            splitContainerCalPT100.SuspendLayout();
            groupBoxPpanel.SuspendLayout();
            gBTimer.SuspendLayout();
            TLP_URT.SuspendLayout();
            SuspendLayout();
            // 
            // splitContainerCalPT100
            // 
            splitContainerCalPT100.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            splitContainerCalPT100.Location = new System.Drawing.Point(36, 3);
            splitContainerCalPT100.Name = "splitContainerCalPT100";
            splitContainerCalPT100.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerCalPT100.Panel1
            // 
            splitContainerCalPT100.Panel1.Controls.Add(groupBoxPpanel);
            splitContainerCalPT100.Panel2Collapsed = true;
            splitContainerCalPT100.Size = new System.Drawing.Size(488, 337);
            splitContainerCalPT100.SplitterDistance = 71;
            splitContainerCalPT100.TabIndex = 133;
            // 
            // groupBoxPpanel
            // 
            groupBoxPpanel.Controls.Add(labelCAL);
            groupBoxPpanel.Controls.Add(gBTimer);
            groupBoxPpanel.Controls.Add(TLP_URT);
            groupBoxPpanel.Controls.Add(bCalWizard);
            groupBoxPpanel.Controls.Add(bExit);
            groupBoxPpanel.Controls.Add(bSetParams);
            groupBoxPpanel.Controls.Add(bGetParams);
            groupBoxPpanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            groupBoxPpanel.Location = new System.Drawing.Point(12, 6);
            groupBoxPpanel.Name = "groupBoxPpanel";
            groupBoxPpanel.Size = new System.Drawing.Size(463, 328);
            groupBoxPpanel.TabIndex = 133;
            groupBoxPpanel.TabStop = false;
            groupBoxPpanel.Text = "Protected Panel";
            // 
            // labelCAL
            // 
            labelCAL.BackColor = System.Drawing.SystemColors.Window;
            labelCAL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            labelCAL.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            labelCAL.Location = new System.Drawing.Point(77, 57);
            labelCAL.Name = "labelCAL";
            labelCAL.Size = new System.Drawing.Size(315, 39);
            labelCAL.TabIndex = 161;
            labelCAL.Text = "Calibration";
            labelCAL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // gBTimer
            // 
            gBTimer.Controls.Add(lbTimer5Minuti);
            gBTimer.Controls.Add(lbTimer);
            gBTimer.Location = new System.Drawing.Point(10, 225);
            gBTimer.Name = "gBTimer";
            gBTimer.Size = new System.Drawing.Size(219, 97);
            gBTimer.TabIndex = 160;
            gBTimer.TabStop = false;
            // 
            // lbTimer5Minuti
            // 
            lbTimer5Minuti.BackColor = System.Drawing.Color.Black;
            lbTimer5Minuti.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            lbTimer5Minuti.Font = new System.Drawing.Font("LCD", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            lbTimer5Minuti.ForeColor = System.Drawing.Color.Lime;
            lbTimer5Minuti.Location = new System.Drawing.Point(144, 40);
            lbTimer5Minuti.Name = "lbTimer5Minuti";
            lbTimer5Minuti.Size = new System.Drawing.Size(69, 29);
            lbTimer5Minuti.TabIndex = 160;
            lbTimer5Minuti.Text = "5:00";
            lbTimer5Minuti.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // lbTimer
            // 
            lbTimer.Anchor = System.Windows.Forms.AnchorStyles.None;
            lbTimer.Font = new System.Drawing.Font("Verdana", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            lbTimer.Location = new System.Drawing.Point(10, 15);
            lbTimer.Name = "lbTimer";
            lbTimer.Size = new System.Drawing.Size(128, 76);
            lbTimer.TabIndex = 159;
            lbTimer.Text = "Tempo rimanente per la scrittura Manufacturer";
            lbTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // TLP_URT
            // 
            TLP_URT.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Single;
            TLP_URT.ColumnCount = 3;
            TLP_URT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
            TLP_URT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
            TLP_URT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
            TLP_URT.Controls.Add(lCalPar1, 1, 0);
            TLP_URT.Controls.Add(tbUrGain, 1, 1);
            TLP_URT.Controls.Add(lGain, 0, 1);
            TLP_URT.Controls.Add(tbTempGain, 2, 1);
            TLP_URT.Controls.Add(lCalPar2, 2, 0);
            TLP_URT.Controls.Add(Label14, 0, 2);
            TLP_URT.Controls.Add(tbOffsetUR, 1, 2);
            TLP_URT.Controls.Add(tbTempOffset, 2, 2);
            TLP_URT.Location = new System.Drawing.Point(77, 100);
            TLP_URT.Margin = new System.Windows.Forms.Padding(4);
            TLP_URT.Name = "TLP_URT";
            TLP_URT.RowCount = 3;
            TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 51.72414F));
            TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.13793F));
            TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.13793F));
            TLP_URT.Size = new System.Drawing.Size(315, 125);
            TLP_URT.TabIndex = 146;
            // 
            // lCalPar1
            // 
            lCalPar1.AutoSize = true;
            lCalPar1.Dock = System.Windows.Forms.DockStyle.Fill;
            lCalPar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            lCalPar1.Location = new System.Drawing.Point(68, 1);
            lCalPar1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            lCalPar1.Name = "lCalPar1";
            lCalPar1.Size = new System.Drawing.Size(116, 62);
            lCalPar1.TabIndex = 4;
            lCalPar1.Text = "UR";
            lCalPar1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tbUrGain
            // 
            tbUrGain.Dock = System.Windows.Forms.DockStyle.Fill;
            tbUrGain.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            tbUrGain.Location = new System.Drawing.Point(68, 68);
            tbUrGain.Margin = new System.Windows.Forms.Padding(4);
            tbUrGain.Name = "tbUrGain";
            tbUrGain.Size = new System.Drawing.Size(116, 21);
            tbUrGain.TabIndex = 2;
            tbUrGain.KeyPress += new System.Windows.Forms.KeyPressEventHandler(tbUrGain_KeyPress);
            // 
            // lGain
            // 
            lGain.AutoSize = true;
            lGain.Dock = System.Windows.Forms.DockStyle.Fill;
            lGain.Location = new System.Drawing.Point(5, 64);
            lGain.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            lGain.Name = "lGain";
            lGain.Size = new System.Drawing.Size(54, 29);
            lGain.TabIndex = 0;
            lGain.Text = "Gain";
            lGain.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tbTempGain
            // 
            tbTempGain.Dock = System.Windows.Forms.DockStyle.Fill;
            tbTempGain.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            tbTempGain.Location = new System.Drawing.Point(193, 68);
            tbTempGain.Margin = new System.Windows.Forms.Padding(4);
            tbTempGain.Name = "tbTempGain";
            tbTempGain.Size = new System.Drawing.Size(117, 21);
            tbTempGain.TabIndex = 4;
            tbTempGain.KeyPress += new System.Windows.Forms.KeyPressEventHandler(tbTempGain_KeyPress);
            // 
            // lCalPar2
            // 
            lCalPar2.AutoSize = true;
            lCalPar2.Dock = System.Windows.Forms.DockStyle.Fill;
            lCalPar2.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            lCalPar2.Location = new System.Drawing.Point(193, 1);
            lCalPar2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            lCalPar2.Name = "lCalPar2";
            lCalPar2.Size = new System.Drawing.Size(117, 62);
            lCalPar2.TabIndex = 5;
            lCalPar2.Text = "Temp";
            lCalPar2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Label14
            // 
            Label14.AutoSize = true;
            Label14.Dock = System.Windows.Forms.DockStyle.Fill;
            Label14.Location = new System.Drawing.Point(5, 94);
            Label14.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            Label14.Name = "Label14";
            Label14.Size = new System.Drawing.Size(54, 30);
            Label14.TabIndex = 2;
            Label14.Text = "Offset";
            Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // tbOffsetUR
            // 
            tbOffsetUR.Dock = System.Windows.Forms.DockStyle.Fill;
            tbOffsetUR.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            tbOffsetUR.Location = new System.Drawing.Point(68, 98);
            tbOffsetUR.Margin = new System.Windows.Forms.Padding(4);
            tbOffsetUR.Name = "tbOffsetUR";
            tbOffsetUR.Size = new System.Drawing.Size(116, 21);
            tbOffsetUR.TabIndex = 3;
            tbOffsetUR.KeyPress += new System.Windows.Forms.KeyPressEventHandler(tbOffsetUR_KeyPress);
            // 
            // tbTempOffset
            // 
            tbTempOffset.Dock = System.Windows.Forms.DockStyle.Fill;
            tbTempOffset.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            tbTempOffset.Location = new System.Drawing.Point(193, 98);
            tbTempOffset.Margin = new System.Windows.Forms.Padding(4);
            tbTempOffset.Name = "tbTempOffset";
            tbTempOffset.Size = new System.Drawing.Size(117, 21);
            tbTempOffset.TabIndex = 5;
            tbTempOffset.KeyPress += new System.Windows.Forms.KeyPressEventHandler(tbTempOffset_KeyPress);
            // 
            // bCalWizard
            // 
            bCalWizard.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            bCalWizard.BackColor = System.Drawing.SystemColors.Control;
            bCalWizard.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            bCalWizard.Location = new System.Drawing.Point(236, 279);
            bCalWizard.Name = "bCalWizard";
            bCalWizard.Size = new System.Drawing.Size(121, 43);
            bCalWizard.TabIndex = 6;
            bCalWizard.Text = "Calibration Wizard";
            bCalWizard.UseVisualStyleBackColor = false;
            bCalWizard.Click += new System.EventHandler(bCalWizard_Click);
            // 
            // bExit
            // 
            bExit.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            bExit.BackColor = System.Drawing.SystemColors.Control;
            bExit.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            bExit.Location = new System.Drawing.Point(362, 290);
            bExit.Name = "bExit";
            bExit.Size = new System.Drawing.Size(95, 32);
            bExit.TabIndex = 7;
            bExit.Text = "Cancel";
            bExit.UseVisualStyleBackColor = false;
            bExit.Click += new System.EventHandler(bExit_Click);
            // 
            // bSetParams
            // 
            bSetParams.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            bSetParams.BackColor = System.Drawing.SystemColors.Control;
            bSetParams.Location = new System.Drawing.Point(242, 23);
            bSetParams.Name = "bSetParams";
            bSetParams.Size = new System.Drawing.Size(150, 29);
            bSetParams.TabIndex = 1;
            bSetParams.Text = "Set Parameters";
            bSetParams.UseVisualStyleBackColor = false;
            bSetParams.Click += new System.EventHandler(bSetParams_Click);
            // 
            // bGetParams
            // 
            bGetParams.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right;
            bGetParams.BackColor = System.Drawing.SystemColors.Control;
            bGetParams.Location = new System.Drawing.Point(77, 23);
            bGetParams.Name = "bGetParams";
            bGetParams.Size = new System.Drawing.Size(150, 29);
            bGetParams.TabIndex = 0;
            bGetParams.Text = "Get Parameters";
            bGetParams.UseVisualStyleBackColor = false;
            bGetParams.Click += new System.EventHandler(bGetParams_Click);
            // 
            // ucCalibration_URT
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            Controls.Add(splitContainerCalPT100);
            Name = "ucCalibration_URT";
            Size = new System.Drawing.Size(639, 343);
            splitContainerCalPT100.Panel1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)splitContainerCalPT100).EndInit();
            splitContainerCalPT100.ResumeLayout(false);
            groupBoxPpanel.ResumeLayout(false);
            gBTimer.ResumeLayout(false);
            TLP_URT.ResumeLayout(false);
            TLP_URT.PerformLayout();
            ResumeLayout(false);
        }

        #endregion

        public System.Windows.Forms.SplitContainer splitContainerCalPT100;
        public System.Windows.Forms.GroupBox groupBoxPpanel;
        public System.Windows.Forms.Button bGetParams;
        public System.Windows.Forms.Button bSetParams;
        public System.Windows.Forms.Button bExit;
        public System.Windows.Forms.Button bCalWizard;
        public System.Windows.Forms.TableLayoutPanel TLP_URT;
        public System.Windows.Forms.Label lCalPar1;
        public System.Windows.Forms.TextBox tbUrGain;
        public System.Windows.Forms.Label lGain;
        public System.Windows.Forms.TextBox tbTempGain;
        public System.Windows.Forms.Label lCalPar2;
        public System.Windows.Forms.Label Label14;
        public System.Windows.Forms.TextBox tbOffsetUR;
        public System.Windows.Forms.TextBox tbTempOffset;
        public System.Windows.Forms.GroupBox gBTimer;
        public System.Windows.Forms.Label lbTimer;
        public System.Windows.Forms.Label lbTimer5Minuti;
        private System.Windows.Forms.Label labelCAL;
    }
}
