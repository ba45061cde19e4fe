Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Controls

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSM1TCPPROBEETH
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.BtnSetTc = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SEC = New System.Windows.Forms.NumericUpDown()
        Me.MIN = New System.Windows.Forms.NumericUpDown()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTimePC = New System.Windows.Forms.Label()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.lblTimeDevice = New System.Windows.Forms.Label()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.BtnReal = New System.Windows.Forms.Button()
        Me.lblRealTime3Descr = New System.Windows.Forms.Label()
        Me.lblRealTime2Descr = New System.Windows.Forms.Label()
        Me.lblRealTime1 = New System.Windows.Forms.Label()
        Me.lblRealTime2 = New System.Windows.Forms.Label()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ctlPPManufacturer = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.Cksetfirst = New System.Windows.Forms.CheckBox()
        Me.CKclearfirst = New System.Windows.Forms.CheckBox()
        Me.BtnFlash = New System.Windows.Forms.Button()
        Me.Btnclearfisrt = New System.Windows.Forms.Button()
        Me.Btnfirst = New System.Windows.Forms.Button()
        Me.uctManufacturer1 = New CALRAVEL.Controls.uctManufacturer()
        Me.lblRealTime4Descr = New System.Windows.Forms.Label()
        Me.lblRealTime3 = New System.Windows.Forms.Label()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Location = New System.Drawing.Point(164, 50)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(401, 267)
        Me.TabControl1.TabIndex = 7
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(393, 241)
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
        Me.Panel1.Size = New System.Drawing.Size(394, 227)
        Me.Panel1.TabIndex = 36
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.Label2)
        Me.GroupBox1.Controls.Add(Me.lblTimePC)
        Me.GroupBox1.Controls.Add(Me.btnSync)
        Me.GroupBox1.Controls.Add(Me.lblTimeDevice)
        Me.GroupBox1.Location = New System.Drawing.Point(5, 2)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(382, 225)
        Me.GroupBox1.TabIndex = 39
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Timer"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.BtnSetTc)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.SEC)
        Me.GroupBox2.Controls.Add(Me.MIN)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 87)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(355, 66)
        Me.GroupBox2.TabIndex = 39
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Trigger Time"
        '
        'BtnSetTc
        '
        Me.BtnSetTc.Location = New System.Drawing.Point(261, 36)
        Me.BtnSetTc.Name = "BtnSetTc"
        Me.BtnSetTc.Size = New System.Drawing.Size(75, 23)
        Me.BtnSetTc.TabIndex = 42
        Me.BtnSetTc.Text = "Set"
        Me.BtnSetTc.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(193, 23)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 13)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Sec"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(56, 23)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Min"
        '
        'SEC
        '
        Me.SEC.Location = New System.Drawing.Point(186, 39)
        Me.SEC.Name = "SEC"
        Me.SEC.Size = New System.Drawing.Size(47, 21)
        Me.SEC.TabIndex = 38
        '
        'MIN
        '
        Me.MIN.Location = New System.Drawing.Point(46, 39)
        Me.MIN.Maximum = New Decimal(New Integer() {1439, 0, 0, 0})
        Me.MIN.Name = "MIN"
        Me.MIN.Size = New System.Drawing.Size(49, 21)
        Me.MIN.TabIndex = 37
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
        Me.TabPage3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage3.Controls.Add(Me.Panel5)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage3.Size = New System.Drawing.Size(393, 241)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "RealTime"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.lblRealTime3)
        Me.Panel5.Controls.Add(Me.lblRealTime4Descr)
        Me.Panel5.Controls.Add(Me.BtnReal)
        Me.Panel5.Controls.Add(Me.lblRealTime3Descr)
        Me.Panel5.Controls.Add(Me.lblRealTime2Descr)
        Me.Panel5.Controls.Add(Me.lblRealTime1)
        Me.Panel5.Controls.Add(Me.lblRealTime2)
        Me.Panel5.Location = New System.Drawing.Point(6, 19)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(384, 213)
        Me.Panel5.TabIndex = 15
        '
        'BtnReal
        '
        Me.BtnReal.Location = New System.Drawing.Point(136, 116)
        Me.BtnReal.Name = "BtnReal"
        Me.BtnReal.Size = New System.Drawing.Size(96, 21)
        Me.BtnReal.TabIndex = 0
        Me.BtnReal.Text = "Read"
        Me.BtnReal.UseVisualStyleBackColor = True
        '
        'lblRealTime3Descr
        '
        Me.lblRealTime3Descr.Location = New System.Drawing.Point(89, 64)
        Me.lblRealTime3Descr.Name = "lblRealTime3Descr"
        Me.lblRealTime3Descr.Size = New System.Drawing.Size(104, 13)
        Me.lblRealTime3Descr.TabIndex = 18
        Me.lblRealTime3Descr.Text = "Digital Humid."
        Me.lblRealTime3Descr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRealTime2Descr
        '
        Me.lblRealTime2Descr.Location = New System.Drawing.Point(95, 35)
        Me.lblRealTime2Descr.Name = "lblRealTime2Descr"
        Me.lblRealTime2Descr.Size = New System.Drawing.Size(98, 13)
        Me.lblRealTime2Descr.TabIndex = 16
        Me.lblRealTime2Descr.Text = "Digital Temp."
        Me.lblRealTime2Descr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRealTime1
        '
        Me.lblRealTime1.AutoSize = True
        Me.lblRealTime1.Location = New System.Drawing.Point(212, 35)
        Me.lblRealTime1.Name = "lblRealTime1"
        Me.lblRealTime1.Size = New System.Drawing.Size(37, 13)
        Me.lblRealTime1.TabIndex = 8
        Me.lblRealTime1.Text = "Line1"
        Me.lblRealTime1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRealTime2
        '
        Me.lblRealTime2.AutoSize = True
        Me.lblRealTime2.Location = New System.Drawing.Point(212, 64)
        Me.lblRealTime2.Name = "lblRealTime2"
        Me.lblRealTime2.Size = New System.Drawing.Size(37, 13)
        Me.lblRealTime2.TabIndex = 8
        Me.lblRealTime2.Text = "Line2"
        Me.lblRealTime2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.ctlPPManufacturer)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(393, 241)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Manufacturer"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlPPManufacturer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPManufacturer.Controls.Add(Me.uctManufacturer1)
        Me.ctlPPManufacturer.Controls.Add(Me.Btnfirst)
        Me.ctlPPManufacturer.Controls.Add(Me.Btnclearfisrt)
        Me.ctlPPManufacturer.Controls.Add(Me.BtnFlash)
        Me.ctlPPManufacturer.Controls.Add(Me.CKclearfirst)
        Me.ctlPPManufacturer.Controls.Add(Me.Cksetfirst)
        Me.ctlPPManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPManufacturer.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPManufacturer.Name = "ctlPPManufacturer"
        Me.ctlPPManufacturer.PPPassword = "maec"
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(387, 235)
        Me.ctlPPManufacturer.TabIndex = 1
        '
        'Cksetfirst
        '
        Me.Cksetfirst.AutoSize = True
        Me.Cksetfirst.Location = New System.Drawing.Point(32, 147)
        Me.Cksetfirst.Name = "Cksetfirst"
        Me.Cksetfirst.Size = New System.Drawing.Size(15, 14)
        Me.Cksetfirst.TabIndex = 9
        Me.Cksetfirst.UseVisualStyleBackColor = True
        '
        'CKclearfirst
        '
        Me.CKclearfirst.AutoSize = True
        Me.CKclearfirst.Location = New System.Drawing.Point(235, 147)
        Me.CKclearfirst.Name = "CKclearfirst"
        Me.CKclearfirst.Size = New System.Drawing.Size(15, 14)
        Me.CKclearfirst.TabIndex = 8
        Me.CKclearfirst.UseVisualStyleBackColor = True
        '
        'BtnFlash
        '
        Me.BtnFlash.Location = New System.Drawing.Point(151, 185)
        Me.BtnFlash.Name = "BtnFlash"
        Me.BtnFlash.Size = New System.Drawing.Size(107, 23)
        Me.BtnFlash.TabIndex = 7
        Me.BtnFlash.Text = "Read Flash"
        Me.BtnFlash.UseVisualStyleBackColor = True
        '
        'Btnclearfisrt
        '
        Me.Btnclearfisrt.Location = New System.Drawing.Point(256, 142)
        Me.Btnclearfisrt.Name = "Btnclearfisrt"
        Me.Btnclearfisrt.Size = New System.Drawing.Size(113, 22)
        Me.Btnclearfisrt.TabIndex = 6
        Me.Btnclearfisrt.Text = "Clear First"
        Me.Btnclearfisrt.UseVisualStyleBackColor = True
        '
        'Btnfirst
        '
        Me.Btnfirst.Location = New System.Drawing.Point(54, 142)
        Me.Btnfirst.Name = "Btnfirst"
        Me.Btnfirst.Size = New System.Drawing.Size(100, 23)
        Me.Btnfirst.TabIndex = 5
        Me.Btnfirst.Text = "Set First"
        Me.Btnfirst.UseVisualStyleBackColor = True
        '
        'uctManufacturer1
        '
        Me.uctManufacturer1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.uctManufacturer1.Location = New System.Drawing.Point(70, 27)
        Me.uctManufacturer1.MFFirmwareVersion = ""
        Me.uctManufacturer1.MFSerialNumber = ""
        Me.uctManufacturer1.Name = "uctManufacturer1"
        Me.uctManufacturer1.Size = New System.Drawing.Size(250, 109)
        Me.uctManufacturer1.TabIndex = 4
        '
        'lblRealTime4Descr
        '
        Me.lblRealTime4Descr.Location = New System.Drawing.Point(95, 89)
        Me.lblRealTime4Descr.Name = "lblRealTime4Descr"
        Me.lblRealTime4Descr.Size = New System.Drawing.Size(98, 13)
        Me.lblRealTime4Descr.TabIndex = 19
        Me.lblRealTime4Descr.Text = "Digital Temp. 3"
        Me.lblRealTime4Descr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblRealTime3
        '
        Me.lblRealTime3.AutoSize = True
        Me.lblRealTime3.Location = New System.Drawing.Point(212, 89)
        Me.lblRealTime3.Name = "lblRealTime3"
        Me.lblRealTime3.Size = New System.Drawing.Size(37, 13)
        Me.lblRealTime3.TabIndex = 20
        Me.lblRealTime3.Text = "Line3"
        Me.lblRealTime3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'fSM1TCPPROBEETH
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(565, 316)
        Me.Controls.Add(Me.TabControl1)
        Me.Name = "fSM1TCPPROBEETH"
        Me.Text = "fSM1TCPPROBEETH"
        Me.Controls.SetChildIndex(Me.pctHeader, 0)
        Me.Controls.SetChildIndex(Me.lblHeader, 0)
        Me.Controls.SetChildIndex(Me.TabControl1, 0)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.Panel5.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnSetTc As System.Windows.Forms.Button
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents SEC As System.Windows.Forms.NumericUpDown
    Friend WithEvents MIN As System.Windows.Forms.NumericUpDown
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents lblTimePC As System.Windows.Forms.Label
    Friend WithEvents btnSync As System.Windows.Forms.Button
    Private WithEvents lblTimeDevice As System.Windows.Forms.Label
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents ctlPPManufacturer As CALRAVEL.Controls.ctlProtectedPanel
    Friend WithEvents uctManufacturer1 As CALRAVEL.Controls.uctManufacturer
    Friend WithEvents Btnclearfisrt As System.Windows.Forms.Button
    Friend WithEvents Btnfirst As System.Windows.Forms.Button
    Friend WithEvents BtnFlash As System.Windows.Forms.Button
    Friend WithEvents TabPage3 As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents BtnReal As System.Windows.Forms.Button
    Private WithEvents lblRealTime3Descr As System.Windows.Forms.Label
    Private WithEvents lblRealTime2Descr As System.Windows.Forms.Label
    Private WithEvents lblRealTime1 As System.Windows.Forms.Label
    Private WithEvents lblRealTime2 As System.Windows.Forms.Label
    Friend WithEvents Cksetfirst As System.Windows.Forms.CheckBox
    Friend WithEvents CKclearfirst As System.Windows.Forms.CheckBox
    Private WithEvents lblRealTime3 As System.Windows.Forms.Label
    Private WithEvents lblRealTime4Descr As System.Windows.Forms.Label
End Class
