namespace NetScan
{
    partial class fC901NetScan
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cmbPort = new System.Windows.Forms.ComboBox();
            this.pnlSettings = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.ctltxtToAddress = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label5 = new System.Windows.Forms.Label();
            this.ctltxtNetRetry = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label2 = new System.Windows.Forms.Label();
            this.ctltxtNetTimeout = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.label3 = new System.Windows.Forms.Label();
            this.ctltxtFromAddress = new ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx();
            this.btnScan = new System.Windows.Forms.Button();
            this.lvDevices = new System.Windows.Forms.ListView();
            this.txtInfo = new System.Windows.Forms.TextBox();
            this.prgbarEmbeddedTask = new System.Windows.Forms.ProgressBar();
            this.chkScanLoop = new System.Windows.Forms.CheckBox();
            this.btnSetPoint = new System.Windows.Forms.Button();
            this.pnlSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmbPort
            // 
            this.cmbPort.FormattingEnabled = true;
            this.cmbPort.Location = new System.Drawing.Point(3, 18);
            this.cmbPort.Name = "cmbPort";
            this.cmbPort.Size = new System.Drawing.Size(89, 21);
            this.cmbPort.TabIndex = 0;
            // 
            // pnlSettings
            // 
            this.pnlSettings.Controls.Add(this.cmbPort);
            this.pnlSettings.Controls.Add(this.label1);
            this.pnlSettings.Controls.Add(this.label4);
            this.pnlSettings.Controls.Add(this.ctltxtToAddress);
            this.pnlSettings.Controls.Add(this.label5);
            this.pnlSettings.Controls.Add(this.ctltxtNetRetry);
            this.pnlSettings.Controls.Add(this.label2);
            this.pnlSettings.Controls.Add(this.ctltxtNetTimeout);
            this.pnlSettings.Controls.Add(this.label3);
            this.pnlSettings.Controls.Add(this.ctltxtFromAddress);
            this.pnlSettings.Location = new System.Drawing.Point(2, 1);
            this.pnlSettings.Name = "pnlSettings";
            this.pnlSettings.Size = new System.Drawing.Size(98, 147);
            this.pnlSettings.TabIndex = 41;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(2, 2);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(55, 13);
            this.label1.TabIndex = 28;
            this.label1.Text = "Serial Port";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(0, 56);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(45, 13);
            this.label4.TabIndex = 28;
            this.label4.Text = "Timeout";
            // 
            // ctltxtToAddress
            // 
            this.ctltxtToAddress.Location = new System.Drawing.Point(54, 118);
            this.ctltxtToAddress.Name = "ctltxtToAddress";
            this.ctltxtToAddress.OnlyNumbers = false;
            this.ctltxtToAddress.Size = new System.Drawing.Size(38, 20);
            this.ctltxtToAddress.TabIndex = 4;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(51, 56);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(32, 13);
            this.label5.TabIndex = 28;
            this.label5.Text = "Retry";
            // 
            // ctltxtNetRetry
            // 
            this.ctltxtNetRetry.Location = new System.Drawing.Point(54, 72);
            this.ctltxtNetRetry.Name = "ctltxtNetRetry";
            this.ctltxtNetRetry.OnlyNumbers = false;
            this.ctltxtNetRetry.Size = new System.Drawing.Size(38, 20);
            this.ctltxtNetRetry.TabIndex = 2;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(3, 102);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(75, 13);
            this.label2.TabIndex = 29;
            this.label2.Text = "Address range";
            // 
            // ctltxtNetTimeout
            // 
            this.ctltxtNetTimeout.Location = new System.Drawing.Point(3, 72);
            this.ctltxtNetTimeout.Name = "ctltxtNetTimeout";
            this.ctltxtNetTimeout.OnlyNumbers = false;
            this.ctltxtNetTimeout.Size = new System.Drawing.Size(38, 20);
            this.ctltxtNetTimeout.TabIndex = 1;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(43, 121);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(10, 13);
            this.label3.TabIndex = 30;
            this.label3.Text = "-";
            // 
            // ctltxtFromAddress
            // 
            this.ctltxtFromAddress.Location = new System.Drawing.Point(3, 118);
            this.ctltxtFromAddress.Name = "ctltxtFromAddress";
            this.ctltxtFromAddress.OnlyNumbers = false;
            this.ctltxtFromAddress.Size = new System.Drawing.Size(38, 20);
            this.ctltxtFromAddress.TabIndex = 3;
            // 
            // btnScan
            // 
            this.btnScan.BackColor = System.Drawing.SystemColors.Control;
            this.btnScan.Location = new System.Drawing.Point(5, 177);
            this.btnScan.Name = "btnScan";
            this.btnScan.Size = new System.Drawing.Size(89, 23);
            this.btnScan.TabIndex = 37;
            this.btnScan.Text = "Scan";
            this.btnScan.UseVisualStyleBackColor = false;
            this.btnScan.Click += new System.EventHandler(this.btnScan_Click);
            // 
            // lvDevices
            // 
            this.lvDevices.Location = new System.Drawing.Point(115, 1);
            this.lvDevices.Name = "lvDevices";
            this.lvDevices.Size = new System.Drawing.Size(346, 174);
            this.lvDevices.TabIndex = 38;
            this.lvDevices.UseCompatibleStateImageBehavior = false;
            // 
            // txtInfo
            // 
            this.txtInfo.Location = new System.Drawing.Point(-4, 210);
            this.txtInfo.Multiline = true;
            this.txtInfo.Name = "txtInfo";
            this.txtInfo.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtInfo.Size = new System.Drawing.Size(465, 92);
            this.txtInfo.TabIndex = 39;
            this.txtInfo.TabStop = false;
            // 
            // prgbarEmbeddedTask
            // 
            this.prgbarEmbeddedTask.Location = new System.Drawing.Point(115, 181);
            this.prgbarEmbeddedTask.Name = "prgbarEmbeddedTask";
            this.prgbarEmbeddedTask.Size = new System.Drawing.Size(346, 19);
            this.prgbarEmbeddedTask.TabIndex = 40;
            // 
            // chkScanLoop
            // 
            this.chkScanLoop.AutoSize = true;
            this.chkScanLoop.Location = new System.Drawing.Point(5, 154);
            this.chkScanLoop.Name = "chkScanLoop";
            this.chkScanLoop.Size = new System.Drawing.Size(50, 17);
            this.chkScanLoop.TabIndex = 36;
            this.chkScanLoop.Text = "Loop";
            this.chkScanLoop.UseVisualStyleBackColor = true;
            // 
            // btnSetPoint
            // 
            this.btnSetPoint.Location = new System.Drawing.Point(478, 26);
            this.btnSetPoint.Name = "btnSetPoint";
            this.btnSetPoint.Size = new System.Drawing.Size(62, 29);
            this.btnSetPoint.TabIndex = 42;
            this.btnSetPoint.Text = "SetPoint";
            this.btnSetPoint.UseVisualStyleBackColor = true;
            this.btnSetPoint.Click += new System.EventHandler(this.btnSetPoint_Click);
            // 
            // fC901NetScan
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(549, 306);
            this.Controls.Add(this.btnSetPoint);
            this.Controls.Add(this.pnlSettings);
            this.Controls.Add(this.btnScan);
            this.Controls.Add(this.lvDevices);
            this.Controls.Add(this.txtInfo);
            this.Controls.Add(this.prgbarEmbeddedTask);
            this.Controls.Add(this.chkScanLoop);
            this.Name = "fC901NetScan";
            this.Text = "fC901NetScan";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.fC901NetScan_FormClosing);
            this.Load += new System.EventHandler(this.fC901NetScan_Load);
            this.pnlSettings.ResumeLayout(false);
            this.pnlSettings.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ComboBox cmbPort;
        private System.Windows.Forms.Panel pnlSettings;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label4;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtToAddress;
        private System.Windows.Forms.Label label5;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtNetRetry;
        private System.Windows.Forms.Label label2;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtNetTimeout;
        private System.Windows.Forms.Label label3;
        private ZabutLegacy.UI.Nivina.ZabutCtlTextBoxEx ctltxtFromAddress;
        private System.Windows.Forms.Button btnScan;
        private System.Windows.Forms.ListView lvDevices;
        internal System.Windows.Forms.TextBox txtInfo;
        private System.Windows.Forms.ProgressBar prgbarEmbeddedTask;
        private System.Windows.Forms.CheckBox chkScanLoop;
        private System.Windows.Forms.Button btnSetPoint;
    }
}
