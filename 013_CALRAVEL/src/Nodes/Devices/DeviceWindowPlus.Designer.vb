Namespace Nodes.Devices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceWindowPlus
    Inherits DeviceWindow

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
        Me.ctlTabs = New System.Windows.Forms.TabControl()
        Me.tpInfo = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel6 = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.lModelDescr = New System.Windows.Forms.Label()
        Me.lFirmwareVersion = New System.Windows.Forms.Label()
        Me.lModel = New System.Windows.Forms.Label()
        Me.lFirmwareVersionDescr = New System.Windows.Forms.Label()
        Me.lSNDescr = New System.Windows.Forms.Label()
        Me.lSN = New System.Windows.Forms.Label()
        Me.lAddress = New System.Windows.Forms.Label()
        Me.lAddressDescr = New System.Windows.Forms.Label()
        Me.tpManufacturer = New System.Windows.Forms.TabPage()
        Me.ctlPPManufacturer = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.uctManufacturer1 = New CALRAVEL.Controls.uctManufacturer()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctlTabs.SuspendLayout()
        Me.tpInfo.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel6.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.tpManufacturer.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlTabs
        '
        Me.ctlTabs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ctlTabs.Controls.Add(Me.tpInfo)
        Me.ctlTabs.Controls.Add(Me.tpManufacturer)
        Me.ctlTabs.Location = New System.Drawing.Point(164, 50)
        Me.ctlTabs.Name = "ctlTabs"
        Me.ctlTabs.SelectedIndex = 0
        Me.ctlTabs.Size = New System.Drawing.Size(406, 262)
        Me.ctlTabs.TabIndex = 6
        '
        'tpInfo
        '
        Me.tpInfo.Controls.Add(Me.Panel3)
        Me.tpInfo.Location = New System.Drawing.Point(4, 22)
        Me.tpInfo.Name = "tpInfo"
        Me.tpInfo.Padding = New System.Windows.Forms.Padding(3)
        Me.tpInfo.Size = New System.Drawing.Size(398, 236)
        Me.tpInfo.TabIndex = 5
        Me.tpInfo.Text = "Info"
        Me.tpInfo.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.Panel6)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(3, 3)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(392, 230)
        Me.Panel3.TabIndex = 22
        '
        'Panel6
        '
        Me.Panel6.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Panel6.Controls.Add(Me.TableLayoutPanel1)
        Me.Panel6.Location = New System.Drawing.Point(3, 3)
        Me.Panel6.Name = "Panel6"
        Me.Panel6.Size = New System.Drawing.Size(382, 220)
        Me.Panel6.TabIndex = 13
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 35.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 65.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lModelDescr, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lFirmwareVersion, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lModel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lFirmwareVersionDescr, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lSNDescr, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lSN, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lAddress, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lAddressDescr, 0, 1)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(3, 45)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 4
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(376, 124)
        Me.TableLayoutPanel1.TabIndex = 22
        '
        'lModelDescr
        '
        Me.lModelDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lModelDescr.Location = New System.Drawing.Point(3, 0)
        Me.lModelDescr.Name = "lModelDescr"
        Me.lModelDescr.Size = New System.Drawing.Size(125, 31)
        Me.lModelDescr.TabIndex = 21
        Me.lModelDescr.Text = "Model:"
        Me.lModelDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lFirmwareVersion
        '
        Me.lFirmwareVersion.AutoSize = True
        Me.lFirmwareVersion.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lFirmwareVersion.Location = New System.Drawing.Point(134, 62)
        Me.lFirmwareVersion.Name = "lFirmwareVersion"
        Me.lFirmwareVersion.Size = New System.Drawing.Size(239, 31)
        Me.lFirmwareVersion.TabIndex = 18
        Me.lFirmwareVersion.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lModel
        '
        Me.lModel.AutoSize = True
        Me.lModel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lModel.Location = New System.Drawing.Point(134, 0)
        Me.lModel.Name = "lModel"
        Me.lModel.Size = New System.Drawing.Size(239, 31)
        Me.lModel.TabIndex = 20
        Me.lModel.Text = "Line1"
        Me.lModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lFirmwareVersionDescr
        '
        Me.lFirmwareVersionDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lFirmwareVersionDescr.Location = New System.Drawing.Point(3, 62)
        Me.lFirmwareVersionDescr.Name = "lFirmwareVersionDescr"
        Me.lFirmwareVersionDescr.Size = New System.Drawing.Size(125, 31)
        Me.lFirmwareVersionDescr.TabIndex = 19
        Me.lFirmwareVersionDescr.Text = "Version:"
        Me.lFirmwareVersionDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lSNDescr
        '
        Me.lSNDescr.AutoSize = True
        Me.lSNDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lSNDescr.Location = New System.Drawing.Point(3, 93)
        Me.lSNDescr.Name = "lSNDescr"
        Me.lSNDescr.Size = New System.Drawing.Size(125, 31)
        Me.lSNDescr.TabIndex = 22
        Me.lSNDescr.Text = "Serial Number:"
        Me.lSNDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lSN
        '
        Me.lSN.AutoSize = True
        Me.lSN.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lSN.Location = New System.Drawing.Point(134, 93)
        Me.lSN.Name = "lSN"
        Me.lSN.Size = New System.Drawing.Size(239, 31)
        Me.lSN.TabIndex = 23
        Me.lSN.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lAddress
        '
        Me.lAddress.AutoSize = True
        Me.lAddress.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lAddress.Location = New System.Drawing.Point(134, 31)
        Me.lAddress.Name = "lAddress"
        Me.lAddress.Size = New System.Drawing.Size(239, 31)
        Me.lAddress.TabIndex = 24
        Me.lAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lAddressDescr
        '
        Me.lAddressDescr.AutoSize = True
        Me.lAddressDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lAddressDescr.Location = New System.Drawing.Point(3, 31)
        Me.lAddressDescr.Name = "lAddressDescr"
        Me.lAddressDescr.Size = New System.Drawing.Size(125, 31)
        Me.lAddressDescr.TabIndex = 25
        Me.lAddressDescr.Text = "Address:"
        Me.lAddressDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'tpManufacturer
        '
        Me.tpManufacturer.Controls.Add(Me.ctlPPManufacturer)
        Me.tpManufacturer.Location = New System.Drawing.Point(4, 22)
        Me.tpManufacturer.Name = "tpManufacturer"
        Me.tpManufacturer.Size = New System.Drawing.Size(398, 236)
        Me.tpManufacturer.TabIndex = 3
        Me.tpManufacturer.Text = "Manufacturer"
        Me.tpManufacturer.UseVisualStyleBackColor = True
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlPPManufacturer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPManufacturer.ButtonText = "Ralravik Login"
        Me.ctlPPManufacturer.Controls.Add(Me.uctManufacturer1)
        Me.ctlPPManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPManufacturer.Location = New System.Drawing.Point(0, 0)
        Me.ctlPPManufacturer.Name = "ctlPPManufacturer"
        Me.ctlPPManufacturer.PPPassword = "<PASSWORD>"
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(398, 236)
        Me.ctlPPManufacturer.TabIndex = 0
        '
        'uctManufacturer1
        '
        Me.uctManufacturer1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.uctManufacturer1.Location = New System.Drawing.Point(72, 58)
        Me.uctManufacturer1.MFFirmwareVersion = ""
        Me.uctManufacturer1.MFSerialNumber = ""
        Me.uctManufacturer1.Name = "uctManufacturer1"
        Me.uctManufacturer1.Size = New System.Drawing.Size(250, 109)
        Me.uctManufacturer1.TabIndex = 4
        '
        'DeviceWindowPlus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(573, 316)
        Me.Controls.Add(Me.ctlTabs)
        Me.Name = "DeviceWindowPlus"
        Me.Controls.SetChildIndex(Me.ctlTabs, 0)
        Me.Controls.SetChildIndex(Me.pctLogo, 0)
        Me.Controls.SetChildIndex(Me.pctHeader, 0)
        Me.Controls.SetChildIndex(Me.lblHeader, 0)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctlTabs.ResumeLayout(False)
        Me.tpInfo.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.Panel6.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.tpManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tpManufacturer As System.Windows.Forms.TabPage
    Protected WithEvents ctlTabs As System.Windows.Forms.TabControl
    Protected WithEvents tpInfo As System.Windows.Forms.TabPage
    Protected WithEvents Panel3 As System.Windows.Forms.Panel
    Protected WithEvents Panel6 As System.Windows.Forms.Panel
    Protected WithEvents lModelDescr As System.Windows.Forms.Label
    Protected WithEvents lFirmwareVersion As System.Windows.Forms.Label
    Protected WithEvents lModel As System.Windows.Forms.Label
    Protected WithEvents lFirmwareVersionDescr As System.Windows.Forms.Label
    Protected WithEvents ctlPPManufacturer As CALRAVEL.Controls.ctlProtectedPanel
    Protected WithEvents uctManufacturer1 As CALRAVEL.Controls.uctManufacturer
    Protected WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Protected WithEvents lSNDescr As System.Windows.Forms.Label
    Protected WithEvents lSN As System.Windows.Forms.Label
    Protected WithEvents lAddress As System.Windows.Forms.Label
    Protected WithEvents lAddressDescr As System.Windows.Forms.Label
End Class
End Namespace
