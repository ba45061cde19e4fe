Partial Class fSM1TCPImpCount
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.tpRealTime = New System.Windows.Forms.TabPage()
        Me.pRealTime = New System.Windows.Forms.Panel()
        Me.TableLayoutPanel3 = New System.Windows.Forms.TableLayoutPanel()
        Me.Label50 = New System.Windows.Forms.Label()
        Me.lMean6 = New System.Windows.Forms.Label()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.Label47 = New System.Windows.Forms.Label()
        Me.Label46 = New System.Windows.Forms.Label()
        Me.lMean5 = New System.Windows.Forms.Label()
        Me.lIn5 = New System.Windows.Forms.Label()
        Me.lIn6 = New System.Windows.Forms.Label()
        Me.Label42 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.Label33 = New System.Windows.Forms.Label()
        Me.lIn3 = New System.Windows.Forms.Label()
        Me.Label35 = New System.Windows.Forms.Label()
        Me.lIn2 = New System.Windows.Forms.Label()
        Me.lIn1 = New System.Windows.Forms.Label()
        Me.lIn4 = New System.Windows.Forms.Label()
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
        Me.bStartPolling = New System.Windows.Forms.Button()
        Me.TableLayoutPanel4 = New System.Windows.Forms.TableLayoutPanel()
        Me.lDevTimeDescr = New System.Windows.Forms.Label()
        Me.lDevTime = New System.Windows.Forms.Label()
        Me.bReadRT = New System.Windows.Forms.Button()
        Me.tpSetup = New System.Windows.Forms.TabPage()
        Me.ctlPPSetup = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.tbResH4 = New System.Windows.Forms.TextBox()
        Me.tbResH3 = New System.Windows.Forms.TextBox()
        Me.tbResH2 = New System.Windows.Forms.TextBox()
        Me.tbResH1 = New System.Windows.Forms.TextBox()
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
        Me.Label40 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.bReadSetup = New System.Windows.Forms.Button()
        Me.bWriteSetup = New System.Windows.Forms.Button()
        Me.tpDatalogger = New System.Windows.Forms.TabPage()
        Me.ctlPPDatalogger = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.gbRTC = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.lblTimePC = New System.Windows.Forms.Label()
        Me.btnSync = New System.Windows.Forms.Button()
        Me.lblTimeDevice = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.HOUR = New System.Windows.Forms.NumericUpDown()
        Me.BtnSetTc = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.SEC = New System.Windows.Forms.NumericUpDown()
        Me.MIN = New System.Windows.Forms.NumericUpDown()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tbSetCount4 = New System.Windows.Forms.TextBox()
        Me.tbSetCount3 = New System.Windows.Forms.TextBox()
        Me.tbSetCount2 = New System.Windows.Forms.TextBox()
        Me.tbSetCount1 = New System.Windows.Forms.TextBox()
        Me.ClearCountBtn = New System.Windows.Forms.Button()
        Me.cbClCount4 = New System.Windows.Forms.CheckBox()
        Me.cbClCount3 = New System.Windows.Forms.CheckBox()
        Me.cbClCount2 = New System.Windows.Forms.CheckBox()
        Me.cbClCount1 = New System.Windows.Forms.CheckBox()
        Me.tpPrinter = New System.Windows.Forms.TabPage()
        Me.ctlPPPrinter = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.cbEnPrinter = New System.Windows.Forms.CheckBox()
        Me.tbText2 = New System.Windows.Forms.TextBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.tbText1 = New System.Windows.Forms.TextBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.bReadPrinter = New System.Windows.Forms.Button()
        Me.bSetPrinter = New System.Windows.Forms.Button()
        Me.TableLayoutPanel5 = New System.Windows.Forms.TableLayoutPanel()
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
        Me.CbEthReset = New System.Windows.Forms.CheckBox()
        Me.EthTimeM = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.EthTimeH = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.BtnFlash = New System.Windows.Forms.Button()
        Me.SetETH = New System.Windows.Forms.Button()
        Me.ctlTabs.SuspendLayout()
        Me.tpInfo.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.ctlPPManufacturer, System.Windows.Forms.Control).SuspendLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpRealTime.SuspendLayout()
        Me.pRealTime.SuspendLayout()
        Me.TableLayoutPanel3.SuspendLayout()
        Me.TableLayoutPanel4.SuspendLayout()
        Me.tpSetup.SuspendLayout()
        CType(Me.ctlPPSetup, System.Windows.Forms.Control).SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.tpDatalogger.SuspendLayout()
        CType(Me.ctlPPDatalogger, System.Windows.Forms.Control).SuspendLayout()
        Me.gbRTC.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.HOUR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.tpPrinter.SuspendLayout()
        CType(Me.ctlPPPrinter, System.Windows.Forms.Control).SuspendLayout()
        Me.TableLayoutPanel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlTabs
        '
        Me.ctlTabs.Controls.Add(Me.tpRealTime)
        Me.ctlTabs.Controls.Add(Me.tpSetup)
        Me.ctlTabs.Controls.Add(Me.tpDatalogger)
        Me.ctlTabs.Controls.Add(Me.tpPrinter)
        Me.ctlTabs.Size = New System.Drawing.Size(547, 262)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpPrinter, 0)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpDatalogger, 0)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpSetup, 0)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpRealTime, 0)
        Me.ctlTabs.Controls.SetChildIndex(Me.tpInfo, 0)
        '
        'tpInfo
        '
        Me.tpInfo.Size = New System.Drawing.Size(539, 236)
        '
        'Panel3
        '
        Me.Panel3.Size = New System.Drawing.Size(533, 230)
        '
        'Panel6
        '
        Me.Panel6.Size = New System.Drawing.Size(523, 220)
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.Controls.Add(Me.CbEthReset)
        Me.ctlPPManufacturer.Controls.Add(Me.EthTimeM)
        Me.ctlPPManufacturer.Controls.Add(Me.Label19)
        Me.ctlPPManufacturer.Controls.Add(Me.Label18)
        Me.ctlPPManufacturer.Controls.Add(Me.EthTimeH)
        Me.ctlPPManufacturer.Controls.Add(Me.Label16)
        Me.ctlPPManufacturer.Controls.Add(Me.BtnFlash)
        Me.ctlPPManufacturer.Controls.Add(Me.SetETH)
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(539, 236)
        '
        'tpRealTime
        '
        Me.tpRealTime.Controls.Add(Me.pRealTime)
        Me.tpRealTime.Location = New System.Drawing.Point(4, 22)
        Me.tpRealTime.Name = "tpRealTime"
        Me.tpRealTime.Padding = New System.Windows.Forms.Padding(3)
        Me.tpRealTime.Size = New System.Drawing.Size(539, 236)
        Me.tpRealTime.TabIndex = 6
        Me.tpRealTime.Text = "Real Time"
        Me.tpRealTime.UseVisualStyleBackColor = True
        '
        'pRealTime
        '
        Me.pRealTime.BackColor = System.Drawing.Color.WhiteSmoke
        Me.pRealTime.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.pRealTime.Controls.Add(Me.TableLayoutPanel3)
        Me.pRealTime.Controls.Add(Me.bStartPolling)
        Me.pRealTime.Controls.Add(Me.TableLayoutPanel4)
        Me.pRealTime.Controls.Add(Me.bReadRT)
        Me.pRealTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pRealTime.Location = New System.Drawing.Point(3, 3)
        Me.pRealTime.Name = "pRealTime"
        Me.pRealTime.Size = New System.Drawing.Size(533, 230)
        Me.pRealTime.TabIndex = 32
        '
        'TableLayoutPanel3
        '
        Me.TableLayoutPanel3.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel3.ColumnCount = 5
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 90.0!))
        Me.TableLayoutPanel3.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel3.Controls.Add(Me.Label50, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean6, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.Label48, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.Label47, 0, 6)
        Me.TableLayoutPanel3.Controls.Add(Me.Label46, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.lMean5, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn5, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn6, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label42, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label12, 0, 5)
        Me.TableLayoutPanel3.Controls.Add(Me.Label17, 3, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.Label33, 4, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn3, 0, 3)
        Me.TableLayoutPanel3.Controls.Add(Me.Label35, 1, 0)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn2, 0, 2)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn1, 0, 1)
        Me.TableLayoutPanel3.Controls.Add(Me.lIn4, 0, 4)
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
        Me.TableLayoutPanel3.Location = New System.Drawing.Point(24, 33)
        Me.TableLayoutPanel3.Name = "TableLayoutPanel3"
        Me.TableLayoutPanel3.RowCount = 7
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanel3.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel3.Size = New System.Drawing.Size(479, 164)
        Me.TableLayoutPanel3.TabIndex = 58
        '
        'Label50
        '
        Me.Label50.AutoSize = True
        Me.Label50.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label50.Location = New System.Drawing.Point(206, 142)
        Me.Label50.Name = "Label50"
        Me.Label50.Size = New System.Drawing.Size(84, 21)
        Me.Label50.TabIndex = 81
        Me.Label50.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean6
        '
        Me.lMean6.AutoSize = True
        Me.lMean6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean6.Location = New System.Drawing.Point(115, 142)
        Me.lMean6.Name = "lMean6"
        Me.lMean6.Size = New System.Drawing.Size(84, 21)
        Me.lMean6.TabIndex = 80
        Me.lMean6.Text = "updating..."
        Me.lMean6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label48.Location = New System.Drawing.Point(388, 142)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(87, 21)
        Me.Label48.TabIndex = 79
        Me.Label48.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label47
        '
        Me.Label47.AutoSize = True
        Me.Label47.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label47.Location = New System.Drawing.Point(297, 142)
        Me.Label47.Name = "Label47"
        Me.Label47.Size = New System.Drawing.Size(84, 21)
        Me.Label47.TabIndex = 78
        Me.Label47.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label46
        '
        Me.Label46.AutoSize = True
        Me.Label46.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label46.Location = New System.Drawing.Point(206, 120)
        Me.Label46.Name = "Label46"
        Me.Label46.Size = New System.Drawing.Size(84, 21)
        Me.Label46.TabIndex = 77
        Me.Label46.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean5
        '
        Me.lMean5.AutoSize = True
        Me.lMean5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean5.Location = New System.Drawing.Point(115, 120)
        Me.lMean5.Name = "lMean5"
        Me.lMean5.Size = New System.Drawing.Size(84, 21)
        Me.lMean5.TabIndex = 76
        Me.lMean5.Text = "updating..."
        Me.lMean5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn5
        '
        Me.lIn5.AutoSize = True
        Me.lIn5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn5.Location = New System.Drawing.Point(4, 120)
        Me.lIn5.Name = "lIn5"
        Me.lIn5.Size = New System.Drawing.Size(104, 21)
        Me.lIn5.TabIndex = 75
        Me.lIn5.Text = "Digital Input 5"
        Me.lIn5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn6
        '
        Me.lIn6.AutoSize = True
        Me.lIn6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn6.Location = New System.Drawing.Point(4, 142)
        Me.lIn6.Name = "lIn6"
        Me.lIn6.Size = New System.Drawing.Size(104, 21)
        Me.lIn6.TabIndex = 74
        Me.lIn6.Text = "Digital Input 6"
        Me.lIn6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label42
        '
        Me.Label42.AutoSize = True
        Me.Label42.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label42.Location = New System.Drawing.Point(388, 120)
        Me.Label42.Name = "Label42"
        Me.Label42.Size = New System.Drawing.Size(87, 21)
        Me.Label42.TabIndex = 73
        Me.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label12.Location = New System.Drawing.Point(297, 120)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(84, 21)
        Me.Label12.TabIndex = 72
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label17.Location = New System.Drawing.Point(297, 1)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(84, 30)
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
        Me.Label33.Size = New System.Drawing.Size(87, 30)
        Me.Label33.TabIndex = 45
        Me.Label33.Text = "Total Res."
        Me.Label33.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn3
        '
        Me.lIn3.AutoSize = True
        Me.lIn3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn3.Location = New System.Drawing.Point(4, 76)
        Me.lIn3.Name = "lIn3"
        Me.lIn3.Size = New System.Drawing.Size(104, 21)
        Me.lIn3.TabIndex = 29
        Me.lIn3.Text = "Counter 3"
        Me.lIn3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label35
        '
        Me.Label35.AutoSize = True
        Me.Label35.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label35.Location = New System.Drawing.Point(115, 1)
        Me.Label35.Name = "Label35"
        Me.Label35.Size = New System.Drawing.Size(84, 30)
        Me.Label35.TabIndex = 49
        Me.Label35.Text = "Mean/Dig. State"
        Me.Label35.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn2
        '
        Me.lIn2.AutoSize = True
        Me.lIn2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn2.Location = New System.Drawing.Point(4, 54)
        Me.lIn2.Name = "lIn2"
        Me.lIn2.Size = New System.Drawing.Size(104, 21)
        Me.lIn2.TabIndex = 27
        Me.lIn2.Text = "Counter 2"
        Me.lIn2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn1
        '
        Me.lIn1.AutoSize = True
        Me.lIn1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn1.Location = New System.Drawing.Point(4, 32)
        Me.lIn1.Name = "lIn1"
        Me.lIn1.Size = New System.Drawing.Size(104, 21)
        Me.lIn1.TabIndex = 25
        Me.lIn1.Text = "Counter 1"
        Me.lIn1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lIn4
        '
        Me.lIn4.AutoSize = True
        Me.lIn4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lIn4.Location = New System.Drawing.Point(4, 98)
        Me.lIn4.Name = "lIn4"
        Me.lIn4.Size = New System.Drawing.Size(104, 21)
        Me.lIn4.TabIndex = 31
        Me.lIn4.Text = "Counter 4"
        Me.lIn4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label39
        '
        Me.Label39.AutoSize = True
        Me.Label39.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label39.Location = New System.Drawing.Point(206, 1)
        Me.Label39.Name = "Label39"
        Me.Label39.Size = New System.Drawing.Size(84, 30)
        Me.Label39.TabIndex = 38
        Me.Label39.Text = "Total"
        Me.Label39.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean1
        '
        Me.lMean1.AutoSize = True
        Me.lMean1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean1.Location = New System.Drawing.Point(115, 32)
        Me.lMean1.Name = "lMean1"
        Me.lMean1.Size = New System.Drawing.Size(84, 21)
        Me.lMean1.TabIndex = 52
        Me.lMean1.Text = "updating..."
        Me.lMean1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean2
        '
        Me.lMean2.AutoSize = True
        Me.lMean2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean2.Location = New System.Drawing.Point(115, 54)
        Me.lMean2.Name = "lMean2"
        Me.lMean2.Size = New System.Drawing.Size(84, 21)
        Me.lMean2.TabIndex = 53
        Me.lMean2.Text = "updating..."
        Me.lMean2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean3
        '
        Me.lMean3.AutoSize = True
        Me.lMean3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean3.Location = New System.Drawing.Point(115, 76)
        Me.lMean3.Name = "lMean3"
        Me.lMean3.Size = New System.Drawing.Size(84, 21)
        Me.lMean3.TabIndex = 54
        Me.lMean3.Text = "updating..."
        Me.lMean3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMean4
        '
        Me.lMean4.AutoSize = True
        Me.lMean4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMean4.Location = New System.Drawing.Point(115, 98)
        Me.lMean4.Name = "lMean4"
        Me.lMean4.Size = New System.Drawing.Size(84, 21)
        Me.lMean4.TabIndex = 55
        Me.lMean4.Text = "updating..."
        Me.lMean4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal1
        '
        Me.lTotal1.AutoSize = True
        Me.lTotal1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal1.Location = New System.Drawing.Point(206, 32)
        Me.lTotal1.Name = "lTotal1"
        Me.lTotal1.Size = New System.Drawing.Size(84, 21)
        Me.lTotal1.TabIndex = 56
        Me.lTotal1.Text = "updating..."
        Me.lTotal1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal2
        '
        Me.lTotal2.AutoSize = True
        Me.lTotal2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal2.Location = New System.Drawing.Point(206, 54)
        Me.lTotal2.Name = "lTotal2"
        Me.lTotal2.Size = New System.Drawing.Size(84, 21)
        Me.lTotal2.TabIndex = 57
        Me.lTotal2.Text = "updating..."
        Me.lTotal2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal3
        '
        Me.lTotal3.AutoSize = True
        Me.lTotal3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal3.Location = New System.Drawing.Point(206, 76)
        Me.lTotal3.Name = "lTotal3"
        Me.lTotal3.Size = New System.Drawing.Size(84, 21)
        Me.lTotal3.TabIndex = 58
        Me.lTotal3.Text = "updating..."
        Me.lTotal3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotal4
        '
        Me.lTotal4.AutoSize = True
        Me.lTotal4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotal4.Location = New System.Drawing.Point(206, 98)
        Me.lTotal4.Name = "lTotal4"
        Me.lTotal4.Size = New System.Drawing.Size(84, 21)
        Me.lTotal4.TabIndex = 59
        Me.lTotal4.Text = "updating..."
        Me.lTotal4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT1
        '
        Me.lMeanRT1.AutoSize = True
        Me.lMeanRT1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT1.Location = New System.Drawing.Point(297, 32)
        Me.lMeanRT1.Name = "lMeanRT1"
        Me.lMeanRT1.Size = New System.Drawing.Size(84, 21)
        Me.lMeanRT1.TabIndex = 64
        Me.lMeanRT1.Text = "updating..."
        Me.lMeanRT1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT2
        '
        Me.lMeanRT2.AutoSize = True
        Me.lMeanRT2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT2.Location = New System.Drawing.Point(297, 54)
        Me.lMeanRT2.Name = "lMeanRT2"
        Me.lMeanRT2.Size = New System.Drawing.Size(84, 21)
        Me.lMeanRT2.TabIndex = 65
        Me.lMeanRT2.Text = "updating..."
        Me.lMeanRT2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT3
        '
        Me.lMeanRT3.AutoSize = True
        Me.lMeanRT3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT3.Location = New System.Drawing.Point(297, 76)
        Me.lMeanRT3.Name = "lMeanRT3"
        Me.lMeanRT3.Size = New System.Drawing.Size(84, 21)
        Me.lMeanRT3.TabIndex = 66
        Me.lMeanRT3.Text = "updating..."
        Me.lMeanRT3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lMeanRT4
        '
        Me.lMeanRT4.AutoSize = True
        Me.lMeanRT4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lMeanRT4.Location = New System.Drawing.Point(297, 98)
        Me.lMeanRT4.Name = "lMeanRT4"
        Me.lMeanRT4.Size = New System.Drawing.Size(84, 21)
        Me.lMeanRT4.TabIndex = 67
        Me.lMeanRT4.Text = "updating..."
        Me.lMeanRT4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes1
        '
        Me.lTotalRes1.AutoSize = True
        Me.lTotalRes1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes1.Location = New System.Drawing.Point(388, 32)
        Me.lTotalRes1.Name = "lTotalRes1"
        Me.lTotalRes1.Size = New System.Drawing.Size(87, 21)
        Me.lTotalRes1.TabIndex = 68
        Me.lTotalRes1.Text = "updating..."
        Me.lTotalRes1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes2
        '
        Me.lTotalRes2.AutoSize = True
        Me.lTotalRes2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes2.Location = New System.Drawing.Point(388, 54)
        Me.lTotalRes2.Name = "lTotalRes2"
        Me.lTotalRes2.Size = New System.Drawing.Size(87, 21)
        Me.lTotalRes2.TabIndex = 69
        Me.lTotalRes2.Text = "updating..."
        Me.lTotalRes2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes3
        '
        Me.lTotalRes3.AutoSize = True
        Me.lTotalRes3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes3.Location = New System.Drawing.Point(388, 76)
        Me.lTotalRes3.Name = "lTotalRes3"
        Me.lTotalRes3.Size = New System.Drawing.Size(87, 21)
        Me.lTotalRes3.TabIndex = 70
        Me.lTotalRes3.Text = "updating..."
        Me.lTotalRes3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lTotalRes4
        '
        Me.lTotalRes4.AutoSize = True
        Me.lTotalRes4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lTotalRes4.Location = New System.Drawing.Point(388, 98)
        Me.lTotalRes4.Name = "lTotalRes4"
        Me.lTotalRes4.Size = New System.Drawing.Size(87, 21)
        Me.lTotalRes4.TabIndex = 71
        Me.lTotalRes4.Text = "updating..."
        Me.lTotalRes4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bStartPolling
        '
        Me.bStartPolling.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bStartPolling.BackColor = System.Drawing.SystemColors.Control
        Me.bStartPolling.Location = New System.Drawing.Point(262, 202)
        Me.bStartPolling.Name = "bStartPolling"
        Me.bStartPolling.Size = New System.Drawing.Size(135, 21)
        Me.bStartPolling.TabIndex = 57
        Me.bStartPolling.Text = "Start Polling"
        Me.bStartPolling.UseVisualStyleBackColor = False
        '
        'TableLayoutPanel4
        '
        Me.TableLayoutPanel4.ColumnCount = 2
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel4.Controls.Add(Me.lDevTimeDescr, 0, 0)
        Me.TableLayoutPanel4.Controls.Add(Me.lDevTime, 1, 0)
        Me.TableLayoutPanel4.Location = New System.Drawing.Point(22, 7)
        Me.TableLayoutPanel4.Name = "TableLayoutPanel4"
        Me.TableLayoutPanel4.RowCount = 1
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.TableLayoutPanel4.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 19.0!))
        Me.TableLayoutPanel4.Size = New System.Drawing.Size(477, 19)
        Me.TableLayoutPanel4.TabIndex = 29
        '
        'lDevTimeDescr
        '
        Me.lDevTimeDescr.AutoSize = True
        Me.lDevTimeDescr.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lDevTimeDescr.Location = New System.Drawing.Point(3, 0)
        Me.lDevTimeDescr.Name = "lDevTimeDescr"
        Me.lDevTimeDescr.Size = New System.Drawing.Size(232, 19)
        Me.lDevTimeDescr.TabIndex = 6
        Me.lDevTimeDescr.Text = "Device Time:"
        Me.lDevTimeDescr.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lDevTime
        '
        Me.lDevTime.AutoSize = True
        Me.lDevTime.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lDevTime.Location = New System.Drawing.Point(241, 0)
        Me.lDevTime.Name = "lDevTime"
        Me.lDevTime.Size = New System.Drawing.Size(233, 19)
        Me.lDevTime.TabIndex = 7
        Me.lDevTime.Text = "updating..."
        Me.lDevTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'bReadRT
        '
        Me.bReadRT.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bReadRT.Location = New System.Drawing.Point(430, 202)
        Me.bReadRT.Name = "bReadRT"
        Me.bReadRT.Size = New System.Drawing.Size(96, 21)
        Me.bReadRT.TabIndex = 28
        Me.bReadRT.Text = "Read"
        Me.bReadRT.UseVisualStyleBackColor = True
        '
        'tpSetup
        '
        Me.tpSetup.Controls.Add(Me.ctlPPSetup)
        Me.tpSetup.Location = New System.Drawing.Point(4, 22)
        Me.tpSetup.Name = "tpSetup"
        Me.tpSetup.Padding = New System.Windows.Forms.Padding(3)
        Me.tpSetup.Size = New System.Drawing.Size(539, 236)
        Me.tpSetup.TabIndex = 7
        Me.tpSetup.Text = "Setup"
        Me.tpSetup.UseVisualStyleBackColor = True
        '
        'ctlPPSetup
        '
        Me.ctlPPSetup.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPSetup.ButtonText = "Installer Login"
        Me.ctlPPSetup.Controls.Add(Me.bWriteSetup)
        Me.ctlPPSetup.Controls.Add(Me.bReadSetup)
        Me.ctlPPSetup.Controls.Add(Me.TableLayoutPanel2)
        Me.ctlPPSetup.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPSetup.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPSetup.Name = "ctlPPSetup"
        Me.ctlPPSetup.PPPassword = "INSTALLER_PASSWORD"
        Me.ctlPPSetup.Size = New System.Drawing.Size(533, 230)
        Me.ctlPPSetup.TabIndex = 1
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel2.ColumnCount = 7
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 100.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 50.0!))
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 83.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.tbResH4, 6, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.tbResH3, 6, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.tbResH2, 6, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.tbResH1, 6, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorM2, 5, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorH3, 4, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorH2, 4, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.CbDaily4, 3, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.CbDaily2, 3, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label21, 3, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorH1, 4, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorM1, 5, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label14, 4, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label13, 5, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.CbDaily1, 3, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label8, 0, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.CbType1, 1, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.CbType3, 1, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.CbType4, 1, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.K1factor, 2, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.K2factor, 2, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.K3factor, 2, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.CbType2, 1, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.K4factor, 2, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label20, 1, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label7, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.Label6, 0, 2)
        Me.TableLayoutPanel2.Controls.Add(Me.Label9, 0, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label1, 2, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.CbDaily3, 3, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorH4, 4, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorM3, 5, 4)
        Me.TableLayoutPanel2.Controls.Add(Me.TimeFactorM4, 5, 5)
        Me.TableLayoutPanel2.Controls.Add(Me.Label40, 6, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.Label11, 3, 0)
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(32, 16)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 6
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 27.0!))
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(468, 169)
        Me.TableLayoutPanel2.TabIndex = 51
        '
        'tbResH4
        '
        Me.tbResH4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbResH4.Location = New System.Drawing.Point(390, 144)
        Me.tbResH4.Name = "tbResH4"
        Me.tbResH4.Size = New System.Drawing.Size(77, 21)
        Me.tbResH4.TabIndex = 71
        '
        'tbResH3
        '
        Me.tbResH3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbResH3.Location = New System.Drawing.Point(390, 116)
        Me.tbResH3.Name = "tbResH3"
        Me.tbResH3.Size = New System.Drawing.Size(77, 21)
        Me.tbResH3.TabIndex = 68
        '
        'tbResH2
        '
        Me.tbResH2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbResH2.Location = New System.Drawing.Point(390, 88)
        Me.tbResH2.Name = "tbResH2"
        Me.tbResH2.Size = New System.Drawing.Size(77, 21)
        Me.tbResH2.TabIndex = 65
        '
        'tbResH1
        '
        Me.tbResH1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbResH1.Location = New System.Drawing.Point(390, 60)
        Me.tbResH1.Name = "tbResH1"
        Me.tbResH1.Size = New System.Drawing.Size(77, 21)
        Me.tbResH1.TabIndex = 62
        '
        'TimeFactorM2
        '
        Me.TimeFactorM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM2.Location = New System.Drawing.Point(339, 88)
        Me.TimeFactorM2.Name = "TimeFactorM2"
        Me.TimeFactorM2.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorM2.TabIndex = 51
        '
        'TimeFactorH3
        '
        Me.TimeFactorH3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH3.Location = New System.Drawing.Point(288, 116)
        Me.TimeFactorH3.Name = "TimeFactorH3"
        Me.TimeFactorH3.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorH3.TabIndex = 51
        '
        'TimeFactorH2
        '
        Me.TimeFactorH2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH2.Location = New System.Drawing.Point(288, 88)
        Me.TimeFactorH2.Name = "TimeFactorH2"
        Me.TimeFactorH2.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorH2.TabIndex = 51
        '
        'CbDaily4
        '
        Me.CbDaily4.AutoSize = True
        Me.CbDaily4.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily4.Location = New System.Drawing.Point(237, 144)
        Me.CbDaily4.Name = "CbDaily4"
        Me.CbDaily4.Size = New System.Drawing.Size(44, 21)
        Me.CbDaily4.TabIndex = 51
        Me.CbDaily4.UseVisualStyleBackColor = True
        '
        'CbDaily2
        '
        Me.CbDaily2.AutoSize = True
        Me.CbDaily2.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily2.Location = New System.Drawing.Point(237, 88)
        Me.CbDaily2.Name = "CbDaily2"
        Me.CbDaily2.Size = New System.Drawing.Size(44, 21)
        Me.CbDaily2.TabIndex = 51
        Me.CbDaily2.UseVisualStyleBackColor = True
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label21.Location = New System.Drawing.Point(237, 29)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(44, 27)
        Me.Label21.TabIndex = 51
        Me.Label21.Text = "Daily Mode"
        Me.Label21.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'TimeFactorH1
        '
        Me.TimeFactorH1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH1.Location = New System.Drawing.Point(288, 60)
        Me.TimeFactorH1.Name = "TimeFactorH1"
        Me.TimeFactorH1.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorH1.TabIndex = 46
        '
        'TimeFactorM1
        '
        Me.TimeFactorM1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM1.Location = New System.Drawing.Point(339, 60)
        Me.TimeFactorM1.Name = "TimeFactorM1"
        Me.TimeFactorM1.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorM1.TabIndex = 43
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label14.Location = New System.Drawing.Point(288, 29)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(44, 27)
        Me.Label14.TabIndex = 47
        Me.Label14.Text = "Hour"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label13.Location = New System.Drawing.Point(339, 29)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(44, 27)
        Me.Label13.TabIndex = 45
        Me.Label13.Text = "Min"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbDaily1
        '
        Me.CbDaily1.AutoSize = True
        Me.CbDaily1.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily1.Location = New System.Drawing.Point(237, 60)
        Me.CbDaily1.Name = "CbDaily1"
        Me.CbDaily1.Size = New System.Drawing.Size(44, 21)
        Me.CbDaily1.TabIndex = 48
        Me.CbDaily1.UseVisualStyleBackColor = True
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label8.Location = New System.Drawing.Point(4, 113)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(74, 27)
        Me.Label8.TabIndex = 29
        Me.Label8.Text = "Counter 3"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbType1
        '
        Me.CbType1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType1.FormattingEnabled = True
        Me.CbType1.Location = New System.Drawing.Point(85, 60)
        Me.CbType1.Name = "CbType1"
        Me.CbType1.Size = New System.Drawing.Size(94, 21)
        Me.CbType1.TabIndex = 26
        '
        'CbType3
        '
        Me.CbType3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType3.FormattingEnabled = True
        Me.CbType3.Location = New System.Drawing.Point(85, 116)
        Me.CbType3.Name = "CbType3"
        Me.CbType3.Size = New System.Drawing.Size(94, 21)
        Me.CbType3.TabIndex = 40
        '
        'CbType4
        '
        Me.CbType4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType4.FormattingEnabled = True
        Me.CbType4.Location = New System.Drawing.Point(85, 144)
        Me.CbType4.Name = "CbType4"
        Me.CbType4.Size = New System.Drawing.Size(94, 21)
        Me.CbType4.TabIndex = 41
        '
        'K1factor
        '
        Me.K1factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K1factor.Location = New System.Drawing.Point(186, 60)
        Me.K1factor.Name = "K1factor"
        Me.K1factor.Size = New System.Drawing.Size(44, 21)
        Me.K1factor.TabIndex = 34
        '
        'K2factor
        '
        Me.K2factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K2factor.Location = New System.Drawing.Point(186, 88)
        Me.K2factor.Name = "K2factor"
        Me.K2factor.Size = New System.Drawing.Size(44, 21)
        Me.K2factor.TabIndex = 35
        '
        'K3factor
        '
        Me.K3factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K3factor.Location = New System.Drawing.Point(186, 116)
        Me.K3factor.Name = "K3factor"
        Me.K3factor.Size = New System.Drawing.Size(44, 21)
        Me.K3factor.TabIndex = 36
        '
        'CbType2
        '
        Me.CbType2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbType2.FormattingEnabled = True
        Me.CbType2.Location = New System.Drawing.Point(85, 88)
        Me.CbType2.Name = "CbType2"
        Me.CbType2.Size = New System.Drawing.Size(94, 21)
        Me.CbType2.TabIndex = 39
        '
        'K4factor
        '
        Me.K4factor.Dock = System.Windows.Forms.DockStyle.Fill
        Me.K4factor.Location = New System.Drawing.Point(186, 144)
        Me.K4factor.Name = "K4factor"
        Me.K4factor.Size = New System.Drawing.Size(44, 21)
        Me.K4factor.TabIndex = 37
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label20.Location = New System.Drawing.Point(85, 29)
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
        Me.Label7.Location = New System.Drawing.Point(4, 85)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(74, 27)
        Me.Label7.TabIndex = 27
        Me.Label7.Text = "Counter 2"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label6.Location = New System.Drawing.Point(4, 57)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(74, 27)
        Me.Label6.TabIndex = 25
        Me.Label6.Text = "Counter 1"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label9.Location = New System.Drawing.Point(4, 141)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(74, 27)
        Me.Label9.TabIndex = 31
        Me.Label9.Text = "Counter 4"
        Me.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label1.Location = New System.Drawing.Point(186, 29)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(44, 27)
        Me.Label1.TabIndex = 38
        Me.Label1.Text = "K factor"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'CbDaily3
        '
        Me.CbDaily3.AutoSize = True
        Me.CbDaily3.CheckAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.CbDaily3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.CbDaily3.Location = New System.Drawing.Point(237, 116)
        Me.CbDaily3.Name = "CbDaily3"
        Me.CbDaily3.Size = New System.Drawing.Size(44, 21)
        Me.CbDaily3.TabIndex = 52
        Me.CbDaily3.UseVisualStyleBackColor = True
        '
        'TimeFactorH4
        '
        Me.TimeFactorH4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorH4.Location = New System.Drawing.Point(288, 144)
        Me.TimeFactorH4.Name = "TimeFactorH4"
        Me.TimeFactorH4.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorH4.TabIndex = 53
        '
        'TimeFactorM3
        '
        Me.TimeFactorM3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM3.Location = New System.Drawing.Point(339, 116)
        Me.TimeFactorM3.Name = "TimeFactorM3"
        Me.TimeFactorM3.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorM3.TabIndex = 54
        '
        'TimeFactorM4
        '
        Me.TimeFactorM4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TimeFactorM4.Location = New System.Drawing.Point(339, 144)
        Me.TimeFactorM4.Name = "TimeFactorM4"
        Me.TimeFactorM4.Size = New System.Drawing.Size(44, 21)
        Me.TimeFactorM4.TabIndex = 55
        '
        'Label40
        '
        Me.Label40.AutoSize = True
        Me.Label40.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label40.Location = New System.Drawing.Point(390, 29)
        Me.Label40.Name = "Label40"
        Me.Label40.Size = New System.Drawing.Size(77, 27)
        Me.Label40.TabIndex = 58
        Me.Label40.Text = "Reset Time"
        Me.Label40.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.BackColor = System.Drawing.Color.White
        Me.TableLayoutPanel2.SetColumnSpan(Me.Label11, 3)
        Me.Label11.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Label11.Location = New System.Drawing.Point(237, 1)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(146, 27)
        Me.Label11.TabIndex = 72
        Me.Label11.Text = "Integration Time"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bReadSetup
        '
        Me.bReadSetup.Location = New System.Drawing.Point(277, 193)
        Me.bReadSetup.Name = "bReadSetup"
        Me.bReadSetup.Size = New System.Drawing.Size(75, 23)
        Me.bReadSetup.TabIndex = 52
        Me.bReadSetup.Text = "Read"
        Me.bReadSetup.UseVisualStyleBackColor = True
        '
        'bWriteSetup
        '
        Me.bWriteSetup.Location = New System.Drawing.Point(380, 193)
        Me.bWriteSetup.Name = "bWriteSetup"
        Me.bWriteSetup.Size = New System.Drawing.Size(75, 23)
        Me.bWriteSetup.TabIndex = 53
        Me.bWriteSetup.Text = "Write"
        Me.bWriteSetup.UseVisualStyleBackColor = True
        '
        'tpDatalogger
        '
        Me.tpDatalogger.Controls.Add(Me.ctlPPDatalogger)
        Me.tpDatalogger.Location = New System.Drawing.Point(4, 22)
        Me.tpDatalogger.Name = "tpDatalogger"
        Me.tpDatalogger.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDatalogger.Size = New System.Drawing.Size(539, 236)
        Me.tpDatalogger.TabIndex = 8
        Me.tpDatalogger.Text = "Datalogger"
        Me.tpDatalogger.UseVisualStyleBackColor = True
        '
        'ctlPPDatalogger
        '
        Me.ctlPPDatalogger.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPDatalogger.ButtonText = "Installer Login"
        Me.ctlPPDatalogger.Controls.Add(Me.GroupBox1)
        Me.ctlPPDatalogger.Controls.Add(Me.GroupBox2)
        Me.ctlPPDatalogger.Controls.Add(Me.gbRTC)
        Me.ctlPPDatalogger.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPDatalogger.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPDatalogger.Name = "ctlPPDatalogger"
        Me.ctlPPDatalogger.PPPassword = "INSTALLER_PASSWORD"
        Me.ctlPPDatalogger.Size = New System.Drawing.Size(533, 230)
        Me.ctlPPDatalogger.TabIndex = 2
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
        Me.gbRTC.Location = New System.Drawing.Point(8, 7)
        Me.gbRTC.Name = "gbRTC"
        Me.gbRTC.Size = New System.Drawing.Size(411, 68)
        Me.gbRTC.TabIndex = 42
        Me.gbRTC.TabStop = False
        Me.gbRTC.Text = "Real Time Clock"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(38, 43)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Device time:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(20, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(98, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Computer time:"
        '
        'lblTimePC
        '
        Me.lblTimePC.AutoSize = True
        Me.lblTimePC.Location = New System.Drawing.Point(121, 18)
        Me.lblTimePC.Name = "lblTimePC"
        Me.lblTimePC.Size = New System.Drawing.Size(68, 13)
        Me.lblTimePC.TabIndex = 8
        Me.lblTimePC.Text = "updating..."
        '
        'btnSync
        '
        Me.btnSync.BackColor = System.Drawing.SystemColors.Control
        Me.btnSync.Location = New System.Drawing.Point(258, 27)
        Me.btnSync.Name = "btnSync"
        Me.btnSync.Size = New System.Drawing.Size(124, 23)
        Me.btnSync.TabIndex = 35
        Me.btnSync.Text = "Set Device Time"
        Me.btnSync.UseVisualStyleBackColor = False
        '
        'lblTimeDevice
        '
        Me.lblTimeDevice.AutoSize = True
        Me.lblTimeDevice.Location = New System.Drawing.Point(121, 43)
        Me.lblTimeDevice.Name = "lblTimeDevice"
        Me.lblTimeDevice.Size = New System.Drawing.Size(68, 13)
        Me.lblTimeDevice.TabIndex = 8
        Me.lblTimeDevice.Text = "updating..."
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
        Me.GroupBox2.Location = New System.Drawing.Point(8, 81)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(355, 58)
        Me.GroupBox2.TabIndex = 43
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Trigger Time"
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(47, 15)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(34, 13)
        Me.Label15.TabIndex = 42
        Me.Label15.Text = "Hour"
        '
        'HOUR
        '
        Me.HOUR.Location = New System.Drawing.Point(36, 31)
        Me.HOUR.Name = "HOUR"
        Me.HOUR.Size = New System.Drawing.Size(49, 21)
        Me.HOUR.TabIndex = 41
        '
        'BtnSetTc
        '
        Me.BtnSetTc.Location = New System.Drawing.Point(261, 28)
        Me.BtnSetTc.Name = "BtnSetTc"
        Me.BtnSetTc.Size = New System.Drawing.Size(75, 23)
        Me.BtnSetTc.TabIndex = 42
        Me.BtnSetTc.Text = "Set"
        Me.BtnSetTc.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(193, 15)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(28, 13)
        Me.Label5.TabIndex = 41
        Me.Label5.Text = "Sec"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(124, 15)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(26, 13)
        Me.Label4.TabIndex = 40
        Me.Label4.Text = "Min"
        '
        'SEC
        '
        Me.SEC.Location = New System.Drawing.Point(186, 31)
        Me.SEC.Name = "SEC"
        Me.SEC.Size = New System.Drawing.Size(47, 21)
        Me.SEC.TabIndex = 38
        '
        'MIN
        '
        Me.MIN.Location = New System.Drawing.Point(113, 31)
        Me.MIN.Name = "MIN"
        Me.MIN.Size = New System.Drawing.Size(49, 21)
        Me.MIN.TabIndex = 37
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbSetCount4)
        Me.GroupBox1.Controls.Add(Me.tbSetCount3)
        Me.GroupBox1.Controls.Add(Me.tbSetCount2)
        Me.GroupBox1.Controls.Add(Me.tbSetCount1)
        Me.GroupBox1.Controls.Add(Me.ClearCountBtn)
        Me.GroupBox1.Controls.Add(Me.cbClCount4)
        Me.GroupBox1.Controls.Add(Me.cbClCount3)
        Me.GroupBox1.Controls.Add(Me.cbClCount2)
        Me.GroupBox1.Controls.Add(Me.cbClCount1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 145)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(518, 78)
        Me.GroupBox1.TabIndex = 44
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Set Counters"
        '
        'tbSetCount4
        '
        Me.tbSetCount4.Location = New System.Drawing.Point(285, 48)
        Me.tbSetCount4.Name = "tbSetCount4"
        Me.tbSetCount4.Size = New System.Drawing.Size(75, 21)
        Me.tbSetCount4.TabIndex = 53
        '
        'tbSetCount3
        '
        Me.tbSetCount3.Location = New System.Drawing.Point(196, 48)
        Me.tbSetCount3.Name = "tbSetCount3"
        Me.tbSetCount3.Size = New System.Drawing.Size(75, 21)
        Me.tbSetCount3.TabIndex = 52
        '
        'tbSetCount2
        '
        Me.tbSetCount2.Location = New System.Drawing.Point(105, 48)
        Me.tbSetCount2.Name = "tbSetCount2"
        Me.tbSetCount2.Size = New System.Drawing.Size(75, 21)
        Me.tbSetCount2.TabIndex = 51
        '
        'tbSetCount1
        '
        Me.tbSetCount1.Location = New System.Drawing.Point(15, 48)
        Me.tbSetCount1.Name = "tbSetCount1"
        Me.tbSetCount1.Size = New System.Drawing.Size(75, 21)
        Me.tbSetCount1.TabIndex = 50
        '
        'ClearCountBtn
        '
        Me.ClearCountBtn.Location = New System.Drawing.Point(385, 21)
        Me.ClearCountBtn.Name = "ClearCountBtn"
        Me.ClearCountBtn.Size = New System.Drawing.Size(118, 23)
        Me.ClearCountBtn.TabIndex = 49
        Me.ClearCountBtn.Text = "Set Counters"
        Me.ClearCountBtn.UseVisualStyleBackColor = True
        '
        'cbClCount4
        '
        Me.cbClCount4.AutoSize = True
        Me.cbClCount4.Location = New System.Drawing.Point(285, 25)
        Me.cbClCount4.Name = "cbClCount4"
        Me.cbClCount4.Size = New System.Drawing.Size(66, 17)
        Me.cbClCount4.TabIndex = 48
        Me.cbClCount4.Text = "Count. 4"
        Me.cbClCount4.UseVisualStyleBackColor = True
        '
        'cbClCount3
        '
        Me.cbClCount3.AutoSize = True
        Me.cbClCount3.Location = New System.Drawing.Point(195, 25)
        Me.cbClCount3.Name = "cbClCount3"
        Me.cbClCount3.Size = New System.Drawing.Size(66, 17)
        Me.cbClCount3.TabIndex = 47
        Me.cbClCount3.Text = "Count. 3"
        Me.cbClCount3.UseVisualStyleBackColor = True
        '
        'cbClCount2
        '
        Me.cbClCount2.AutoSize = True
        Me.cbClCount2.Location = New System.Drawing.Point(105, 25)
        Me.cbClCount2.Name = "cbClCount2"
        Me.cbClCount2.Size = New System.Drawing.Size(66, 17)
        Me.cbClCount2.TabIndex = 46
        Me.cbClCount2.Text = "Count. 2"
        Me.cbClCount2.UseVisualStyleBackColor = True
        '
        'cbClCount1
        '
        Me.cbClCount1.AutoSize = True
        Me.cbClCount1.Location = New System.Drawing.Point(15, 25)
        Me.cbClCount1.Name = "cbClCount1"
        Me.cbClCount1.Size = New System.Drawing.Size(66, 17)
        Me.cbClCount1.TabIndex = 45
        Me.cbClCount1.Text = "Count. 1"
        Me.cbClCount1.UseVisualStyleBackColor = True
        '
        'tpPrinter
        '
        Me.tpPrinter.Controls.Add(Me.ctlPPPrinter)
        Me.tpPrinter.Location = New System.Drawing.Point(4, 22)
        Me.tpPrinter.Name = "tpPrinter"
        Me.tpPrinter.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPrinter.Size = New System.Drawing.Size(539, 236)
        Me.tpPrinter.TabIndex = 9
        Me.tpPrinter.Text = "Printer"
        Me.tpPrinter.UseVisualStyleBackColor = True
        '
        'ctlPPPrinter
        '
        Me.ctlPPPrinter.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPPrinter.ButtonText = "Installer Login"
        Me.ctlPPPrinter.Controls.Add(Me.TableLayoutPanel5)
        Me.ctlPPPrinter.Controls.Add(Me.bSetPrinter)
        Me.ctlPPPrinter.Controls.Add(Me.bReadPrinter)
        Me.ctlPPPrinter.Controls.Add(Me.Label31)
        Me.ctlPPPrinter.Controls.Add(Me.tbText1)
        Me.ctlPPPrinter.Controls.Add(Me.Label32)
        Me.ctlPPPrinter.Controls.Add(Me.tbText2)
        Me.ctlPPPrinter.Controls.Add(Me.cbEnPrinter)
        Me.ctlPPPrinter.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPPrinter.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPPrinter.Name = "ctlPPPrinter"
        Me.ctlPPPrinter.PPPassword = "INSTALLER_PASSWORD"
        Me.ctlPPPrinter.Size = New System.Drawing.Size(533, 230)
        Me.ctlPPPrinter.TabIndex = 3
        '
        'cbEnPrinter
        '
        Me.cbEnPrinter.AutoSize = True
        Me.cbEnPrinter.Location = New System.Drawing.Point(42, 19)
        Me.cbEnPrinter.Name = "cbEnPrinter"
        Me.cbEnPrinter.Size = New System.Drawing.Size(106, 17)
        Me.cbEnPrinter.TabIndex = 65
        Me.cbEnPrinter.Text = "Enable Printer"
        Me.cbEnPrinter.UseVisualStyleBackColor = True
        '
        'tbText2
        '
        Me.tbText2.Location = New System.Drawing.Point(266, 31)
        Me.tbText2.MaxLength = 20
        Me.tbText2.Name = "tbText2"
        Me.tbText2.Size = New System.Drawing.Size(231, 21)
        Me.tbText2.TabIndex = 64
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(212, 34)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(48, 13)
        Me.Label32.TabIndex = 63
        Me.Label32.Text = "Text 2:"
        '
        'tbText1
        '
        Me.tbText1.Location = New System.Drawing.Point(266, 4)
        Me.tbText1.MaxLength = 20
        Me.tbText1.Name = "tbText1"
        Me.tbText1.Size = New System.Drawing.Size(231, 21)
        Me.tbText1.TabIndex = 62
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(212, 7)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(48, 13)
        Me.Label31.TabIndex = 61
        Me.Label31.Text = "Text 1:"
        '
        'bReadPrinter
        '
        Me.bReadPrinter.Location = New System.Drawing.Point(432, 202)
        Me.bReadPrinter.Name = "bReadPrinter"
        Me.bReadPrinter.Size = New System.Drawing.Size(65, 23)
        Me.bReadPrinter.TabIndex = 60
        Me.bReadPrinter.Text = "Read"
        Me.bReadPrinter.UseVisualStyleBackColor = True
        '
        'bSetPrinter
        '
        Me.bSetPrinter.Location = New System.Drawing.Point(184, 202)
        Me.bSetPrinter.Name = "bSetPrinter"
        Me.bSetPrinter.Size = New System.Drawing.Size(130, 23)
        Me.bSetPrinter.TabIndex = 59
        Me.bSetPrinter.Text = "Set"
        Me.bSetPrinter.UseVisualStyleBackColor = True
        '
        'TableLayoutPanel5
        '
        Me.TableLayoutPanel5.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.[Single]
        Me.TableLayoutPanel5.ColumnCount = 7
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 80.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 55.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 70.0!))
        Me.TableLayoutPanel5.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotal4, 3, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotal2, 3, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.Label10, 3, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label22, 4, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label23, 5, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotal1, 3, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.Label24, 0, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.Label25, 1, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.Label26, 0, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.Label27, 0, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.Label28, 0, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.Label29, 2, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotal3, 3, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnable1, 1, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnable2, 1, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnable3, 1, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnable4, 1, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMean1, 2, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMean2, 2, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMean3, 2, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMean4, 2, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMeanRT1, 4, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotalRes1, 5, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMeanRT2, 4, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotalRes2, 5, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMeanRT3, 4, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotalRes3, 5, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnMeanRT4, 4, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.cbEnTotalRes4, 5, 4)
        Me.TableLayoutPanel5.Controls.Add(Me.Label30, 6, 0)
        Me.TableLayoutPanel5.Controls.Add(Me.tbUM1, 6, 1)
        Me.TableLayoutPanel5.Controls.Add(Me.tbUM2, 6, 2)
        Me.TableLayoutPanel5.Controls.Add(Me.tbUM3, 6, 3)
        Me.TableLayoutPanel5.Controls.Add(Me.tbUM4, 6, 4)
        Me.TableLayoutPanel5.Location = New System.Drawing.Point(14, 58)
        Me.TableLayoutPanel5.Name = "TableLayoutPanel5"
        Me.TableLayoutPanel5.RowCount = 5
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel5.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 20.0!))
        Me.TableLayoutPanel5.Size = New System.Drawing.Size(506, 141)
        Me.TableLayoutPanel5.TabIndex = 58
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
        Me.Label30.Size = New System.Drawing.Size(78, 27)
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
        Me.tbUM1.Size = New System.Drawing.Size(78, 21)
        Me.tbUM1.TabIndex = 70
        '
        'tbUM2
        '
        Me.tbUM2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM2.Location = New System.Drawing.Point(425, 60)
        Me.tbUM2.MaxLength = 3
        Me.tbUM2.Name = "tbUM2"
        Me.tbUM2.Size = New System.Drawing.Size(78, 21)
        Me.tbUM2.TabIndex = 71
        '
        'tbUM3
        '
        Me.tbUM3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM3.Location = New System.Drawing.Point(425, 88)
        Me.tbUM3.MaxLength = 3
        Me.tbUM3.Name = "tbUM3"
        Me.tbUM3.Size = New System.Drawing.Size(78, 21)
        Me.tbUM3.TabIndex = 72
        '
        'tbUM4
        '
        Me.tbUM4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tbUM4.Location = New System.Drawing.Point(425, 116)
        Me.tbUM4.MaxLength = 3
        Me.tbUM4.Name = "tbUM4"
        Me.tbUM4.Size = New System.Drawing.Size(78, 21)
        Me.tbUM4.TabIndex = 73
        '
        'CbEthReset
        '
        Me.CbEthReset.AutoSize = True
        Me.CbEthReset.Checked = True
        Me.CbEthReset.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CbEthReset.Location = New System.Drawing.Point(383, 15)
        Me.CbEthReset.Name = "CbEthReset"
        Me.CbEthReset.Size = New System.Drawing.Size(126, 17)
        Me.CbEthReset.TabIndex = 61
        Me.CbEthReset.Text = "Enable ETH Reset"
        Me.CbEthReset.UseVisualStyleBackColor = True
        '
        'EthTimeM
        '
        Me.EthTimeM.Location = New System.Drawing.Point(458, 79)
        Me.EthTimeM.Name = "EthTimeM"
        Me.EthTimeM.Size = New System.Drawing.Size(39, 21)
        Me.EthTimeM.TabIndex = 56
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(399, 46)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(97, 13)
        Me.Label19.TabIndex = 57
        Me.Label19.Text = "ETH Time Reset"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(455, 63)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(26, 13)
        Me.Label18.TabIndex = 58
        Me.Label18.Text = "Min"
        '
        'EthTimeH
        '
        Me.EthTimeH.Location = New System.Drawing.Point(404, 79)
        Me.EthTimeH.Name = "EthTimeH"
        Me.EthTimeH.Size = New System.Drawing.Size(39, 21)
        Me.EthTimeH.TabIndex = 59
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(401, 63)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(34, 13)
        Me.Label16.TabIndex = 60
        Me.Label16.Text = "Hour"
        '
        'BtnFlash
        '
        Me.BtnFlash.Location = New System.Drawing.Point(360, 198)
        Me.BtnFlash.Name = "BtnFlash"
        Me.BtnFlash.Size = New System.Drawing.Size(169, 23)
        Me.BtnFlash.TabIndex = 55
        Me.BtnFlash.Text = "Reset To Factory Settings"
        Me.BtnFlash.UseVisualStyleBackColor = True
        '
        'SetETH
        '
        Me.SetETH.Location = New System.Drawing.Point(396, 106)
        Me.SetETH.Name = "SetETH"
        Me.SetETH.Size = New System.Drawing.Size(113, 23)
        Me.SetETH.TabIndex = 62
        Me.SetETH.Text = "Set ETH Reset"
        Me.SetETH.UseVisualStyleBackColor = True
        '
        'fSM1TCPImpCount
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(714, 316)
        Me.Name = "fSM1TCPImpCount"
        Me.Text = "fSM1TCPImpCount"
        Me.ctlTabs.ResumeLayout(False)
        Me.tpInfo.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.ctlPPManufacturer, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.ctlPPManufacturer, System.Windows.Forms.Control).PerformLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpRealTime.ResumeLayout(False)
        Me.pRealTime.ResumeLayout(False)
        Me.TableLayoutPanel3.ResumeLayout(False)
        Me.TableLayoutPanel3.PerformLayout()
        Me.TableLayoutPanel4.ResumeLayout(False)
        Me.TableLayoutPanel4.PerformLayout()
        Me.tpSetup.ResumeLayout(False)
        CType(Me.ctlPPSetup, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.ctlPPSetup, System.Windows.Forms.Control).PerformLayout()
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.tpDatalogger.ResumeLayout(False)
        CType(Me.ctlPPDatalogger, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.ctlPPDatalogger, System.Windows.Forms.Control).PerformLayout()
        Me.gbRTC.ResumeLayout(False)
        Me.gbRTC.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.HOUR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.SEC, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MIN, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.tpPrinter.ResumeLayout(False)
        CType(Me.ctlPPPrinter, System.Windows.Forms.Control).ResumeLayout(False)
        CType(Me.ctlPPPrinter, System.Windows.Forms.Control).PerformLayout()
        Me.TableLayoutPanel5.ResumeLayout(False)
        Me.TableLayoutPanel5.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
