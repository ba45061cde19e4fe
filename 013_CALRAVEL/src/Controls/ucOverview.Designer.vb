Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucOverview
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lModelDescr = New System.Windows.Forms.Label()
        Me.lFirmwareRevDescr = New System.Windows.Forms.Label()
        Me.lHardwareRevDescr = New System.Windows.Forms.Label()
        Me.lDevIDDescr = New System.Windows.Forms.Label()
        Me.lMACAddressDescr = New System.Windows.Forms.Label()
        Me.lIPAddressDescr = New System.Windows.Forms.Label()
        Me.lSerialNumberDescr = New System.Windows.Forms.Label()
        Me.lRecordDescr = New System.Windows.Forms.Label()
        Me.lBatteryDescr = New System.Windows.Forms.Label()
        Me.lDataPercDescr = New System.Windows.Forms.Label()
        Me.lModel = New System.Windows.Forms.Label()
        Me.lFirmRev = New System.Windows.Forms.Label()
        Me.lHardwareRev = New System.Windows.Forms.Label()
        Me.lDevID = New System.Windows.Forms.Label()
        Me.lMACAddress = New System.Windows.Forms.Label()
        Me.lIPAddress = New System.Windows.Forms.Label()
        Me.lSerialNumber = New System.Windows.Forms.Label()
        Me.lRecord = New System.Windows.Forms.Label()
        Me.lBattery = New System.Windows.Forms.Label()
        Me.lDataPerc = New System.Windows.Forms.Label()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.SuspendLayout()
        '
        'lModelDescr
        '
        Me.lModelDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lModelDescr.AutoSize = True
        Me.lModelDescr.Location = New System.Drawing.Point(3, 0)
        Me.lModelDescr.Name = "lModelDescr"
        Me.lModelDescr.Size = New System.Drawing.Size(153, 22)
        Me.lModelDescr.TabIndex = 24
        Me.lModelDescr.Text = "Module Name:"
        Me.lModelDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lFirmwareRevDescr
        '
        Me.lFirmwareRevDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lFirmwareRevDescr.AutoSize = True
        Me.lFirmwareRevDescr.Location = New System.Drawing.Point(3, 22)
        Me.lFirmwareRevDescr.Name = "lFirmwareRevDescr"
        Me.lFirmwareRevDescr.Size = New System.Drawing.Size(153, 22)
        Me.lFirmwareRevDescr.TabIndex = 25
        Me.lFirmwareRevDescr.Text = "Firmware Revision:"
        Me.lFirmwareRevDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lHardwareRevDescr
        '
        Me.lHardwareRevDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lHardwareRevDescr.AutoSize = True
        Me.lHardwareRevDescr.Location = New System.Drawing.Point(3, 44)
        Me.lHardwareRevDescr.Name = "lHardwareRevDescr"
        Me.lHardwareRevDescr.Size = New System.Drawing.Size(153, 22)
        Me.lHardwareRevDescr.TabIndex = 24
        Me.lHardwareRevDescr.Text = "Hardware Revision:"
        Me.lHardwareRevDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lDevIDDescr
        '
        Me.lDevIDDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lDevIDDescr.AutoSize = True
        Me.lDevIDDescr.Location = New System.Drawing.Point(3, 66)
        Me.lDevIDDescr.Name = "lDevIDDescr"
        Me.lDevIDDescr.Size = New System.Drawing.Size(153, 22)
        Me.lDevIDDescr.TabIndex = 24
        Me.lDevIDDescr.Text = "Device ID:"
        Me.lDevIDDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lMACAddressDescr
        '
        Me.lMACAddressDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lMACAddressDescr.AutoSize = True
        Me.lMACAddressDescr.Location = New System.Drawing.Point(3, 88)
        Me.lMACAddressDescr.Name = "lMACAddressDescr"
        Me.lMACAddressDescr.Size = New System.Drawing.Size(153, 22)
        Me.lMACAddressDescr.TabIndex = 24
        Me.lMACAddressDescr.Text = "MAC Address:"
        Me.lMACAddressDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lIPAddressDescr
        '
        Me.lIPAddressDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lIPAddressDescr.AutoSize = True
        Me.lIPAddressDescr.Location = New System.Drawing.Point(3, 110)
        Me.lIPAddressDescr.Name = "lIPAddressDescr"
        Me.lIPAddressDescr.Size = New System.Drawing.Size(153, 22)
        Me.lIPAddressDescr.TabIndex = 24
        Me.lIPAddressDescr.Text = "IP Address:"
        Me.lIPAddressDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lSerialNumberDescr
        '
        Me.lSerialNumberDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lSerialNumberDescr.AutoSize = True
        Me.lSerialNumberDescr.Location = New System.Drawing.Point(3, 132)
        Me.lSerialNumberDescr.Name = "lSerialNumberDescr"
        Me.lSerialNumberDescr.Size = New System.Drawing.Size(153, 22)
        Me.lSerialNumberDescr.TabIndex = 24
        Me.lSerialNumberDescr.Text = "Serial Number:"
        Me.lSerialNumberDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lRecordDescr
        '
        Me.lRecordDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lRecordDescr.AutoSize = True
        Me.lRecordDescr.Location = New System.Drawing.Point(3, 154)
        Me.lRecordDescr.Name = "lRecordDescr"
        Me.lRecordDescr.Size = New System.Drawing.Size(153, 22)
        Me.lRecordDescr.TabIndex = 24
        Me.lRecordDescr.Text = "Record ON/OFF:"
        Me.lRecordDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lBatteryDescr
        '
        Me.lBatteryDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lBatteryDescr.AutoSize = True
        Me.lBatteryDescr.Location = New System.Drawing.Point(3, 176)
        Me.lBatteryDescr.Name = "lBatteryDescr"
        Me.lBatteryDescr.Size = New System.Drawing.Size(153, 22)
        Me.lBatteryDescr.TabIndex = 24
        Me.lBatteryDescr.Text = "Battery:"
        Me.lBatteryDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lDataPercDescr
        '
        Me.lDataPercDescr.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lDataPercDescr.AutoSize = True
        Me.lDataPercDescr.Location = New System.Drawing.Point(3, 198)
        Me.lDataPercDescr.Name = "lDataPercDescr"
        Me.lDataPercDescr.Size = New System.Drawing.Size(153, 24)
        Me.lDataPercDescr.TabIndex = 24
        Me.lDataPercDescr.Text = "Data Percentage:"
        Me.lDataPercDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lModel
        '
        Me.lModel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lModel.AutoSize = True
        Me.lModel.Location = New System.Drawing.Point(162, 0)
        Me.lModel.Name = "lModel"
        Me.lModel.Size = New System.Drawing.Size(233, 22)
        Me.lModel.TabIndex = 26
        Me.lModel.Text = "updating..."
        Me.lModel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lFirmRev
        '
        Me.lFirmRev.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lFirmRev.AutoSize = True
        Me.lFirmRev.Location = New System.Drawing.Point(162, 22)
        Me.lFirmRev.Name = "lFirmRev"
        Me.lFirmRev.Size = New System.Drawing.Size(233, 22)
        Me.lFirmRev.TabIndex = 27
        Me.lFirmRev.Text = "updating..."
        Me.lFirmRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lHardwareRev
        '
        Me.lHardwareRev.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lHardwareRev.AutoSize = True
        Me.lHardwareRev.Location = New System.Drawing.Point(162, 44)
        Me.lHardwareRev.Name = "lHardwareRev"
        Me.lHardwareRev.Size = New System.Drawing.Size(233, 22)
        Me.lHardwareRev.TabIndex = 28
        Me.lHardwareRev.Text = "updating..."
        Me.lHardwareRev.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lDevID
        '
        Me.lDevID.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lDevID.AutoSize = True
        Me.lDevID.Location = New System.Drawing.Point(162, 66)
        Me.lDevID.Name = "lDevID"
        Me.lDevID.Size = New System.Drawing.Size(233, 22)
        Me.lDevID.TabIndex = 29
        Me.lDevID.Text = "updating..."
        Me.lDevID.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lMACAddress
        '
        Me.lMACAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lMACAddress.AutoSize = True
        Me.lMACAddress.Location = New System.Drawing.Point(162, 88)
        Me.lMACAddress.Name = "lMACAddress"
        Me.lMACAddress.Size = New System.Drawing.Size(233, 22)
        Me.lMACAddress.TabIndex = 30
        Me.lMACAddress.Text = "updating..."
        Me.lMACAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lIPAddress
        '
        Me.lIPAddress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lIPAddress.AutoSize = True
        Me.lIPAddress.Location = New System.Drawing.Point(162, 110)
        Me.lIPAddress.Name = "lIPAddress"
        Me.lIPAddress.Size = New System.Drawing.Size(233, 22)
        Me.lIPAddress.TabIndex = 31
        Me.lIPAddress.Text = "updating..."
        Me.lIPAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lSerialNumber
        '
        Me.lSerialNumber.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lSerialNumber.AutoSize = True
        Me.lSerialNumber.Location = New System.Drawing.Point(162, 132)
        Me.lSerialNumber.Name = "lSerialNumber"
        Me.lSerialNumber.Size = New System.Drawing.Size(233, 22)
        Me.lSerialNumber.TabIndex = 32
        Me.lSerialNumber.Text = "updating..."
        Me.lSerialNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lRecord
        '
        Me.lRecord.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lRecord.AutoSize = True
        Me.lRecord.Location = New System.Drawing.Point(162, 154)
        Me.lRecord.Name = "lRecord"
        Me.lRecord.Size = New System.Drawing.Size(233, 22)
        Me.lRecord.TabIndex = 33
        Me.lRecord.Text = "updating..."
        Me.lRecord.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lBattery
        '
        Me.lBattery.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lBattery.AutoSize = True
        Me.lBattery.Location = New System.Drawing.Point(162, 176)
        Me.lBattery.Name = "lBattery"
        Me.lBattery.Size = New System.Drawing.Size(233, 22)
        Me.lBattery.TabIndex = 34
        Me.lBattery.Text = "updating..."
        Me.lBattery.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lDataPerc
        '
        Me.lDataPerc.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lDataPerc.AutoSize = True
        Me.lDataPerc.Location = New System.Drawing.Point(162, 198)
        Me.lDataPerc.Name = "lDataPerc"
        Me.lDataPerc.Size = New System.Drawing.Size(233, 24)
        Me.lDataPerc.TabIndex = 35
        Me.lDataPerc.Text = "updating..."
        Me.lDataPerc.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.ColumnCount = 2
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 40.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 60.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.lModelDescr, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lDataPerc, 1, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.lFirmwareRevDescr, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lDataPercDescr, 0, 9)
        Me.TableLayoutPanel1.Controls.Add(Me.lBattery, 1, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.lModel, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.lRecord, 1, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lBatteryDescr, 0, 8)
        Me.TableLayoutPanel1.Controls.Add(Me.lFirmRev, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.lSerialNumber, 1, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lHardwareRevDescr, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lRecordDescr, 0, 7)
        Me.TableLayoutPanel1.Controls.Add(Me.lIPAddress, 1, 5)
        Me.TableLayoutPanel1.Controls.Add(Me.lHardwareRev, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.lMACAddress, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lSerialNumberDescr, 0, 6)
        Me.TableLayoutPanel1.Controls.Add(Me.lDevIDDescr, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lDevID, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.lMACAddressDescr, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.lIPAddressDescr, 0, 5)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(65, 24)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 10
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 10.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(398, 222)
        Me.TableLayoutPanel1.TabIndex = 36
        '
        'ucOverview
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "ucOverview"
        Me.Size = New System.Drawing.Size(530, 291)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lModelDescr As Label
    Friend WithEvents lFirmwareRevDescr As Label
    Friend WithEvents lHardwareRevDescr As Label
    Friend WithEvents lDevIDDescr As Label
    Friend WithEvents lMACAddressDescr As Label
    Friend WithEvents lIPAddressDescr As Label
    Friend WithEvents lDataPercDescr As Label
    Friend WithEvents lBatteryDescr As Label
    Friend WithEvents lRecordDescr As Label
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Public WithEvents lModel As Label
    Public WithEvents lFirmRev As Label
    Public WithEvents lHardwareRev As Label
    Public WithEvents lDevID As Label
    Public WithEvents lMACAddress As Label
    Public WithEvents lIPAddress As Label
    Public WithEvents lSerialNumber As Label
    Public WithEvents lRecord As Label
    Public WithEvents lBattery As Label
    Public WithEvents lDataPerc As Label
    Public WithEvents lSerialNumberDescr As Label
End Class
End Namespace
