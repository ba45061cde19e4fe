<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSM1TCPD9050
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tpSetup = New System.Windows.Forms.TabPage()
        Me.ctlPPSetup = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.bProbeType = New System.Windows.Forms.Button()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TCS = New System.Windows.Forms.NumericUpDown()
        Me.bDelete = New System.Windows.Forms.Button()
        Me.bModify = New System.Windows.Forms.Button()
        Me.bAdd = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TC = New System.Windows.Forms.NumericUpDown()
        Me.dgwChannels = New System.Windows.Forms.DataGridView()
        Me.Channel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Addre = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ProbeType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnreadtab = New System.Windows.Forms.Button()
        Me.btnwritetab = New System.Windows.Forms.Button()
        Me.gbRTC = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTimePC = New System.Windows.Forms.Label()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.lblTimeDevice = New System.Windows.Forms.Label()
        Me.bAvviaBootloader = New System.Windows.Forms.Button()
        Me.bResetDev = New System.Windows.Forms.Button()
        Me.cbMemEn = New System.Windows.Forms.CheckBox()
        Me.ctlTabs.SuspendLayout()
        Me.tpInfo.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpSetup.SuspendLayout()
        Me.ctlPPSetup.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.TCS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbRTC.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlTabs
        '
        Me.ctlTabs.Controls.Add(Me.tpSetup)
        Me.ctlTabs.Size = New System.Drawing.Size(570, 262)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpSetup, 0)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpInfo, 0)
        '
        'tpInfo
        '
        Me.tpInfo.Size = New System.Drawing.Size(562, 236)
        '
        'Panel3
        '
        Me.Panel3.Size = New System.Drawing.Size(556, 230)
        '
        'Panel6
        '
        Me.Panel6.Size = New System.Drawing.Size(546, 220)
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.Controls.Add(Me.bAvviaBootloader)
        Me.ctlPPManufacturer.Controls.Add(Me.bResetDev)
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(562, 236)
        '
        'tpSetup
        '
        Me.tpSetup.Controls.Add(Me.ctlPPSetup)
        Me.tpSetup.Location = New System.Drawing.Point(4, 22)
        Me.tpSetup.Name = "tpSetup"
        Me.tpSetup.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSetup.Size = New System.Drawing.Size(562, 236)
        Me.tpSetup.TabIndex = 6
        Me.tpSetup.Text = "Setup"
        Me.tpSetup.UseVisualStyleBackColor = True
        '
        'ctlPPSetup
        '
        Me.ctlPPSetup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPSetup.ButtonText = "Installer Login"
        Me.ctlPPSetup.Controls.Add(Me.gbRTC)
        Me.ctlPPSetup.Controls.Add(Me.GroupBox2)
        Me.ctlPPSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPSetup.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPSetup.Name = "ctlPPSetup"
        Me.ctlPPSetup.PPPassword = "Pritavik32"
        Me.ctlPPSetup.Size = New System.Drawing.Size(556, 230)
        Me.ctlPPSetup.TabIndex = 41
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.cbMemEn)
        Me.GroupBox2.Controls.Add(Me.bProbeType)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.TCS)
        Me.GroupBox2.Controls.Add(Me.bDelete)
        Me.GroupBox2.Controls.Add(Me.bModify)
        Me.GroupBox2.Controls.Add(Me.bAdd)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.TC)
        Me.GroupBox2.Controls.Add(Me.dgwChannels)
        Me.GroupBox2.Controls.Add(Me.btnreadtab)
        Me.GroupBox2.Controls.Add(Me.btnwritetab)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 59)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(539, 166)
        Me.GroupBox2.TabIndex = 42
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Channels"
        '
        'bProbeType
        '
        Me.bProbeType.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bProbeType.BackColor = System.Drawing.SystemColors.Control
        Me.bProbeType.Location = New System.Drawing.Point(344, 136)
        Me.bProbeType.Name = "bProbeType"
        Me.bProbeType.Size = New System.Drawing.Size(69, 24)
        Me.bProbeType.TabIndex = 48
        Me.bProbeType.Text = "Probes"
        Me.bProbeType.UseVisualStyleBackColor = False
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(419, 50)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(112, 13)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "Sampl. Time (sec)"
        '
        'TCS
        '
        Me.TCS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TCS.Enabled = False
        Me.TCS.Location = New System.Drawing.Point(425, 66)
        Me.TCS.Name = "TCS"
        Me.TCS.Size = New System.Drawing.Size(107, 21)
        Me.TCS.TabIndex = 45
        '
        'bDelete
        '
        Me.bDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bDelete.Location = New System.Drawing.Point(425, 138)
        Me.bDelete.Name = "bDelete"
        Me.bDelete.Size = New System.Drawing.Size(107, 24)
        Me.bDelete.TabIndex = 44
        Me.bDelete.Text = "Delete"
        Me.bDelete.UseVisualStyleBackColor = True
        '
        'bModify
        '
        Me.bModify.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bModify.Location = New System.Drawing.Point(425, 114)
        Me.bModify.Name = "bModify"
        Me.bModify.Size = New System.Drawing.Size(107, 24)
        Me.bModify.TabIndex = 43
        Me.bModify.Text = "Modify"
        Me.bModify.UseVisualStyleBackColor = True
        '
        'bAdd
        '
        Me.bAdd.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bAdd.Location = New System.Drawing.Point(425, 90)
        Me.bAdd.Name = "bAdd"
        Me.bAdd.Size = New System.Drawing.Size(107, 24)
        Me.bAdd.TabIndex = 42
        Me.bAdd.Text = "Add"
        Me.bAdd.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(419, 10)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(114, 13)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Sampl. Time (min)"
        '
        'TC
        '
        Me.TC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TC.Location = New System.Drawing.Point(426, 26)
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
        Me.dgwChannels.Size = New System.Drawing.Size(407, 110)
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
        Me.btnreadtab.Location = New System.Drawing.Point(237, 136)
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
        Me.btnwritetab.Location = New System.Drawing.Point(124, 136)
        Me.btnwritetab.Name = "btnwritetab"
        Me.btnwritetab.Size = New System.Drawing.Size(107, 24)
        Me.btnwritetab.TabIndex = 36
        Me.btnwritetab.Text = "Write Channels"
        Me.btnwritetab.UseVisualStyleBackColor = False
        '
        'gbRTC
        '
        Me.gbRTC.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbRTC.Controls.Add(Me.Label3)
        Me.gbRTC.Controls.Add(Me.Label2)
        Me.gbRTC.Controls.Add(Me.lblTimePC)
        Me.gbRTC.Controls.Add(Me.btnSync)
        Me.gbRTC.Controls.Add(Me.lblTimeDevice)
        Me.gbRTC.Location = New System.Drawing.Point(8, 1)
        Me.gbRTC.Name = "gbRTC"
        Me.gbRTC.Size = New System.Drawing.Size(535, 57)
        Me.gbRTC.TabIndex = 40
        Me.gbRTC.TabStop = False
        Me.gbRTC.Text = "Real Time Clock"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(93, 36)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Device time:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(75, 14)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Computer time:"
        '
        'lblTimePC
        '
        Me.lblTimePC.AutoSize = True
        Me.lblTimePC.Location = New System.Drawing.Point(176, 14)
        Me.lblTimePC.Name = "lblTimePC"
        Me.lblTimePC.Size = New System.Drawing.Size(68, 13)
        Me.lblTimePC.TabIndex = 8
        Me.lblTimePC.Text = "updating..."
        '
        'btnSync
        '
        Me.btnSync.BackColor = System.Drawing.SystemColors.Control
        Me.btnSync.Location = New System.Drawing.Point(359, 20)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(124, 24)
        Me.btnSync.TabIndex = 35
        Me.btnSync.Text = "Set Device Time"
        Me.btnSync.UseVisualStyleBackColor = False
        '
        'lblTimeDevice
        '
        Me.lblTimeDevice.AutoSize = True
        Me.lblTimeDevice.Location = New System.Drawing.Point(176, 36)
        Me.lblTimeDevice.Name = "lblTimeDevice"
        Me.lblTimeDevice.Size = New System.Drawing.Size(68, 13)
        Me.lblTimeDevice.TabIndex = 8
        Me.lblTimeDevice.Text = "updating..."
        '
        'bAvviaBootloader
        '
        Me.bAvviaBootloader.BackColor = System.Drawing.SystemColors.Control
        Me.bAvviaBootloader.Location = New System.Drawing.Point(382, 196)
        Me.bAvviaBootloader.Name = "bAvviaBootloader"
        Me.bAvviaBootloader.Size = New System.Drawing.Size(151, 24)
        Me.bAvviaBootloader.TabIndex = 40
        Me.bAvviaBootloader.Text = "Avvia Bootloader"
        Me.bAvviaBootloader.UseVisualStyleBackColor = False
        '
        'bResetDev
        '
        Me.bResetDev.BackColor = System.Drawing.SystemColors.Control
        Me.bResetDev.Location = New System.Drawing.Point(27, 196)
        Me.bResetDev.Name = "bResetDev"
        Me.bResetDev.Size = New System.Drawing.Size(119, 24)
        Me.bResetDev.TabIndex = 53
        Me.bResetDev.Text = "Reset Device"
        Me.bResetDev.UseVisualStyleBackColor = False
        '
        'cbMemEn
        '
        Me.cbMemEn.AutoSize = True
        Me.cbMemEn.Location = New System.Drawing.Point(6, 139)
        Me.cbMemEn.Name = "cbMemEn"
        Me.cbMemEn.Size = New System.Drawing.Size(90, 17)
        Me.cbMemEn.TabIndex = 49
        Me.cbMemEn.Text = "DL Enabled"
        Me.cbMemEn.UseVisualStyleBackColor = True
        '
        'fSM1TCPD9050
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(737, 316)
        Me.Name = "fSM1TCPD9050"
        Me.Text = "fSM1TCPD9050"
        Me.ctlTabs.ResumeLayout(False)
        Me.tpInfo.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpSetup.ResumeLayout(False)
        Me.ctlPPSetup.ResumeLayout(False)
        Me.ctlPPSetup.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.TCS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbRTC.ResumeLayout(False)
        Me.gbRTC.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tpSetup As TabPage
    Friend WithEvents gbRTC As GroupBox
    Private WithEvents Label3 As Label
    Private WithEvents Label2 As Label
    Private WithEvents lblTimePC As Label
    Friend WithEvents btnSync As Button
    Private WithEvents lblTimeDevice As Label
    Friend WithEvents ctlPPSetup As CALRAVEL.Controls.ctlProtectedPanel
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents bProbeType As Button
    Friend WithEvents Label4 As Label
    Friend WithEvents TCS As NumericUpDown
    Friend WithEvents bDelete As Button
    Friend WithEvents bModify As Button
    Friend WithEvents bAdd As Button
    Friend WithEvents Label1 As Label
    Friend WithEvents TC As NumericUpDown
    Friend WithEvents dgwChannels As DataGridView
    Friend WithEvents Channel As DataGridViewTextBoxColumn
    Friend WithEvents DeviceType As DataGridViewTextBoxColumn
    Friend WithEvents Addre As DataGridViewTextBoxColumn
    Friend WithEvents ProbeType As DataGridViewTextBoxColumn
    Friend WithEvents btnreadtab As Button
    Friend WithEvents btnwritetab As Button
    Friend WithEvents bAvviaBootloader As Button
    Friend WithEvents bResetDev As Button
    Friend WithEvents cbMemEn As CheckBox
End Class
