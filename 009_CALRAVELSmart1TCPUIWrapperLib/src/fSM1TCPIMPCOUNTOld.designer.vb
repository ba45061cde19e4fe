Partial Class fSM1TCPIMPCOUNTOld
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcDevice = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.HOUR = New System.Windows.Forms.NumericUpDown()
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
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.Label34 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.Label36 = New System.Windows.Forms.Label()
        Me.Label37 = New System.Windows.Forms.Label()
        Me.Label38 = New System.Windows.Forms.Label()
        Me.Label39 = New System.Windows.Forms.Label()
        Me.lMean1 = New System.Windows.Forms.Label()
        Me.lMean2 = New System.Windows.Forms.Label()
        Me.lMean3 = New System.Windows.Forms.Label()
        Me.lMean4 = New System.Windows.Forms.Label()
        Me.lTotal1 = New System.Windows.Forms.Label()
        Me.lTotal2 = New System.Windows.Forms.Label()
        Me.lTotal3 = New System.Windows.Forms.Label()
        Me.lTotal4 = New System.Windows.Forms.Label()
        Me.lMeanRT1 = New System.Windows.Forms.Label()
        Me.lMeanRT2 = New System.Windows.Forms.Label()
        Me.lMeanRT3 = New System.Windows.Forms.Label()
        Me.lMeanRT4 = New System.Windows.Forms.Label()
        Me.lTotalRes1 = New System.Windows.Forms.Label()
        Me.lTotalRes2 = New System.Windows.Forms.Label()
        Me.lTotalRes3 = New System.Windows.Forms.Label()
        Me.lTotalRes4 = New System.Windows.Forms.Label()
        Me.BtnReal = New System.Windows.Forms.Button()
        Me.TabPage4 = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
        Me.TimeFactorM2 = New System.Windows.Forms.TextBox()
        Me.TimeFactorH3 = New System.Windows.Forms.TextBox()
        Me.TimeFactorH2 = New System.Windows.Forms.TextBox()
        Me.CbDaily4 = New System.Windows.Forms.CheckBox()
        Me.CbDaily2 = New System.Windows.Forms.CheckBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TimeFactorH1 = New System.Windows.Forms.TextBox()
        Me.TimeFactorM1 = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.CbDaily1 = New System.Windows.Forms.CheckBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.CbType1 = New System.Windows.Forms.ComboBox()
        Me.CbType3 = New System.Windows.Forms.ComboBox()
        Me.CbType4 = New System.Windows.Forms.ComboBox()
        Me.K1factor = New System.Windows.Forms.TextBox()
        Me.K2factor = New System.Windows.Forms.TextBox()
        Me.K3factor = New System.Windows.Forms.TextBox()
        Me.CbType2 = New System.Windows.Forms.ComboBox()
        Me.K4factor = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CbDaily3 = New System.Windows.Forms.CheckBox()
        Me.TimeFactorH4 = New System.Windows.Forms.TextBox()
        Me.TimeFactorM3 = New System.Windows.Forms.TextBox()
        Me.TimeFactorM4 = New System.Windows.Forms.TextBox()
        Me.BtnReadK = New System.Windows.Forms.Button()
        Me.BtnsetK = New System.Windows.Forms.Button()
        Me.TabPage5 = New System.Windows.Forms.TabPage()
        Me.ClearCountBtn = New System.Windows.Forms.Button()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.tpPrinter = New System.Windows.Forms.TabPage()
        Me.tbText2 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.tbText1 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.bReadPrinter = New System.Windows.Forms.Button()
        Me.bSetPrinter = New System.Windows.Forms.Button()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.cbEnTotal4 = New System.Windows.Forms.CheckBox()
        Me.cbEnTotal2 = New System.Windows.Forms.CheckBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.cbEnTotal1 = New System.Windows.Forms.CheckBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.cbEnTotal3 = New System.Windows.Forms.CheckBox()
        Me.cbEnable1 = New System.Windows.Forms.CheckBox()
        Me.cbEnable2 = New System.Windows.Forms.CheckBox()
        Me.cbEnable3 = New System.Windows.Forms.CheckBox()
        Me.cbEnable4 = New System.Windows.Forms.CheckBox()
        Me.cbEnMean1 = New System.Windows.Forms.CheckBox()
        Me.cbEnMean2 = New System.Windows.Forms.CheckBox()
        Me.cbEnMean3 = New System.Windows.Forms.CheckBox()
        Me.cbEnMean4 = New System.Windows.Forms.CheckBox()
        Me.cbEnMeanRT1 = New System.Windows.Forms.CheckBox()
        Me.cbEnTotalRes1 = New System.Windows.Forms.CheckBox()
        Me.cbEnMeanRT2 = New System.Windows.Forms.CheckBox()
        Me.cbEnTotalRes2 = New System.Windows.Forms.CheckBox()
        Me.cbEnMeanRT3 = New System.Windows.Forms.CheckBox()
        Me.cbEnTotalRes3 = New System.Windows.Forms.CheckBox()
        Me.cbEnMeanRT4 = New System.Windows.Forms.CheckBox()
        Me.cbEnTotalRes4 = New System.Windows.Forms.CheckBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.tbUM1 = New System.Windows.Forms.TextBox()
        Me.tbUM2 = New System.Windows.Forms.TextBox()
        Me.tbUM3 = New System.Windows.Forms.TextBox()
        Me.tbUM4 = New System.Windows.Forms.TextBox()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.ctlPPManufacturer = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.SetETH = New System.Windows.Forms.Button()
        Me.BtnFlash = New System.Windows.Forms.Button()
        Me.uctManufacturer1 = New CALRAVEL.Controls.uctManufacturer()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.EthTimeH = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.EthTimeM = New System.Windows.Forms.TextBox()
        Me.CbEthReset = New System.Windows.Forms.CheckBox()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tcDevice.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.HOUR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage3.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TabPage4.SuspendLayout()
        Me.TableLayoutPanel1.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.tpPrinter.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        Me.SuspendLayout()
        '
        'tcDevice
        '
        Me.tcDevice.Controls.Add(Me.TabPage1)
        Me.tcDevice.Controls.Add(Me.TabPage3)
        Me.tcDevice.Controls.Add(Me.TabPage4)
        Me.tcDevice.Controls.Add(Me.TabPage5)
        Me.tcDevice.Controls.Add(Me.tpPrinter)
        Me.tcDevice.Controls.Add(Me.TabPage2)
        Me.tcDevice.Location = New System.Drawing.Point(160, 50)
        Me.tcDevice.Name = "tcDevice"
        Me.tcDevice.SelectedIndex = 0
        Me.tcDevice.Size = New System.Drawing.Size(511, 267)
        Me.tcDevice.TabIndex = 8
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.Panel1)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(503, 241)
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
        Me.Panel1.Size = New System.Drawing.Size(497, 227)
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
        Me.GroupBox1.Size = New System.Drawing.Size(485, 225)
        Me.GroupBox1.TabIndex = 39
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Timer"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Label15)
        Me.GroupBox2.Controls.Add(Me.HOUR)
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
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(47, 23)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(34, 13)
        Me.Label15.TabIndex = 42
        Me.Label15.Text = "Hour"
        '
        'HOUR
        '
        Me.HOUR.Location = New System.Drawing.Point(36, 39)
        Me.HOUR.Name = "HOUR"
        Me.HOUR.Size = New System.Drawing.Size(49, 21)
        Me.HOUR.TabIndex = 41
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
        Me.Label4.Location = New System.Drawing.Point(124, 23)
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
        Me.MIN.Location = New System.Drawing.Point(113, 39)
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
        Me.btnSync.Location = New System.Drawing.Point(240, 26)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(124, 45)
        Me.btnSync.TabIndex = 35
        Me.btnSync.Text = "Set Device Time and Erase Memory"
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
        Me.TabPage3.Size = New System.Drawing.Size(503, 241)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "RealTime"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.Controls.Add(Me.TableLayoutPanel3)
        Me.Panel5.Controls.Add(Me.BtnReal)
        Me.Panel5.Location = New System.Drawing.Point(6, 19)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(491, 213)
        Me.Panel5.TabIndex = 15
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 124.0!))
        Me.TableLayoutPanel3.Controls.Add(Me.Label17, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label33, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label34, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label35, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label36, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.Label37, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.Label38, 0, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.Label39, 2, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean1, 1, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean2, 1, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean3, 1, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean4, 1, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotal1, 2, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotal2, 2, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotal3, 2, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotal4, 2, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.lMeanRT1, 3, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lMeanRT2, 3, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lMeanRT3, 3, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lMeanRT4, 3, 4)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotalRes1, 4, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotalRes2, 4, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotalRes3, 4, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.lTotalRes4, 4, 4)
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(5, 5)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 5
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(482, 141)
        Me.TableLayoutPanel3.TabIndex = 52
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(297, 1)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 27)
        Me.Label17.TabIndex = 47
        Me.Label17.Text = "Mean RT"
        Me.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label33
        '
        Me.Label33.AutoSize = True
        Me.Label33.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label33.Location = New System.Drawing.Point(388, 1)
        Me.Label33.Name = "Label33"
        Me.Label33.Size = New System.Drawing.Size(118, 27)
        Me.Label33.TabIndex = 45
        Me.Label33.Text = "Total Res."
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label34
        '
        Me.Label34.AutoSize = True
        Me.Label34.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label34.Location = New System.Drawing.Point(4, 85)
        Me.Label34.Name = "Label34"
        Me.Label34.Size = New System.Drawing.Size(104, 27)
        Me.Label34.TabIndex = 29
        Me.Label34.Text = "Counter 3"
        Me.Label34.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label35.Location = New System.Drawing.Point(115, 1)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(84, 27)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "Mean"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label36
        '
        Me.Label36.AutoSize = True
        Me.Label36.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label36.Location = New System.Drawing.Point(4, 57)
        Me.Label36.Name = "Label36"
        Me.Label36.Size = New System.Drawing.Size(104, 27)
        Me.Label36.TabIndex = 27
        Me.Label36.Text = "Counter 2"
        Me.Label36.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label37
        '
        Me.Label37.AutoSize = True
        Me.Label37.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label37.Location = New System.Drawing.Point(4, 29)
        Me.Label37.Name = "Label37"
        Me.Label37.Size = New System.Drawing.Size(104, 27)
        Me.Label37.TabIndex = 25
        Me.Label37.Text = "Counter 1"
        Me.Label37.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label38
        '
        Me.Label38.AutoSize = True
        Me.Label38.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label38.Location = New System.Drawing.Point(4, 113)
        Me.Label38.Name = "Label38"
        Me.Label38.Size = New System.Drawing.Size(104, 27)
        Me.Label38.TabIndex = 31
        Me.Label38.Text = "Counter 4"
        Me.Label38.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(206, 1)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(84, 27)
        Me.Label39.TabIndex = 38
        Me.Label39.Text = "Total"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean1
        '
        Me.lMean1.AutoSize = True
        Me.lMean1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean1.Location = New System.Drawing.Point(115, 29)
        Me.lMean1.Name = "lMean1"
        Me.lMean1.Size = New System.Drawing.Size(84, 27)
        Me.lMean1.TabIndex = 52
        Me.lMean1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean2
        '
        Me.lMean2.AutoSize = True
        Me.lMean2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean2.Location = New System.Drawing.Point(115, 57)
        Me.lMean2.Name = "lMean2"
        Me.lMean2.Size = New System.Drawing.Size(84, 27)
        Me.lMean2.TabIndex = 53
        Me.lMean2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean3
        '
        Me.lMean3.AutoSize = True
        Me.lMean3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean3.Location = New System.Drawing.Point(115, 85)
        Me.lMean3.Name = "lMean3"
        Me.lMean3.Size = New System.Drawing.Size(84, 27)
        Me.lMean3.TabIndex = 54
        Me.lMean3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean4
        '
        Me.lMean4.AutoSize = True
        Me.lMean4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean4.Location = New System.Drawing.Point(115, 113)
        Me.lMean4.Name = "lMean4"
        Me.lMean4.Size = New System.Drawing.Size(84, 27)
        Me.lMean4.TabIndex = 55
        Me.lMean4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal1
        '
        Me.lTotal1.AutoSize = True
        Me.lTotal1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal1.Location = New System.Drawing.Point(206, 29)
        Me.lTotal1.Name = "lTotal1"
        Me.lTotal1.Size = New System.Drawing.Size(84, 27)
        Me.lTotal1.TabIndex = 56
        Me.lTotal1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal2
        '
        Me.lTotal2.AutoSize = True
        Me.lTotal2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal2.Location = New System.Drawing.Point(206, 57)
        Me.lTotal2.Name = "lTotal2"
        Me.lTotal2.Size = New System.Drawing.Size(84, 27)
        Me.lTotal2.TabIndex = 57
        Me.lTotal2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal3
        '
        Me.lTotal3.AutoSize = True
        Me.lTotal3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal3.Location = New System.Drawing.Point(206, 85)
        Me.lTotal3.Name = "lTotal3"
        Me.lTotal3.Size = New System.Drawing.Size(84, 27)
        Me.lTotal3.TabIndex = 58
        Me.lTotal3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal4
        '
        Me.lTotal4.AutoSize = True
        Me.lTotal4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal4.Location = New System.Drawing.Point(206, 113)
        Me.lTotal4.Name = "lTotal4"
        Me.lTotal4.Size = New System.Drawing.Size(84, 27)
        Me.lTotal4.TabIndex = 59
        Me.lTotal4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT1
        '
        Me.lMeanRT1.AutoSize = True
        Me.lMeanRT1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT1.Location = New System.Drawing.Point(297, 29)
        Me.lMeanRT1.Name = "lMeanRT1"
        Me.lMeanRT1.Size = New System.Drawing.Size(84, 27)
        Me.lMeanRT1.TabIndex = 64
        Me.lMeanRT1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT2
        '
        Me.lMeanRT2.AutoSize = True
        Me.lMeanRT2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT2.Location = New System.Drawing.Point(297, 57)
        Me.lMeanRT2.Name = "lMeanRT2"
        Me.lMeanRT2.Size = New System.Drawing.Size(84, 27)
        Me.lMeanRT2.TabIndex = 65
        Me.lMeanRT2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT3
        '
        Me.lMeanRT3.AutoSize = True
        Me.lMeanRT3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT3.Location = New System.Drawing.Point(297, 85)
        Me.lMeanRT3.Name = "lMeanRT3"
        Me.lMeanRT3.Size = New System.Drawing.Size(84, 27)
        Me.lMeanRT3.TabIndex = 66
        Me.lMeanRT3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT4
        '
        Me.lMeanRT4.AutoSize = True
        Me.lMeanRT4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT4.Location = New System.Drawing.Point(297, 113)
        Me.lMeanRT4.Name = "lMeanRT4"
        Me.lMeanRT4.Size = New System.Drawing.Size(84, 27)
        Me.lMeanRT4.TabIndex = 67
        Me.lMeanRT4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes1
        '
        Me.lTotalRes1.AutoSize = True
        Me.lTotalRes1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes1.Location = New System.Drawing.Point(388, 29)
        Me.lTotalRes1.Name = "lTotalRes1"
        Me.lTotalRes1.Size = New System.Drawing.Size(118, 27)
        Me.lTotalRes1.TabIndex = 68
        Me.lTotalRes1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes2
        '
        Me.lTotalRes2.AutoSize = True
        Me.lTotalRes2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes2.Location = New System.Drawing.Point(388, 57)
        Me.lTotalRes2.Name = "lTotalRes2"
        Me.lTotalRes2.Size = New System.Drawing.Size(118, 27)
        Me.lTotalRes2.TabIndex = 69
        Me.lTotalRes2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes3
        '
        Me.lTotalRes3.AutoSize = True
        Me.lTotalRes3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes3.Location = New System.Drawing.Point(388, 85)
        Me.lTotalRes3.Name = "lTotalRes3"
        Me.lTotalRes3.Size = New System.Drawing.Size(118, 27)
        Me.lTotalRes3.TabIndex = 70
        Me.lTotalRes3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes4
        '
        Me.lTotalRes4.AutoSize = True
        Me.lTotalRes4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes4.Location = New System.Drawing.Point(388, 113)
        Me.lTotalRes4.Name = "lTotalRes4"
        Me.lTotalRes4.Size = New System.Drawing.Size(118, 27)
        Me.lTotalRes4.TabIndex = 71
        Me.lTotalRes4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'BtnReal
        '
        Me.BtnReal.Location = New System.Drawing.Point(381, 178)
        Me.BtnReal.Name = "BtnReal"
        Me.BtnReal.Size = New System.Drawing.Size(96, 21)
        Me.BtnReal.TabIndex = 0
        Me.BtnReal.Text = "Read"
        Me.BtnReal.UseVisualStyleBackColor = True
        '
        'TabPage4
        '
        Me.TabPage4.Controls.Add(Me.TableLayoutPanel1)
        Me.TabPage4.Controls.Add(Me.BtnReadK)
        Me.TabPage4.Controls.Add(Me.BtnsetK)
        Me.TabPage4.Location = New System.Drawing.Point(4, 22)
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage4.Size = New System.Drawing.Size(503, 241)
        Me.TabPage4.TabIndex = 3
        Me.TabPage4.Text = "Setting"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel1.ColumnCount = 6
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 60.0!))
        Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 93.0!))
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorM2, 5, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorH3, 4, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorH2, 4, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.CbDaily4, 3, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.CbDaily2, 3, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label21, 3, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorH1, 4, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorM1, 5, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label14, 4, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label13, 5, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CbDaily1, 3, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label8, 0, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CbType1, 1, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.CbType3, 1, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CbType4, 1, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.K1factor, 2, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.K2factor, 2, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.K3factor, 2, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.CbType2, 1, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.K4factor, 2, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label20, 1, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Label7, 0, 2)
        Me.TableLayoutPanel1.Controls.Add(Me.Label6, 0, 1)
        Me.TableLayoutPanel1.Controls.Add(Me.Label9, 0, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.Label1, 2, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.CbDaily3, 3, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorH4, 4, 4)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorM3, 5, 3)
        Me.TableLayoutPanel1.Controls.Add(Me.TimeFactorM4, 5, 4)
        Me.TableLayoutPanel1.Location = New System.Drawing.Point(15, 18)
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        Me.TableLayoutPanel1.RowCount = 5
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel1.Size = New System.Drawing.Size(469, 141)
        Me.TableLayoutPanel1.TabIndex = 50
        '
        'TimeFactorM2
        '
        Me.TimeFactorM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM2.Location = New System.Drawing.Point(409, 60)
        Me.TimeFactorM2.Name = "TimeFactorM2"
        Me.TimeFactorM2.Size = New System.Drawing.Size(87, 21)
        Me.TimeFactorM2.TabIndex = 51
        '
        'TimeFactorH3
        '
        Me.TimeFactorH3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH3.Location = New System.Drawing.Point(348, 88)
        Me.TimeFactorH3.Name = "TimeFactorH3"
        Me.TimeFactorH3.Size = New System.Drawing.Size(54, 21)
        Me.TimeFactorH3.TabIndex = 51
        '
        'TimeFactorH2
        '
        Me.TimeFactorH2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH2.Location = New System.Drawing.Point(348, 60)
        Me.TimeFactorH2.Name = "TimeFactorH2"
        Me.TimeFactorH2.Size = New System.Drawing.Size(54, 21)
        Me.TimeFactorH2.TabIndex = 51
        '
        'CbDaily4
        '
        Me.CbDaily4.AutoSize = True
        Me.CbDaily4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily4.Location = New System.Drawing.Point(267, 116)
        Me.CbDaily4.Name = "CbDaily4"
        Me.CbDaily4.Size = New System.Drawing.Size(74, 21)
        Me.CbDaily4.TabIndex = 51
        Me.CbDaily4.UseVisualStyleBackColor = True
        '
        'CbDaily2
        '
        Me.CbDaily2.AutoSize = True
        Me.CbDaily2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily2.Location = New System.Drawing.Point(267, 60)
        Me.CbDaily2.Name = "CbDaily2"
        Me.CbDaily2.Size = New System.Drawing.Size(74, 21)
        Me.CbDaily2.TabIndex = 51
        Me.CbDaily2.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label21.Location = New System.Drawing.Point(267, 1)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(74, 27)
        Me.Label21.TabIndex = 51
        Me.Label21.Text = "Daily Mode"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TimeFactorH1
        '
        Me.TimeFactorH1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH1.Location = New System.Drawing.Point(348, 32)
        Me.TimeFactorH1.Name = "TimeFactorH1"
        Me.TimeFactorH1.Size = New System.Drawing.Size(54, 21)
        Me.TimeFactorH1.TabIndex = 46
        '
        'TimeFactorM1
        '
        Me.TimeFactorM1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM1.Location = New System.Drawing.Point(409, 32)
        Me.TimeFactorM1.Name = "TimeFactorM1"
        Me.TimeFactorM1.Size = New System.Drawing.Size(87, 21)
        Me.TimeFactorM1.TabIndex = 43
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(348, 1)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(54, 27)
        Me.Label14.TabIndex = 47
        Me.Label14.Text = "Hour"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(409, 1)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(87, 27)
        Me.Label13.TabIndex = 45
        Me.Label13.Text = "Min"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbDaily1
        '
        Me.CbDaily1.AutoSize = True
        Me.CbDaily1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily1.Location = New System.Drawing.Point(267, 32)
        Me.CbDaily1.Name = "CbDaily1"
        Me.CbDaily1.Size = New System.Drawing.Size(74, 21)
        Me.CbDaily1.TabIndex = 48
        Me.CbDaily1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(4, 85)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(94, 27)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Counter 3"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbType1
        '
        Me.CbType1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType1.FormattingEnabled = True
        Me.CbType1.Location = New System.Drawing.Point(105, 32)
        Me.CbType1.Name = "CbType1"
        Me.CbType1.Size = New System.Drawing.Size(94, 21)
        Me.CbType1.TabIndex = 26
        '
        'CbType3
        '
        Me.CbType3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType3.FormattingEnabled = True
        Me.CbType3.Location = New System.Drawing.Point(105, 88)
        Me.CbType3.Name = "CbType3"
        Me.CbType3.Size = New System.Drawing.Size(94, 21)
        Me.CbType3.TabIndex = 40
        '
        'CbType4
        '
        Me.CbType4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType4.FormattingEnabled = True
        Me.CbType4.Location = New System.Drawing.Point(105, 116)
        Me.CbType4.Name = "CbType4"
        Me.CbType4.Size = New System.Drawing.Size(94, 21)
        Me.CbType4.TabIndex = 41
        '
        'K1factor
        '
        Me.K1factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K1factor.Location = New System.Drawing.Point(206, 32)
        Me.K1factor.Name = "K1factor"
        Me.K1factor.Size = New System.Drawing.Size(54, 21)
        Me.K1factor.TabIndex = 34
        '
        'K2factor
        '
        Me.K2factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K2factor.Location = New System.Drawing.Point(206, 60)
        Me.K2factor.Name = "K2factor"
        Me.K2factor.Size = New System.Drawing.Size(54, 21)
        Me.K2factor.TabIndex = 35
        '
        'K3factor
        '
        Me.K3factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K3factor.Location = New System.Drawing.Point(206, 88)
        Me.K3factor.Name = "K3factor"
        Me.K3factor.Size = New System.Drawing.Size(54, 21)
        Me.K3factor.TabIndex = 36
        '
        'CbType2
        '
        Me.CbType2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType2.FormattingEnabled = True
        Me.CbType2.Location = New System.Drawing.Point(105, 60)
        Me.CbType2.Name = "CbType2"
        Me.CbType2.Size = New System.Drawing.Size(94, 21)
        Me.CbType2.TabIndex = 39
        '
        'K4factor
        '
        Me.K4factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K4factor.Location = New System.Drawing.Point(206, 116)
        Me.K4factor.Name = "K4factor"
        Me.K4factor.Size = New System.Drawing.Size(54, 21)
        Me.K4factor.TabIndex = 37
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Location = New System.Drawing.Point(105, 1)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(94, 27)
        Me.Label20.TabIndex = 49
        Me.Label20.Text = "Type"
        Me.Label20.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label7.Location = New System.Drawing.Point(4, 57)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(94, 27)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Counter 2"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(4, 29)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(94, 27)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Counter 1"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Location = New System.Drawing.Point(4, 113)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(94, 27)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "Counter 4"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(206, 1)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(54, 27)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "K factor"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbDaily3
        '
        Me.CbDaily3.AutoSize = True
        Me.CbDaily3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily3.Location = New System.Drawing.Point(267, 88)
        Me.CbDaily3.Name = "CbDaily3"
        Me.CbDaily3.Size = New System.Drawing.Size(74, 21)
        Me.CbDaily3.TabIndex = 52
        Me.CbDaily3.UseVisualStyleBackColor = True
        '
        'TimeFactorH4
        '
        Me.TimeFactorH4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH4.Location = New System.Drawing.Point(348, 116)
        Me.TimeFactorH4.Name = "TimeFactorH4"
        Me.TimeFactorH4.Size = New System.Drawing.Size(54, 21)
        Me.TimeFactorH4.TabIndex = 53
        '
        'TimeFactorM3
        '
        Me.TimeFactorM3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM3.Location = New System.Drawing.Point(409, 88)
        Me.TimeFactorM3.Name = "TimeFactorM3"
        Me.TimeFactorM3.Size = New System.Drawing.Size(87, 21)
        Me.TimeFactorM3.TabIndex = 54
        '
        'TimeFactorM4
        '
        Me.TimeFactorM4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM4.Location = New System.Drawing.Point(409, 116)
        Me.TimeFactorM4.Name = "TimeFactorM4"
        Me.TimeFactorM4.Size = New System.Drawing.Size(87, 21)
        Me.TimeFactorM4.TabIndex = 55
        '
        'BtnReadK
        '
        Me.BtnReadK.Location = New System.Drawing.Point(418, 207)
        Me.BtnReadK.Name = "BtnReadK"
        Me.BtnReadK.Size = New System.Drawing.Size(65, 23)
        Me.BtnReadK.TabIndex = 42
        Me.BtnReadK.Text = "Read"
        Me.BtnReadK.UseVisualStyleBackColor = True
        '
        'BtnsetK
        '
        Me.BtnsetK.Location = New System.Drawing.Point(184, 181)
        Me.BtnsetK.Name = "BtnsetK"
        Me.BtnsetK.Size = New System.Drawing.Size(130, 23)
        Me.BtnsetK.TabIndex = 33
        Me.BtnsetK.Text = "Set"
        Me.BtnsetK.UseVisualStyleBackColor = True
        '
        'TabPage5
        '
        Me.TabPage5.Controls.Add(Me.ClearCountBtn)
        Me.TabPage5.Controls.Add(Me.CheckBox4)
        Me.TabPage5.Controls.Add(Me.CheckBox3)
        Me.TabPage5.Controls.Add(Me.CheckBox2)
        Me.TabPage5.Controls.Add(Me.CheckBox1)
        Me.TabPage5.Location = New System.Drawing.Point(4, 22)
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage5.Size = New System.Drawing.Size(503, 241)
        Me.TabPage5.TabIndex = 4
        Me.TabPage5.Text = "Clear counter"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'ClearCountBtn
        '
        Me.ClearCountBtn.Location = New System.Drawing.Point(160, 138)
        Me.ClearCountBtn.Name = "ClearCountBtn"
        Me.ClearCountBtn.Size = New System.Drawing.Size(118, 23)
        Me.ClearCountBtn.TabIndex = 4
        Me.ClearCountBtn.Text = "Clear Counter"
        Me.ClearCountBtn.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.AutoSize = True
        Me.CheckBox4.Location = New System.Drawing.Point(160, 98)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(99, 17)
        Me.CheckBox4.TabIndex = 3
        Me.CheckBox4.Text = "Clear Counter 4"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.AutoSize = True
        Me.CheckBox3.Location = New System.Drawing.Point(160, 75)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(99, 17)
        Me.CheckBox3.TabIndex = 2
        Me.CheckBox3.Text = "Clear Counter 3"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox2
        '
        Me.CheckBox2.AutoSize = True
        Me.CheckBox2.Location = New System.Drawing.Point(160, 52)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(99, 17)
        Me.CheckBox2.TabIndex = 1
        Me.CheckBox2.Text = "Clear Counter 2"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox1
        '
        Me.CheckBox1.AutoSize = True
        Me.CheckBox1.Location = New System.Drawing.Point(160, 29)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(99, 17)
        Me.CheckBox1.TabIndex = 0
        Me.CheckBox1.Text = "Clear Counter 1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'tpPrinter
        '
        Me.tpPrinter.Controls.Add(Me.tbText2)
        Me.tpPrinter.Controls.Add(Me.Label32)
        Me.tpPrinter.Controls.Add(Me.tbText1)
        Me.tpPrinter.Controls.Add(Me.Label31)
        Me.tpPrinter.Controls.Add(Me.bReadPrinter)
        Me.tpPrinter.Controls.Add(Me.bSetPrinter)
        Me.tpPrinter.Controls.Add(Me.TableLayoutPanel2)
        Me.tpPrinter.Location = New System.Drawing.Point(4, 22)
        Me.tpPrinter.Name = "tpPrinter"
        Me.tpPrinter.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrinter.Size = New System.Drawing.Size(503, 241)
        Me.tpPrinter.TabIndex = 5
        Me.tpPrinter.Text = "Printer"
        Me.tpPrinter.UseVisualStyleBackColor = True
        '
        'tbText2
        '
        Me.tbText2.Location = New System.Drawing.Point(128, 33)
        Me.tbText2.MaxLength = 20
        Me.tbText2.Name = "tbText2"
        Me.tbText2.Size = New System.Drawing.Size(231, 21)
        Me.tbText2.TabIndex = 57
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(74, 36)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(48, 13)
        Me.Label32.TabIndex = 56
        Me.Label32.Text = "Text 2:"
        '
        'tbText1
        '
        Me.tbText1.Location = New System.Drawing.Point(128, 6)
        Me.tbText1.MaxLength = 20
        Me.tbText1.Name = "tbText1"
        Me.tbText1.Size = New System.Drawing.Size(231, 21)
        Me.tbText1.TabIndex = 55
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(74, 9)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(48, 13)
        Me.Label31.TabIndex = 54
        Me.Label31.Text = "Text 1:"
        '
        'bReadPrinter
        '
        Me.bReadPrinter.Location = New System.Drawing.Point(425, 209)
        Me.bReadPrinter.Name = "bReadPrinter"
        Me.bReadPrinter.Size = New System.Drawing.Size(65, 23)
        Me.bReadPrinter.TabIndex = 53
        Me.bReadPrinter.Text = "Read"
        Me.bReadPrinter.UseVisualStyleBackColor = True
        '
        'bSetPrinter
        '
        Me.bSetPrinter.Location = New System.Drawing.Point(171, 209)
        Me.bSetPrinter.Name = "bSetPrinter"
        Me.bSetPrinter.Size = New System.Drawing.Size(130, 23)
        Me.bSetPrinter.TabIndex = 52
        Me.bSetPrinter.Text = "Set"
        Me.bSetPrinter.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel2.ColumnCount = 7
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 55.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 91.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotal4, 3, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotal2, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label10, 3, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label22, 4, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label23, 5, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotal1, 3, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label24, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label25, 1, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.Label26, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label27, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label28, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label29, 2, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotal3, 3, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnable1, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnable2, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnable3, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnable4, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMean1, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMean2, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMean3, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMean4, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMeanRT1, 4, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotalRes1, 5, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMeanRT2, 4, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotalRes2, 5, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMeanRT3, 4, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotalRes3, 5, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnMeanRT4, 4, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.cbEnTotalRes4, 5, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.Label30, 6, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.tbUM1, 6, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.tbUM2, 6, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.tbUM3, 6, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.tbUM4, 6, 4)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(7, 62)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 5
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(488, 141)
        Me.TableLayoutPanel2.TabIndex = 51
        '
        'cbEnTotal4
        '
        Me.cbEnTotal4.AutoSize = True
        Me.cbEnTotal4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotal4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotal4.Location = New System.Drawing.Point(212, 116)
        Me.cbEnTotal4.Name = "cbEnTotal4"
        Me.cbEnTotal4.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotal4.TabIndex = 51
        Me.cbEnTotal4.UseVisualStyleBackColor = True
        '
        'cbEnTotal2
        '
        Me.cbEnTotal2.AutoSize = True
        Me.cbEnTotal2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotal2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotal2.Location = New System.Drawing.Point(212, 60)
        Me.cbEnTotal2.Name = "cbEnTotal2"
        Me.cbEnTotal2.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotal2.TabIndex = 51
        Me.cbEnTotal2.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label10.Location = New System.Drawing.Point(212, 1)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(64, 27)
        Me.Label10.TabIndex = 51
        Me.Label10.Text = "En. Total"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label22.Location = New System.Drawing.Point(283, 1)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(64, 27)
        Me.Label22.TabIndex = 47
        Me.Label22.Text = "En. Mean RT"
        Me.Label22.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label23.Location = New System.Drawing.Point(354, 1)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(64, 27)
        Me.Label23.TabIndex = 45
        Me.Label23.Text = "En. Total Res."
        Me.Label23.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbEnTotal1
        '
        Me.cbEnTotal1.AutoSize = True
        Me.cbEnTotal1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotal1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotal1.Location = New System.Drawing.Point(212, 32)
        Me.cbEnTotal1.Name = "cbEnTotal1"
        Me.cbEnTotal1.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotal1.TabIndex = 48
        Me.cbEnTotal1.UseVisualStyleBackColor = True
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label24.Location = New System.Drawing.Point(4, 85)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(74, 27)
        Me.Label24.TabIndex = 29
        Me.Label24.Text = "Counter 3"
        Me.Label24.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label25.Location = New System.Drawing.Point(85, 1)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(49, 27)
        Me.Label25.TabIndex = 49
        Me.Label25.Text = "Enable"
        Me.Label25.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label26.Location = New System.Drawing.Point(4, 57)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(74, 27)
        Me.Label26.TabIndex = 27
        Me.Label26.Text = "Counter 2"
        Me.Label26.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label27.Location = New System.Drawing.Point(4, 29)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(74, 27)
        Me.Label27.TabIndex = 25
        Me.Label27.Text = "Counter 1"
        Me.Label27.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label28.Location = New System.Drawing.Point(4, 113)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(74, 27)
        Me.Label28.TabIndex = 31
        Me.Label28.Text = "Counter 4"
        Me.Label28.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label29.Location = New System.Drawing.Point(141, 1)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(64, 27)
        Me.Label29.TabIndex = 38
        Me.Label29.Text = "En. Mean"
        Me.Label29.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'cbEnTotal3
        '
        Me.cbEnTotal3.AutoSize = True
        Me.cbEnTotal3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotal3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotal3.Location = New System.Drawing.Point(212, 88)
        Me.cbEnTotal3.Name = "cbEnTotal3"
        Me.cbEnTotal3.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotal3.TabIndex = 52
        Me.cbEnTotal3.UseVisualStyleBackColor = True
        '
        'cbEnable1
        '
        Me.cbEnable1.AutoSize = True
        Me.cbEnable1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnable1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnable1.Location = New System.Drawing.Point(85, 32)
        Me.cbEnable1.Name = "cbEnable1"
        Me.cbEnable1.Size = New System.Drawing.Size(49, 21)
        Me.cbEnable1.TabIndex = 53
        Me.cbEnable1.UseVisualStyleBackColor = True
        '
        'cbEnable2
        '
        Me.cbEnable2.AutoSize = True
        Me.cbEnable2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnable2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnable2.Location = New System.Drawing.Point(85, 60)
        Me.cbEnable2.Name = "cbEnable2"
        Me.cbEnable2.Size = New System.Drawing.Size(49, 21)
        Me.cbEnable2.TabIndex = 54
        Me.cbEnable2.UseVisualStyleBackColor = True
        '
        'cbEnable3
        '
        Me.cbEnable3.AutoSize = True
        Me.cbEnable3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnable3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnable3.Location = New System.Drawing.Point(85, 88)
        Me.cbEnable3.Name = "cbEnable3"
        Me.cbEnable3.Size = New System.Drawing.Size(49, 21)
        Me.cbEnable3.TabIndex = 55
        Me.cbEnable3.UseVisualStyleBackColor = True
        '
        'cbEnable4
        '
        Me.cbEnable4.AutoSize = True
        Me.cbEnable4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnable4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnable4.Location = New System.Drawing.Point(85, 116)
        Me.cbEnable4.Name = "cbEnable4"
        Me.cbEnable4.Size = New System.Drawing.Size(49, 21)
        Me.cbEnable4.TabIndex = 56
        Me.cbEnable4.UseVisualStyleBackColor = True
        '
        'cbEnMean1
        '
        Me.cbEnMean1.AutoSize = True
        Me.cbEnMean1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMean1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMean1.Location = New System.Drawing.Point(141, 32)
        Me.cbEnMean1.Name = "cbEnMean1"
        Me.cbEnMean1.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMean1.TabIndex = 57
        Me.cbEnMean1.UseVisualStyleBackColor = True
        '
        'cbEnMean2
        '
        Me.cbEnMean2.AutoSize = True
        Me.cbEnMean2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMean2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMean2.Location = New System.Drawing.Point(141, 60)
        Me.cbEnMean2.Name = "cbEnMean2"
        Me.cbEnMean2.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMean2.TabIndex = 58
        Me.cbEnMean2.UseVisualStyleBackColor = True
        '
        'cbEnMean3
        '
        Me.cbEnMean3.AutoSize = True
        Me.cbEnMean3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMean3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMean3.Location = New System.Drawing.Point(141, 88)
        Me.cbEnMean3.Name = "cbEnMean3"
        Me.cbEnMean3.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMean3.TabIndex = 59
        Me.cbEnMean3.UseVisualStyleBackColor = True
        '
        'cbEnMean4
        '
        Me.cbEnMean4.AutoSize = True
        Me.cbEnMean4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMean4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMean4.Location = New System.Drawing.Point(141, 116)
        Me.cbEnMean4.Name = "cbEnMean4"
        Me.cbEnMean4.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMean4.TabIndex = 60
        Me.cbEnMean4.UseVisualStyleBackColor = True
        '
        'cbEnMeanRT1
        '
        Me.cbEnMeanRT1.AutoSize = True
        Me.cbEnMeanRT1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMeanRT1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMeanRT1.Location = New System.Drawing.Point(283, 32)
        Me.cbEnMeanRT1.Name = "cbEnMeanRT1"
        Me.cbEnMeanRT1.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMeanRT1.TabIndex = 61
        Me.cbEnMeanRT1.UseVisualStyleBackColor = True
        '
        'cbEnTotalRes1
        '
        Me.cbEnTotalRes1.AutoSize = True
        Me.cbEnTotalRes1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotalRes1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotalRes1.Location = New System.Drawing.Point(354, 32)
        Me.cbEnTotalRes1.Name = "cbEnTotalRes1"
        Me.cbEnTotalRes1.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotalRes1.TabIndex = 62
        Me.cbEnTotalRes1.UseVisualStyleBackColor = True
        '
        'cbEnMeanRT2
        '
        Me.cbEnMeanRT2.AutoSize = True
        Me.cbEnMeanRT2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMeanRT2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMeanRT2.Location = New System.Drawing.Point(283, 60)
        Me.cbEnMeanRT2.Name = "cbEnMeanRT2"
        Me.cbEnMeanRT2.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMeanRT2.TabIndex = 63
        Me.cbEnMeanRT2.UseVisualStyleBackColor = True
        '
        'cbEnTotalRes2
        '
        Me.cbEnTotalRes2.AutoSize = True
        Me.cbEnTotalRes2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotalRes2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotalRes2.Location = New System.Drawing.Point(354, 60)
        Me.cbEnTotalRes2.Name = "cbEnTotalRes2"
        Me.cbEnTotalRes2.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotalRes2.TabIndex = 64
        Me.cbEnTotalRes2.UseVisualStyleBackColor = True
        '
        'cbEnMeanRT3
        '
        Me.cbEnMeanRT3.AutoSize = True
        Me.cbEnMeanRT3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMeanRT3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMeanRT3.Location = New System.Drawing.Point(283, 88)
        Me.cbEnMeanRT3.Name = "cbEnMeanRT3"
        Me.cbEnMeanRT3.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMeanRT3.TabIndex = 65
        Me.cbEnMeanRT3.UseVisualStyleBackColor = True
        '
        'cbEnTotalRes3
        '
        Me.cbEnTotalRes3.AutoSize = True
        Me.cbEnTotalRes3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotalRes3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotalRes3.Location = New System.Drawing.Point(354, 88)
        Me.cbEnTotalRes3.Name = "cbEnTotalRes3"
        Me.cbEnTotalRes3.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotalRes3.TabIndex = 66
        Me.cbEnTotalRes3.UseVisualStyleBackColor = True
        '
        'cbEnMeanRT4
        '
        Me.cbEnMeanRT4.AutoSize = True
        Me.cbEnMeanRT4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnMeanRT4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnMeanRT4.Location = New System.Drawing.Point(283, 116)
        Me.cbEnMeanRT4.Name = "cbEnMeanRT4"
        Me.cbEnMeanRT4.Size = New System.Drawing.Size(64, 21)
        Me.cbEnMeanRT4.TabIndex = 67
        Me.cbEnMeanRT4.UseVisualStyleBackColor = True
        '
        'cbEnTotalRes4
        '
        Me.cbEnTotalRes4.AutoSize = True
        Me.cbEnTotalRes4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.cbEnTotalRes4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.cbEnTotalRes4.Location = New System.Drawing.Point(354, 116)
        Me.cbEnTotalRes4.Name = "cbEnTotalRes4"
        Me.cbEnTotalRes4.Size = New System.Drawing.Size(64, 21)
        Me.cbEnTotalRes4.TabIndex = 68
        Me.cbEnTotalRes4.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label30.Location = New System.Drawing.Point(425, 1)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(85, 27)
        Me.Label30.TabIndex = 69
        Me.Label30.Text = "UM"
        Me.Label30.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'tbUM1
        '
        Me.tbUM1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM1.Location = New System.Drawing.Point(425, 32)
        Me.tbUM1.MaxLength = 3
        Me.tbUM1.Name = "tbUM1"
        Me.tbUM1.Size = New System.Drawing.Size(85, 21)
        Me.tbUM1.TabIndex = 70
        '
        'tbUM2
        '
        Me.tbUM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM2.Location = New System.Drawing.Point(425, 60)
        Me.tbUM2.MaxLength = 3
        Me.tbUM2.Name = "tbUM2"
        Me.tbUM2.Size = New System.Drawing.Size(85, 21)
        Me.tbUM2.TabIndex = 71
        '
        'tbUM3
        '
        Me.tbUM3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM3.Location = New System.Drawing.Point(425, 88)
        Me.tbUM3.MaxLength = 3
        Me.tbUM3.Name = "tbUM3"
        Me.tbUM3.Size = New System.Drawing.Size(85, 21)
        Me.tbUM3.TabIndex = 72
        '
        'tbUM4
        '
        Me.tbUM4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM4.Location = New System.Drawing.Point(425, 116)
        Me.tbUM4.MaxLength = 3
        Me.tbUM4.Name = "tbUM4"
        Me.tbUM4.Size = New System.Drawing.Size(85, 21)
        Me.tbUM4.TabIndex = 73
        '
        'TabPage2
        '
        Me.TabPage2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.TabPage2.Controls.Add(Me.ctlPPManufacturer)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(503, 241)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Manufacturer"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlPPManufacturer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPManufacturer.ButtonText = "Ralravik Login"
        Me.ctlPPManufacturer.Controls.Add(Me.CbEthReset)
        Me.ctlPPManufacturer.Controls.Add(Me.EthTimeM)
        Me.ctlPPManufacturer.Controls.Add(Me.Label19)
        Me.ctlPPManufacturer.Controls.Add(Me.Label18)
        Me.ctlPPManufacturer.Controls.Add(Me.EthTimeH)
        Me.ctlPPManufacturer.Controls.Add(Me.Label16)
        Me.ctlPPManufacturer.Controls.Add(Me.uctManufacturer1)
        Me.ctlPPManufacturer.Controls.Add(Me.BtnFlash)
        Me.ctlPPManufacturer.Controls.Add(Me.SetETH)
        Me.ctlPPManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPManufacturer.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPManufacturer.Name = "ctlPPManufacturer"
        Me.ctlPPManufacturer.PPPassword = "PANEL_PASSWORD_PLACEHOLDER"
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(497, 235)
        Me.ctlPPManufacturer.TabIndex = 1
        '
        'SetETH
        '
        Me.SetETH.Location = New System.Drawing.Point(54, 202)
        Me.SetETH.Name = "SetETH"
        Me.SetETH.Size = New System.Drawing.Size(113, 23)
        Me.SetETH.TabIndex = 54
        Me.SetETH.Text = "Set ETH Reset"
        Me.SetETH.UseVisualStyleBackColor = True
        '
        'BtnFlash
        '
        Me.BtnFlash.Location = New System.Drawing.Point(262, 204)
        Me.BtnFlash.Name = "BtnFlash"
        Me.BtnFlash.Size = New System.Drawing.Size(107, 23)
        Me.BtnFlash.TabIndex = 7
        Me.BtnFlash.Text = "Read Flash"
        Me.BtnFlash.UseVisualStyleBackColor = True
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
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(114, 159)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(34, 13)
        Me.Label16.TabIndex = 52
        Me.Label16.Text = "Hour"
        '
        'EthTimeH
        '
        Me.EthTimeH.Location = New System.Drawing.Point(117, 175)
        Me.EthTimeH.Name = "EthTimeH"
        Me.EthTimeH.Size = New System.Drawing.Size(39, 21)
        Me.EthTimeH.TabIndex = 51
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(168, 159)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(26, 13)
        Me.Label18.TabIndex = 50
        Me.Label18.Text = "Min"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(12, 178)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(97, 13)
        Me.Label19.TabIndex = 49
        Me.Label19.Text = "ETH Time Reset"
        '
        'EthTimeM
        '
        Me.EthTimeM.Location = New System.Drawing.Point(171, 175)
        Me.EthTimeM.Name = "EthTimeM"
        Me.EthTimeM.Size = New System.Drawing.Size(39, 21)
        Me.EthTimeM.TabIndex = 48
        '
        'CbEthReset
        '
        Me.CbEthReset.AutoSize = True
        Me.CbEthReset.Checked = True
        Me.CbEthReset.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CbEthReset.Location = New System.Drawing.Point(15, 142)
        Me.CbEthReset.Name = "CbEthReset"
        Me.CbEthReset.Size = New System.Drawing.Size(126, 17)
        Me.CbEthReset.TabIndex = 53
        Me.CbEthReset.Text = "Enable ETH Reset"
        Me.CbEthReset.UseVisualStyleBackColor = True
        '
        'fSM1TCPIMPCOUNTOld
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(675, 314)
        Me.Controls.Add(Me.tcDevice)
        Me.Name = "fSM1TCPIMPCOUNTOld"
        Me.Text = "fSM1TCPIMPCOUNT"
        Me.Controls.SetChildIndex(Me.pctLogo, 0)
        Me.Controls.SetChildIndex(Me.tcDevice, 0)
        Me.Controls.SetChildIndex(Me.pctHeader, 0)
        Me.Controls.SetChildIndex(Me.lblHeader, 0)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tcDevice.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.HOUR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage3.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TabPage4.ResumeLayout(False)
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.TableLayoutPanel1.PerformLayout()
        Me.TabPage5.ResumeLayout(False)
        Me.TabPage5.PerformLayout()
        Me.tpPrinter.ResumeLayout(False)
        Me.tpPrinter.PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
