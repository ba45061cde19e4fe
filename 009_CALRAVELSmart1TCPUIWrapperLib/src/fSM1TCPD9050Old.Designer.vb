<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSM1TCPD9050Old
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTimePC = New System.Windows.Forms.Label()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.lblTimeDevice = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.bProbeType = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TCS = New System.Windows.Forms.NumericUpDown()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TC = New System.Windows.Forms.NumericUpDown()
        Me.dgwChannels = New System.Windows.Forms.DataGridView()
        Me.Channel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Addre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProbeType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnreadtab = New System.Windows.Forms.Button()
        Me.btnwritetab = New System.Windows.Forms.Button()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ctlPPManufacturer = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.uctManufacturer1 = New CALRAVEL.Controls.uctManufacturer()
        Me.btnleggi = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.btnreset = New System.Windows.Forms.Button()
        Me.tmrRead = New System.Windows.Forms.Timer(Me.components)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.TCS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage2.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(164, 60)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(562, 247)
        Me.TabControl1.TabIndex = 5
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(554, 221)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Clock"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.GroupBox1)
        Me.Panel1.Location = New System.Drawing.Point(0, 6)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(548, 212)
        Me.Panel1.TabIndex = 36
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblTimePC)
        Me.GroupBox1.Controls.Add(Me.btnSync)
        Me.GroupBox1.Controls.Add(Me.lblTimeDevice)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(382, 103)
        Me.GroupBox1.TabIndex = 39
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Timer"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(24, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Device time:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(6, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Computer time:"
        '
        'lblTimePC
        '
        Me.lblTimePC.AutoSize = True
        Me.lblTimePC.Location = New System.Drawing.Point(107, 26)
        Me.lblTimePC.Name = "lblTimePC"
        Me.lblTimePC.Size = New System.Drawing.Size(93, 13)
        Me.lblTimePC.TabIndex = 8
        Me.lblTimePC.Text = "Computer time"
        '
        'btnSync
        '
        Me.btnSync.BackColor = System.Drawing.SystemColors.Control
        Me.btnSync.Location = New System.Drawing.Point(240, 36)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(124, 24)
        Me.btnSync.TabIndex = 35
        Me.btnSync.Text = "Set Device Time"
        Me.btnSync.UseVisualStyleBackColor = False
        '
        'lblTimeDevice
        '
        Me.lblTimeDevice.AutoSize = True
        Me.lblTimeDevice.Location = New System.Drawing.Point(107, 56)
        Me.lblTimeDevice.Name = "lblTimeDevice"
        Me.lblTimeDevice.Size = New System.Drawing.Size(75, 13)
        Me.lblTimeDevice.TabIndex = 8
        Me.lblTimeDevice.Text = "Device time"
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GroupBox2)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(554, 221)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Channels Configuration"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.bProbeType)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.TCS)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.Button1)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.TC)
        Me.GroupBox2.Controls.Add(Me.dgwChannels)
        Me.GroupBox2.Controls.Add(Me.btnreadtab)
        Me.GroupBox2.Controls.Add(Me.btnwritetab)
        Me.GroupBox2.Location = New System.Drawing.Point(7, 22)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(541, 173)
        Me.GroupBox2.TabIndex = 41
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Channels"
        '
        'bProbeType
        '
        Me.bProbeType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bProbeType.BackColor = System.Drawing.SystemColors.Control
        Me.bProbeType.Location = New System.Drawing.Point(293, 143)
        Me.bProbeType.Name = "bProbeType"
        Me.bProbeType.Size = New System.Drawing.Size(101, 24)
        Me.bProbeType.TabIndex = 48
        Me.bProbeType.Text = "Probes"
        Me.bProbeType.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(425, 56)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 13)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "Sampl. Time (sec)"
        '
        'TCS
        '
        Me.TCS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TCS.Enabled = False
        Me.TCS.Location = New System.Drawing.Point(427, 72)
        Me.TCS.Name = "TCS"
        Me.TCS.Size = New System.Drawing.Size(107, 21)
        Me.TCS.TabIndex = 45
        '
        'Button3
        '
        Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button3.Location = New System.Drawing.Point(424, 145)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(103, 23)
        Me.Button3.TabIndex = 44
        Me.Button3.Text = "Delete"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button2.Location = New System.Drawing.Point(424, 121)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(103, 23)
        Me.Button2.TabIndex = 43
        Me.Button2.Text = "Modify"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button1.Location = New System.Drawing.Point(424, 97)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(103, 23)
        Me.Button1.TabIndex = 42
        Me.Button1.Text = "Add"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(421, 13)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Sampl. Time (min)"
        '
        'TC
        '
        Me.TC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TC.Location = New System.Drawing.Point(428, 29)
        Me.TC.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.TC.Name = "TC"
        Me.TC.Size = New System.Drawing.Size(106, 21)
        Me.TC.TabIndex = 40
        Me.TC.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'dgwChannels
        '
        Me.dgwChannels.AllowUserToAddRows = False
        Me.dgwChannels.AllowUserToDeleteRows = False
        Me.dgwChannels.AllowUserToResizeColumns = False
        Me.dgwChannels.AllowUserToResizeRows = False
        Me.dgwChannels.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgwChannels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwChannels.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Channel, Me.DeviceType, Me.Addre, Me.ProbeType})
        Me.dgwChannels.Location = New System.Drawing.Point(6, 20)
        Me.dgwChannels.MultiSelect = False
        Me.dgwChannels.Name = "dgwChannels"
        Me.dgwChannels.ReadOnly = True
        Me.dgwChannels.RowHeadersVisible = False
        Me.dgwChannels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwChannels.Size = New System.Drawing.Size(409, 117)
        Me.dgwChannels.TabIndex = 39
        '
        'Channel
        '
        Me.Channel.HeaderText = "CH"
        Me.Channel.Name = "Channel"
        Me.Channel.ReadOnly = True
        Me.Channel.Width = 40
        '
        'DeviceType
        '
        Me.DeviceType.HeaderText = "Devtype"
        Me.DeviceType.Name = "DeviceType"
        Me.DeviceType.ReadOnly = True
        Me.DeviceType.Width = 150
        '
        'Addre
        '
        Me.Addre.HeaderText = "Addr"
        Me.Addre.Name = "Addre"
        Me.Addre.ReadOnly = True
        Me.Addre.Width = 60
        '
        'ProbeType
        '
        Me.ProbeType.HeaderText = "SType"
        Me.ProbeType.Name = "ProbeType"
        Me.ProbeType.ReadOnly = True
        Me.ProbeType.Width = 120
        '
        'btnreadtab
        '
        Me.btnreadtab.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnreadtab.BackColor = System.Drawing.SystemColors.Control
        Me.btnreadtab.Location = New System.Drawing.Point(148, 143)
        Me.btnreadtab.Name = "btnreadtab"
        Me.btnreadtab.Size = New System.Drawing.Size(101, 24)
        Me.btnreadtab.TabIndex = 38
        Me.btnreadtab.Text = "Read Channels"
        Me.btnreadtab.UseVisualStyleBackColor = False
        '
        'btnwritetab
        '
        Me.btnwritetab.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnwritetab.BackColor = System.Drawing.SystemColors.Control
        Me.btnwritetab.Location = New System.Drawing.Point(6, 143)
        Me.btnwritetab.Name = "btnwritetab"
        Me.btnwritetab.Size = New System.Drawing.Size(107, 24)
        Me.btnwritetab.TabIndex = 36
        Me.btnwritetab.Text = "Write Channels"
        Me.btnwritetab.UseVisualStyleBackColor = False
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.ctlPPManufacturer)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(554, 221)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Manufacturer"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlPPManufacturer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPManufacturer.Controls.Add(Me.btnreset)
        Me.ctlPPManufacturer.Controls.Add(Me.Button4)
        Me.ctlPPManufacturer.Controls.Add(Me.btnleggi)
        Me.ctlPPManufacturer.Controls.Add(Me.uctManufacturer1)
        Me.ctlPPManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPManufacturer.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPManufacturer.Name = "ctlPPManufacturer"
        Me.ctlPPManufacturer.PPPassword = "<PANEL_PASSWORD>"
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(548, 215)
        Me.ctlPPManufacturer.TabIndex = 1
        '
        'uctManufacturer1
        '
        Me.uctManufacturer1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.uctManufacturer1.Location = New System.Drawing.Point(42, 54)
        Me.uctManufacturer1.MFFirmwareVersion = ""
        Me.uctManufacturer1.MFSerialNumber = ""
        Me.uctManufacturer1.Name = "uctManufacturer1"
        Me.uctManufacturer1.Size = New System.Drawing.Size(250, 109)
        Me.uctManufacturer1.TabIndex = 4
        '
        'btnleggi
        '
        Me.btnleggi.BackColor = System.Drawing.SystemColors.Control
        Me.btnleggi.Location = New System.Drawing.Point(152, 13)
        Me.btnleggi.Name = "btnleggi"
        Me.btnleggi.Size = New System.Drawing.Size(117, 23)
        Me.btnleggi.TabIndex = 38
        Me.btnleggi.Text = "Scarica dati"
        Me.btnleggi.UseVisualStyleBackColor = False
        '
        'Button4
        '
        Me.Button4.BackColor = System.Drawing.SystemColors.Control
        Me.Button4.Location = New System.Drawing.Point(32, 169)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(151, 24)
        Me.Button4.TabIndex = 39
        Me.Button4.Text = "Disattiva Primo avvio"
        Me.Button4.UseVisualStyleBackColor = False
        '
        'btnreset
        '
        Me.btnreset.BackColor = System.Drawing.SystemColors.Control
        Me.btnreset.Location = New System.Drawing.Point(227, 170)
        Me.btnreset.Name = "btnreset"
        Me.btnreset.Size = New System.Drawing.Size(141, 23)
        Me.btnreset.TabIndex = 40
        Me.btnreset.Text = "Primo avvio"
        Me.btnreset.UseVisualStyleBackColor = False
        '
        'tmrRead
        '
        Me.tmrRead.Interval = 1000
        '
        'fSM1TCPD9050Old
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(738, 316)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "fSM1TCPD9050Old"
        Me.Controls.SetChildIndex(Me.pctLogo, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        Me.Controls.SetChildIndex(Me.pctHeader, 0)
        Me.Controls.SetChildIndex(Me.lblHeader, 0)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.TCS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage2.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ctlPPManufacturer As CALRAVEL.Controls.ctlProtectedPanel
    Private WithEvents btnleggi As System.Windows.Forms.Button
    Friend WithEvents uctManufacturer1 As CALRAVEL.Controls.uctManufacturer
    Friend WithEvents tmrRead As System.Windows.Forms.Timer
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents lblTimePC As System.Windows.Forms.Label
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Private WithEvents lblTimeDevice As System.Windows.Forms.Label
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnreadtab As System.Windows.Forms.Button
    Friend WithEvents btnwritetab As System.Windows.Forms.Button
    Friend WithEvents dgwChannels As System.Windows.Forms.DataGridView
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TC As System.Windows.Forms.NumericUpDown
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents btnreset As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TCS As System.Windows.Forms.NumericUpDown
    Friend WithEvents Channel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Addre As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ProbeType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bProbeType As System.Windows.Forms.Button
End Class
