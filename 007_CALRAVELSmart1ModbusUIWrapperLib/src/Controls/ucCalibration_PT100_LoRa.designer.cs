using System.Diagnostics.CodeAnalysis;

namespace CALRAVEL.Smart1.Modbus.UI.WrapperLib.Controls;

public partial class ucCalibration_PT100_LoRa
{
    private System.ComponentModel.IContainer components;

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
        this.splitContainerCalPT100 = new System.Windows.Forms.SplitContainer();
        this.groupBoxPpanel = new System.Windows.Forms.GroupBox();
        this.labelCAL = new System.Windows.Forms.Label();
        this.TLP_URT = new System.Windows.Forms.TableLayoutPanel();
        this.lCalPar1 = new System.Windows.Forms.Label();
        this.tbGain_PT100 = new System.Windows.Forms.TextBox();
        this.lGain = new System.Windows.Forms.Label();
        this.Label14 = new System.Windows.Forms.Label();
        this.tbOffset_PT100 = new System.Windows.Forms.TextBox();
        this.gBTimer = new System.Windows.Forms.GroupBox();
        this.lbTimer5Minuti = new System.Windows.Forms.Label();
        this.lbTimer = new System.Windows.Forms.Label();
        this.bCalWizard = new System.Windows.Forms.Button();
        this.bExit = new System.Windows.Forms.Button();
        this.bSetParams = new System.Windows.Forms.Button();
        this.bGetParams = new System.Windows.Forms.Button();
        ((System.ComponentModel.ISupportInitialize)(this.splitContainerCalPT100)).BeginInit();
        this.splitContainerCalPT100.Panel1.SuspendLayout();
        this.splitContainerCalPT100.SuspendLayout();
        this.groupBoxPpanel.SuspendLayout();
        this.TLP_URT.SuspendLayout();
        this.gBTimer.SuspendLayout();
        this.SuspendLayout();
        // 
        // splitContainerCalPT100
        // 
        this.splitContainerCalPT100.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.splitContainerCalPT100.Location = new System.Drawing.Point(40, 3);
        this.splitContainerCalPT100.Name = "splitContainerCalPT100";
        this.splitContainerCalPT100.Orientation = System.Windows.Forms.Orientation.Horizontal;
        // 
        // splitContainerCalPT100.Panel1
        // 
        this.splitContainerCalPT100.Panel1.Controls.Add(this.groupBoxPpanel);
        this.splitContainerCalPT100.Panel2Collapsed = true;
        this.splitContainerCalPT100.Size = new System.Drawing.Size(488, 337);
        this.splitContainerCalPT100.SplitterDistance = 71;
        this.splitContainerCalPT100.TabIndex = 133;
        // 
        // groupBoxPpanel
        // 
        this.groupBoxPpanel.Controls.Add(this.labelCAL);
        this.groupBoxPpanel.Controls.Add(this.TLP_URT);
        this.groupBoxPpanel.Controls.Add(this.gBTimer);
        this.groupBoxPpanel.Controls.Add(this.bCalWizard);
        this.groupBoxPpanel.Controls.Add(this.bExit);
        this.groupBoxPpanel.Controls.Add(this.bSetParams);
        this.groupBoxPpanel.Controls.Add(this.bGetParams);
        this.groupBoxPpanel.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.groupBoxPpanel.Location = new System.Drawing.Point(12, 6);
        this.groupBoxPpanel.Name = "groupBoxPpanel";
        this.groupBoxPpanel.Size = new System.Drawing.Size(463, 328);
        this.groupBoxPpanel.TabIndex = 133;
        this.groupBoxPpanel.TabStop = false;
        this.groupBoxPpanel.Text = "Protected Panel";
        // 
        // labelCAL
        // 
        this.labelCAL.BackColor = System.Drawing.SystemColors.Window;
        this.labelCAL.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
        this.labelCAL.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.labelCAL.Location = new System.Drawing.Point(74, 58);
        this.labelCAL.Name = "labelCAL";
        this.labelCAL.Size = new System.Drawing.Size(315, 37);
        this.labelCAL.TabIndex = 162;
        this.labelCAL.Text = "Calibration";
        this.labelCAL.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // TLP_URT
        // 
        this.TLP_URT.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.Single;
        this.TLP_URT.ColumnCount = 2;
        this.TLP_URT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 20F));
        this.TLP_URT.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40F));
        this.TLP_URT.Controls.Add(this.lCalPar1, 1, 0);
        this.TLP_URT.Controls.Add(this.tbGain_PT100, 1, 1);
        this.TLP_URT.Controls.Add(this.lGain, 0, 1);
        this.TLP_URT.Controls.Add(this.Label14, 0, 2);
        this.TLP_URT.Controls.Add(this.tbOffset_PT100, 1, 2);
        this.TLP_URT.Location = new System.Drawing.Point(74, 99);
        this.TLP_URT.Margin = new System.Windows.Forms.Padding(4);
        this.TLP_URT.Name = "TLP_URT";
        this.TLP_URT.RowCount = 3;
        this.TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 51.72414F));
        this.TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.13793F));
        this.TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 24.13793F));
        this.TLP_URT.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20F));
        this.TLP_URT.Size = new System.Drawing.Size(315, 127);
        this.TLP_URT.TabIndex = 160;
        // 
        // lCalPar1
        // 
        this.lCalPar1.AutoSize = true;
        this.lCalPar1.Dock = System.Windows.Forms.DockStyle.Fill;
        this.lCalPar1.Font = new System.Drawing.Font("Microsoft Sans Serif", 10.2F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.lCalPar1.Location = new System.Drawing.Point(110, 1);
        this.lCalPar1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
        this.lCalPar1.Name = "lCalPar1";
        this.lCalPar1.Size = new System.Drawing.Size(200, 63);
        this.lCalPar1.TabIndex = 4;
        this.lCalPar1.Text = "Temp";
        this.lCalPar1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // tbGain_PT100
        // 
        this.tbGain_PT100.Dock = System.Windows.Forms.DockStyle.Fill;
        this.tbGain_PT100.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.tbGain_PT100.Location = new System.Drawing.Point(110, 69);
        this.tbGain_PT100.Margin = new System.Windows.Forms.Padding(4);
        this.tbGain_PT100.Name = "tbGain_PT100";
        this.tbGain_PT100.Size = new System.Drawing.Size(200, 21);
        this.tbGain_PT100.TabIndex = 2;
        this.tbGain_PT100.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.tbGain_PT100_KeyPress);
        this.tbGain_PT100.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.tbGain_KeyPress);
        // 
        // lGain
        // 
        this.lGain.AutoSize = true;
        this.lGain.Dock = System.Windows.Forms.DockStyle.Fill;
        this.lGain.Location = new System.Drawing.Point(5, 65);
        this.lGain.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
        this.lGain.Name = "lGain";
        this.lGain.Size = new System.Drawing.Size(96, 29);
        this.lGain.TabIndex = 0;
        this.lGain.Text = "Gain";
        this.lGain.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // Label14
        // 
        this.Label14.AutoSize = true;
        this.Label14.Dock = System.Windows.Forms.DockStyle.Fill;
        this.Label14.Location = new System.Drawing.Point(5, 95);
        this.Label14.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
        this.Label14.Name = "Label14";
        this.Label14.Size = new System.Drawing.Size(96, 31);
        this.Label14.TabIndex = 2;
        this.Label14.Text = "Offset";
        this.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
        // 
        // tbOffset_PT100
        // 
        this.tbOffset_PT100.Dock = System.Windows.Forms.DockStyle.Fill;
        this.tbOffset_PT100.Font = new System.Drawing.Font("Verdana", 6.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.tbOffset_PT100.Location = new System.Drawing.Point(110, 99);
        this.tbOffset_PT100.Margin = new System.Windows.Forms.Padding(4);
        this.tbOffset_PT100.Name = "tbOffset_PT100";
        this.tbOffset_PT100.Size = new System.Drawing.Size(200, 21);
        this.tbOffset_PT100.TabIndex = 4;
        this.tbOffset_PT100.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.tbOffset_PT100_KeyPress);
        this.tbOffset_PT100.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.tbOffset_KeyPress);
        // 
        // gBTimer
        // 
        this.gBTimer.Controls.Add(this.lbTimer5Minuti);
        this.gBTimer.Controls.Add(this.lbTimer);
        this.gBTimer.Location = new System.Drawing.Point(6, 225);
        this.gBTimer.Name = "gBTimer";
        this.gBTimer.Size = new System.Drawing.Size(219, 97);
        this.gBTimer.TabIndex = 159;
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
        this.lbTimer.Text = "Tempo rimanente per la scrittura Manufacturer";
        this.lbTimer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
        // 
        // bCalWizard
        // 
        this.bCalWizard.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.bCalWizard.BackColor = System.Drawing.SystemColors.Control;
        this.bCalWizard.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.bCalWizard.Location = new System.Drawing.Point(231, 279);
        this.bCalWizard.Name = "bCalWizard";
        this.bCalWizard.Size = new System.Drawing.Size(121, 43);
        this.bCalWizard.TabIndex = 4;
        this.bCalWizard.Text = "Calibration Wizard";
        this.bCalWizard.UseVisualStyleBackColor = false;
        this.bCalWizard.Click += new System.EventHandler(this.bCalWizard_Click);
        // 
        // bExit
        // 
        this.bExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.bExit.BackColor = System.Drawing.SystemColors.Control;
        this.bExit.Font = new System.Drawing.Font("Microsoft Sans Serif", 7.8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
        this.bExit.Location = new System.Drawing.Point(355, 290);
        this.bExit.Name = "bExit";
        this.bExit.Size = new System.Drawing.Size(103, 32);
        this.bExit.TabIndex = 5;
        this.bExit.Text = "Cancel";
        this.bExit.UseVisualStyleBackColor = false;
        this.bExit.Click += new System.EventHandler(this.bExit_Click);
        // 
        // bSetParams
        // 
        this.bSetParams.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.bSetParams.BackColor = System.Drawing.SystemColors.Control;
        this.bSetParams.Location = new System.Drawing.Point(242, 24);
        this.bSetParams.Name = "bSetParams";
        this.bSetParams.Size = new System.Drawing.Size(150, 29);
        this.bSetParams.TabIndex = 1;
        this.bSetParams.Text = "Set Parameters";
        this.bSetParams.UseVisualStyleBackColor = false;
        this.bSetParams.Click += new System.EventHandler(this.bSetParams_Click);
        // 
        // bGetParams
        // 
        this.bGetParams.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
        this.bGetParams.BackColor = System.Drawing.SystemColors.Control;
        this.bGetParams.Location = new System.Drawing.Point(75, 24);
        this.bGetParams.Name = "bGetParams";
        this.bGetParams.Size = new System.Drawing.Size(150, 29);
        this.bGetParams.TabIndex = 0;
        this.bGetParams.Text = "Get Parameters";
        this.bGetParams.UseVisualStyleBackColor = false;
        this.bGetParams.Click += new System.EventHandler(this.bGetParams_Click);
        // 
        // ucCalibration_PT100_LoRa
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.Controls.Add(this.splitContainerCalPT100);
        this.Name = "ucCalibration_PT100_LoRa";
        this.Size = new System.Drawing.Size(639, 343);
        this.splitContainerCalPT100.Panel1.ResumeLayout(false);
        ((System.ComponentModel.ISupportInitialize)(this.splitContainerCalPT100)).EndInit();
        this.splitContainerCalPT100.ResumeLayout(false);
        this.groupBoxPpanel.ResumeLayout(false);
        this.TLP_URT.ResumeLayout(false);
        this.TLP_URT.PerformLayout();
        this.gBTimer.ResumeLayout(false);
        this.ResumeLayout(false);
    }

    public System.Windows.Forms.SplitContainer splitContainerCalPT100;
    public System.Windows.Forms.GroupBox groupBoxPpanel;
    public System.Windows.Forms.Button bGetParams;
    public System.Windows.Forms.Button bSetParams;
    public System.Windows.Forms.Button bExit;
    public System.Windows.Forms.Button bCalWizard;
    public System.Windows.Forms.GroupBox gBTimer;
    public System.Windows.Forms.Label lbTimer;
    public System.Windows.Forms.Label lbTimer5Minuti;
    public System.Windows.Forms.TableLayoutPanel TLP_URT;
    public System.Windows.Forms.Label lCalPar1;
    public System.Windows.Forms.Label lGain;
    public System.Windows.Forms.Label Label14;
    public System.Windows.Forms.TextBox tbOffset_PT100;
    public System.Windows.Forms.Label labelCAL;
    public System.Windows.Forms.TextBox tbGain_PT100;
}
