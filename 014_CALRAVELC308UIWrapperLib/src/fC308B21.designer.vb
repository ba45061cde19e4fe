<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fC308B21
#Region "Windows Form Designer generated code "

    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
        Try
            If Disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(Disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim ChartArea1 As System.Windows.Forms.DataVisualization.Charting.ChartArea = New System.Windows.Forms.DataVisualization.Charting.ChartArea()
        Dim Legend1 As System.Windows.Forms.DataVisualization.Charting.Legend = New System.Windows.Forms.DataVisualization.Charting.Legend()
        Dim Series1 As System.Windows.Forms.DataVisualization.Charting.Series = New System.Windows.Forms.DataVisualization.Charting.Series()
        Me.ctlTabs = New System.Windows.Forms.TabControl()
        Me.tpConfig = New System.Windows.Forms.TabPage()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.lSerialNumber = New System.Windows.Forms.TextBox()
        Me.lRTC = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.tpMission = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.tbDescription = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.lMissionStatus = New System.Windows.Forms.Label()
        Me.bStartMission = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.nudLowTemp = New System.Windows.Forms.NumericUpDown()
        Me.nudHighTemp = New System.Windows.Forms.NumericUpDown()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.cbRollover = New System.Windows.Forms.CheckBox()
        Me.cbSynchTime = New System.Windows.Forms.CheckBox()
        Me.nudDelay = New System.Windows.Forms.NumericUpDown()
        Me.nudRate = New System.Windows.Forms.NumericUpDown()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.tpLogData = New System.Windows.Forms.TabPage()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.bCSVExport = New System.Windows.Forms.Button()
        Me.lMissionFirstSample = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.bSaveToFile = New System.Windows.Forms.Button()
        Me.lTempAlarm = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.lRolloverOccurred = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lSamples = New System.Windows.Forms.Label()
        Me.lSample = New System.Windows.Forms.Label()
        Me.bGetLog = New System.Windows.Forms.Button()
        Me.dgwLogData = New System.Windows.Forms.DataGridView()
        Me.DateTime = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Value = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.tpChart = New System.Windows.Forms.TabPage()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.chLog = New System.Windows.Forms.DataVisualization.Charting.Chart()
        Me.tpManufacturer = New System.Windows.Forms.TabPage()
        Me.ctlPPManufacturer = New CALRAVEL.Controls.ctlProtectedPanel()
        Me.bDisableClock = New System.Windows.Forms.Button()
        Me.tpRegisterDevice = New System.Windows.Forms.TabPage()
        Me.Panel5 = New System.Windows.Forms.Panel()
        Me.sfdMission = New System.Windows.Forms.SaveFileDialog()
        Me.RegDev = New CALRAVEL.C308.UI.WrapperLib.ucRegisterDevice()
        Me.lSafeRecord = New System.Windows.Forms.Label()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ctlTabs.SuspendLayout()
        Me.tpConfig.SuspendLayout()
        Me.Panel4.SuspendLayout()
        Me.tpMission.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.nudLowTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudHighTemp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        CType(Me.nudDelay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudRate, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpLogData.SuspendLayout()
        Me.Panel2.SuspendLayout()
        CType(Me.dgwLogData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpChart.SuspendLayout()
        Me.Panel3.SuspendLayout()
        CType(Me.chLog, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpManufacturer.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        Me.tpRegisterDevice.SuspendLayout()
        Me.Panel5.SuspendLayout()
        Me.SuspendLayout()
        '
        'ctlTabs
        '
        Me.ctlTabs.Controls.Add(Me.tpConfig)
        Me.ctlTabs.Controls.Add(Me.tpMission)
        Me.ctlTabs.Controls.Add(Me.tpLogData)
        Me.ctlTabs.Controls.Add(Me.tpChart)
        Me.ctlTabs.Controls.Add(Me.tpManufacturer)
        Me.ctlTabs.Controls.Add(Me.tpRegisterDevice)
        Me.ctlTabs.Location = New System.Drawing.Point(164, 50)
        Me.ctlTabs.Name = "ctlTabs"
        Me.ctlTabs.SelectedIndex = 0
        Me.ctlTabs.Size = New System.Drawing.Size(413, 262)
        Me.ctlTabs.TabIndex = 7
        '
        'tpConfig
        '
        Me.tpConfig.Controls.Add(Me.Panel4)
        Me.tpConfig.Location = New System.Drawing.Point(4, 22)
        Me.tpConfig.Name = "tpConfig"
        Me.tpConfig.Size = New System.Drawing.Size(405, 236)
        Me.tpConfig.TabIndex = 1
        Me.tpConfig.Text = "Setup"
        Me.tpConfig.UseVisualStyleBackColor = True
        '
        'Panel4
        '
        Me.Panel4.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel4.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel4.Controls.Add(Me.lSerialNumber)
        Me.Panel4.Controls.Add(Me.lRTC)
        Me.Panel4.Controls.Add(Me.Label2)
        Me.Panel4.Controls.Add(Me.Label1)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel4.Location = New System.Drawing.Point(0, 0)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(405, 236)
        Me.Panel4.TabIndex = 43
        '
        'lSerialNumber
        '
        Me.lSerialNumber.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lSerialNumber.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lSerialNumber.Location = New System.Drawing.Point(166, 64)
        Me.lSerialNumber.Name = "lSerialNumber"
        Me.lSerialNumber.ReadOnly = True
        Me.lSerialNumber.Size = New System.Drawing.Size(169, 14)
        Me.lSerialNumber.TabIndex = 9
        Me.lSerialNumber.Text = "updating..."
        '
        'lRTC
        '
        Me.lRTC.AutoSize = True
        Me.lRTC.Location = New System.Drawing.Point(163, 105)
        Me.lRTC.Name = "lRTC"
        Me.lRTC.Size = New System.Drawing.Size(68, 13)
        Me.lRTC.TabIndex = 3
        Me.lRTC.Text = "updating..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(75, 105)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(87, 13)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "Device Clock:"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(68, 64)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(94, 13)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Serial Number:"
        '
        'tpMission
        '
        Me.tpMission.Controls.Add(Me.Panel1)
        Me.tpMission.Location = New System.Drawing.Point(4, 22)
        Me.tpMission.Name = "tpMission"
        Me.tpMission.Size = New System.Drawing.Size(405, 236)
        Me.tpMission.TabIndex = 2
        Me.tpMission.Text = "Mission"
        Me.tpMission.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lSafeRecord)
        Me.Panel1.Controls.Add(Me.tbDescription)
        Me.Panel1.Controls.Add(Me.Label10)
        Me.Panel1.Controls.Add(Me.Label17)
        Me.Panel1.Controls.Add(Me.lMissionStatus)
        Me.Panel1.Controls.Add(Me.bStartMission)
        Me.Panel1.Controls.Add(Me.GroupBox4)
        Me.Panel1.Controls.Add(Me.GroupBox3)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(405, 236)
        Me.Panel1.TabIndex = 44
        '
        'tbDescription
        '
        Me.tbDescription.BackColor = System.Drawing.Color.White
        Me.tbDescription.Location = New System.Drawing.Point(88, 6)
        Me.tbDescription.Name = "tbDescription"
        Me.tbDescription.ReadOnly = True
        Me.tbDescription.Size = New System.Drawing.Size(304, 21)
        Me.tbDescription.TabIndex = 11
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(6, 9)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(76, 13)
        Me.Label10.TabIndex = 10
        Me.Label10.Text = "Description:"
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(258, 140)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(93, 13)
        Me.Label17.TabIndex = 10
        Me.Label17.Text = "Mission Status:"
        '
        'lMissionStatus
        '
        Me.lMissionStatus.BackColor = System.Drawing.Color.White
        Me.lMissionStatus.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lMissionStatus.Location = New System.Drawing.Point(261, 155)
        Me.lMissionStatus.Name = "lMissionStatus"
        Me.lMissionStatus.Size = New System.Drawing.Size(131, 21)
        Me.lMissionStatus.TabIndex = 4
        Me.lMissionStatus.Text = "updating..."
        Me.lMissionStatus.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bStartMission
        '
        Me.bStartMission.Location = New System.Drawing.Point(265, 181)
        Me.bStartMission.Name = "bStartMission"
        Me.bStartMission.Size = New System.Drawing.Size(124, 23)
        Me.bStartMission.TabIndex = 4
        Me.bStartMission.Text = "Start Mission"
        Me.bStartMission.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.nudLowTemp)
        Me.GroupBox4.Controls.Add(Me.nudHighTemp)
        Me.GroupBox4.Controls.Add(Me.Label13)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Location = New System.Drawing.Point(3, 135)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(248, 75)
        Me.GroupBox4.TabIndex = 3
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Alarm Configuration"
        '
        'nudLowTemp
        '
        Me.nudLowTemp.Location = New System.Drawing.Point(127, 42)
        Me.nudLowTemp.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudLowTemp.Minimum = New Decimal(New Integer() {300, 0, 0, Integer.MinValue})
        Me.nudLowTemp.Name = "nudLowTemp"
        Me.nudLowTemp.Size = New System.Drawing.Size(98, 21)
        Me.nudLowTemp.TabIndex = 9
        '
        'nudHighTemp
        '
        Me.nudHighTemp.Location = New System.Drawing.Point(127, 18)
        Me.nudHighTemp.Maximum = New Decimal(New Integer() {10000, 0, 0, 0})
        Me.nudHighTemp.Minimum = New Decimal(New Integer() {300, 0, 0, Integer.MinValue})
        Me.nudHighTemp.Name = "nudHighTemp"
        Me.nudHighTemp.Size = New System.Drawing.Size(98, 21)
        Me.nudHighTemp.TabIndex = 8
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(22, 44)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(99, 13)
        Me.Label13.TabIndex = 1
        Me.Label13.Text = "Low Temp (°C):"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(19, 20)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(102, 13)
        Me.Label11.TabIndex = 0
        Me.Label11.Text = "High Temp (°C):"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.cbRollover)
        Me.GroupBox3.Controls.Add(Me.cbSynchTime)
        Me.GroupBox3.Controls.Add(Me.nudDelay)
        Me.GroupBox3.Controls.Add(Me.nudRate)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Location = New System.Drawing.Point(3, 30)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(395, 101)
        Me.GroupBox3.TabIndex = 2
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Time Settings"
        '
        'cbRollover
        '
        Me.cbRollover.AutoSize = True
        Me.cbRollover.Location = New System.Drawing.Point(32, 75)
        Me.cbRollover.Name = "cbRollover"
        Me.cbRollover.Size = New System.Drawing.Size(73, 17)
        Me.cbRollover.TabIndex = 7
        Me.cbRollover.Text = "Rollover"
        Me.cbRollover.UseVisualStyleBackColor = True
        '
        'cbSynchTime
        '
        Me.cbSynchTime.AutoSize = True
        Me.cbSynchTime.Location = New System.Drawing.Point(184, 75)
        Me.cbSynchTime.Name = "cbSynchTime"
        Me.cbSynchTime.Size = New System.Drawing.Size(176, 17)
        Me.cbSynchTime.TabIndex = 6
        Me.cbSynchTime.Text = "Synchronize with PC clock"
        Me.cbSynchTime.UseVisualStyleBackColor = True
        '
        'nudDelay
        '
        Me.nudDelay.Location = New System.Drawing.Point(184, 48)
        Me.nudDelay.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nudDelay.Name = "nudDelay"
        Me.nudDelay.Size = New System.Drawing.Size(100, 21)
        Me.nudDelay.TabIndex = 5
        '
        'nudRate
        '
        Me.nudRate.Location = New System.Drawing.Point(184, 21)
        Me.nudRate.Maximum = New Decimal(New Integer() {255, 0, 0, 0})
        Me.nudRate.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudRate.Name = "nudRate"
        Me.nudRate.Size = New System.Drawing.Size(100, 21)
        Me.nudRate.TabIndex = 3
        Me.nudRate.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(21, 50)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(157, 13)
        Me.Label9.TabIndex = 2
        Me.Label9.Text = "Mission Start Delay (min):"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(29, 23)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(149, 13)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Sampling Interval (min):"
        '
        'tpLogData
        '
        Me.tpLogData.Controls.Add(Me.Panel2)
        Me.tpLogData.Location = New System.Drawing.Point(4, 22)
        Me.tpLogData.Name = "tpLogData"
        Me.tpLogData.Size = New System.Drawing.Size(405, 236)
        Me.tpLogData.TabIndex = 3
        Me.tpLogData.Text = "Log Data"
        Me.tpLogData.UseVisualStyleBackColor = True
        '
        'Panel2
        '
        Me.Panel2.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.bCSVExport)
        Me.Panel2.Controls.Add(Me.lMissionFirstSample)
        Me.Panel2.Controls.Add(Me.Label12)
        Me.Panel2.Controls.Add(Me.bSaveToFile)
        Me.Panel2.Controls.Add(Me.lTempAlarm)
        Me.Panel2.Controls.Add(Me.Label8)
        Me.Panel2.Controls.Add(Me.lRolloverOccurred)
        Me.Panel2.Controls.Add(Me.Label5)
        Me.Panel2.Controls.Add(Me.lSamples)
        Me.Panel2.Controls.Add(Me.lSample)
        Me.Panel2.Controls.Add(Me.bGetLog)
        Me.Panel2.Controls.Add(Me.dgwLogData)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel2.Location = New System.Drawing.Point(0, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(405, 236)
        Me.Panel2.TabIndex = 44
        '
        'bCSVExport
        '
        Me.bCSVExport.Location = New System.Drawing.Point(277, 207)
        Me.bCSVExport.Name = "bCSVExport"
        Me.bCSVExport.Size = New System.Drawing.Size(121, 23)
        Me.bCSVExport.TabIndex = 23
        Me.bCSVExport.Text = " CSV Export"
        Me.bCSVExport.UseVisualStyleBackColor = True
        '
        'lMissionFirstSample
        '
        Me.lMissionFirstSample.AutoSize = True
        Me.lMissionFirstSample.Location = New System.Drawing.Point(274, 77)
        Me.lMissionFirstSample.Name = "lMissionFirstSample"
        Me.lMissionFirstSample.Size = New System.Drawing.Size(68, 13)
        Me.lMissionFirstSample.TabIndex = 22
        Me.lMissionFirstSample.Text = "updating..."
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(274, 61)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(128, 13)
        Me.Label12.TabIndex = 21
        Me.Label12.Text = "Mission First Sample:"
        '
        'bSaveToFile
        '
        Me.bSaveToFile.Location = New System.Drawing.Point(277, 178)
        Me.bSaveToFile.Name = "bSaveToFile"
        Me.bSaveToFile.Size = New System.Drawing.Size(121, 23)
        Me.bSaveToFile.TabIndex = 20
        Me.bSaveToFile.Text = "Save To File"
        Me.bSaveToFile.UseVisualStyleBackColor = True
        '
        'lTempAlarm
        '
        Me.lTempAlarm.AutoSize = True
        Me.lTempAlarm.Location = New System.Drawing.Point(274, 153)
        Me.lTempAlarm.Name = "lTempAlarm"
        Me.lTempAlarm.Size = New System.Drawing.Size(68, 13)
        Me.lTempAlarm.TabIndex = 19
        Me.lTempAlarm.Text = "updating..."
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(274, 137)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(102, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "Alarm Occurred:"
        '
        'lRolloverOccurred
        '
        Me.lRolloverOccurred.AutoSize = True
        Me.lRolloverOccurred.Location = New System.Drawing.Point(274, 115)
        Me.lRolloverOccurred.Name = "lRolloverOccurred"
        Me.lRolloverOccurred.Size = New System.Drawing.Size(68, 13)
        Me.lRolloverOccurred.TabIndex = 17
        Me.lRolloverOccurred.Text = "updating..."
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(274, 99)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(115, 13)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Rollover Occurred:"
        '
        'lSamples
        '
        Me.lSamples.AutoSize = True
        Me.lSamples.Location = New System.Drawing.Point(335, 39)
        Me.lSamples.Name = "lSamples"
        Me.lSamples.Size = New System.Drawing.Size(68, 13)
        Me.lSamples.TabIndex = 15
        Me.lSamples.Text = "updating..."
        '
        'lSample
        '
        Me.lSample.AutoSize = True
        Me.lSample.Location = New System.Drawing.Point(274, 39)
        Me.lSample.Name = "lSample"
        Me.lSample.Size = New System.Drawing.Size(61, 13)
        Me.lSample.TabIndex = 14
        Me.lSample.Text = "Samples:"
        '
        'bGetLog
        '
        Me.bGetLog.Location = New System.Drawing.Point(277, 3)
        Me.bGetLog.Name = "bGetLog"
        Me.bGetLog.Size = New System.Drawing.Size(121, 23)
        Me.bGetLog.TabIndex = 13
        Me.bGetLog.Text = "Get Log Data"
        Me.bGetLog.UseVisualStyleBackColor = True
        '
        'dgwLogData
        '
        Me.dgwLogData.AllowUserToAddRows = False
        Me.dgwLogData.AllowUserToDeleteRows = False
        Me.dgwLogData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwLogData.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.DateTime, Me.Value})
        Me.dgwLogData.Location = New System.Drawing.Point(3, 3)
        Me.dgwLogData.Name = "dgwLogData"
        Me.dgwLogData.ReadOnly = True
        Me.dgwLogData.RowHeadersVisible = False
        Me.dgwLogData.RowTemplate.Height = 18
        Me.dgwLogData.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwLogData.Size = New System.Drawing.Size(268, 228)
        Me.dgwLogData.TabIndex = 0
        '
        'DateTime
        '
        Me.DateTime.HeaderText = "Date/Time"
        Me.DateTime.Name = "DateTime"
        Me.DateTime.ReadOnly = True
        Me.DateTime.Width = 140
        '
        'Value
        '
        Me.Value.HeaderText = "Value"
        Me.Value.Name = "Value"
        Me.Value.ReadOnly = True
        '
        'tpChart
        '
        Me.tpChart.Controls.Add(Me.Panel3)
        Me.tpChart.Location = New System.Drawing.Point(4, 22)
        Me.tpChart.Name = "tpChart"
        Me.tpChart.Size = New System.Drawing.Size(405, 236)
        Me.tpChart.TabIndex = 4
        Me.tpChart.Text = "Log Data Chart"
        Me.tpChart.UseVisualStyleBackColor = True
        '
        'Panel3
        '
        Me.Panel3.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel3.Controls.Add(Me.chLog)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(405, 236)
        Me.Panel3.TabIndex = 44
        '
        'chLog
        '
        Me.chLog.BackColor = System.Drawing.Color.FromArgb(211, 223, 240)
        Me.chLog.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.TopBottom
        Me.chLog.BackSecondaryColor = System.Drawing.Color.White
        Me.chLog.BorderlineColor = System.Drawing.Color.DimGray
        Me.chLog.BorderlineDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chLog.BorderlineWidth = 2
        Me.chLog.BorderSkin.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.TopBottom
        Me.chLog.BorderSkin.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        Me.chLog.BorderSkin.BorderWidth = 2
        Me.chLog.BorderSkin.SkinStyle = System.Windows.Forms.DataVisualization.Charting.BorderSkinStyle.Emboss
        ChartArea1.AxisX.InterlacedColor = System.Drawing.Color.White
        ChartArea1.AxisX.IsMarginVisible = False
        ChartArea1.AxisX.LabelAutoFitMaxFontSize = 8
        ChartArea1.AxisX.LabelStyle.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.AxisX.LabelStyle.Format = "{dd/MM/yy}\n{HH:mm:ss}"
        ChartArea1.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray
        ChartArea1.AxisX.ScaleView.MinSize = 1.0R
        ChartArea1.AxisX.ScaleView.MinSizeType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Minutes
        ChartArea1.AxisX.ScaleView.SmallScrollMinSizeType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Minutes
        ChartArea1.AxisX.ScrollBar.BackColor = System.Drawing.Color.WhiteSmoke
        ChartArea1.AxisX.ScrollBar.ButtonColor = System.Drawing.Color.FromArgb(224, 224, 224)
        ChartArea1.AxisX.ScrollBar.LineColor = System.Drawing.Color.Black
        ChartArea1.AxisY.IsLabelAutoFit = False
        ChartArea1.AxisY.LabelStyle.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        ChartArea1.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray
        ChartArea1.AxisY.ScrollBar.BackColor = System.Drawing.Color.WhiteSmoke
        ChartArea1.AxisY.ScrollBar.ButtonColor = System.Drawing.Color.FromArgb(224, 224, 224)
        ChartArea1.AxisY.ScrollBar.LineColor = System.Drawing.Color.Black
        ChartArea1.BackColor = System.Drawing.Color.FromArgb(64, 165, 191, 228)
        ChartArea1.BackGradientStyle = System.Windows.Forms.DataVisualization.Charting.GradientStyle.TopBottom
        ChartArea1.BackSecondaryColor = System.Drawing.Color.White
        ChartArea1.BorderColor = System.Drawing.Color.FromArgb(64, 64, 64, 64)
        ChartArea1.BorderDashStyle = System.Windows.Forms.DataVisualization.Charting.ChartDashStyle.Solid
        ChartArea1.CursorX.IntervalType = System.Windows.Forms.DataVisualization.Charting.DateTimeIntervalType.Minutes
        ChartArea1.CursorX.IsUserSelectionEnabled = True
        ChartArea1.CursorX.LineColor = System.Drawing.Color.Orange
        ChartArea1.CursorX.SelectionColor = System.Drawing.Color.Orange
        ChartArea1.CursorY.IsUserSelectionEnabled = True
        ChartArea1.CursorY.LineColor = System.Drawing.Color.Orange
        ChartArea1.CursorY.SelectionColor = System.Drawing.Color.Orange
        ChartArea1.Name = "ChartArea1"
        Me.chLog.ChartAreas.Add(ChartArea1)
        Me.chLog.Dock = System.Windows.Forms.DockStyle.Fill
        Legend1.Alignment = System.Drawing.StringAlignment.Center
        Legend1.BackColor = System.Drawing.Color.Transparent
        Legend1.Docking = System.Windows.Forms.DataVisualization.Charting.Docking.Top
        Legend1.Font = New System.Drawing.Font("Verdana", 8.0!)
        Legend1.IsTextAutoFit = False
        Legend1.Name = "Legend1"
        Me.chLog.Legends.Add(Legend1)
        Me.chLog.Location = New System.Drawing.Point(0, 0)
        Me.chLog.Name = "chLog"
        Series1.BorderWidth = 2
        Series1.ChartArea = "ChartArea1"
        Series1.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        Series1.Color = System.Drawing.Color.LimeGreen
        Series1.Legend = "Legend1"
        Series1.Name = "Log Data"
        Series1.ToolTip = "#VALX{dd/MM/yy HH:mm:ss}\n#VAL{N5}"
        Series1.XValueType = System.Windows.Forms.DataVisualization.Charting.ChartValueType.DateTime
        Series1.YValueType = System.Windows.Forms.DataVisualization.Charting.ChartValueType.Single
        Me.chLog.Series.Add(Series1)
        Me.chLog.Size = New System.Drawing.Size(401, 232)
        Me.chLog.TabIndex = 1
        Me.chLog.Text = "Chart1"
        '
        'tpManufacturer
        '
        Me.tpManufacturer.Controls.Add(Me.ctlPPManufacturer)
        Me.tpManufacturer.Location = New System.Drawing.Point(4, 22)
        Me.tpManufacturer.Name = "tpManufacturer"
        Me.tpManufacturer.Padding = New System.Windows.Forms.Padding(3)
        Me.tpManufacturer.Size = New System.Drawing.Size(405, 236)
        Me.tpManufacturer.TabIndex = 6
        Me.tpManufacturer.Text = "Manufacturer"
        Me.tpManufacturer.UseVisualStyleBackColor = True
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ctlPPManufacturer.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.ctlPPManufacturer.Controls.Add(Me.bDisableClock)
        Me.ctlPPManufacturer.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ctlPPManufacturer.Location = New System.Drawing.Point(3, 3)
        Me.ctlPPManufacturer.Name = "ctlPPManufacturer"
        Me.ctlPPManufacturer.PPPassword = "<password>"
        Me.ctlPPManufacturer.Size = New System.Drawing.Size(399, 230)
        Me.ctlPPManufacturer.TabIndex = 3
        '
        'bDisableClock
        '
        Me.bDisableClock.Location = New System.Drawing.Point(140, 94)
        Me.bDisableClock.Name = "bDisableClock"
        Me.bDisableClock.Size = New System.Drawing.Size(113, 23)
        Me.bDisableClock.TabIndex = 4
        Me.bDisableClock.Text = "Disable Clock"
        Me.bDisableClock.UseVisualStyleBackColor = True
        '
        'tpRegisterDevice
        '
        Me.tpRegisterDevice.Controls.Add(Me.Panel5)
        Me.tpRegisterDevice.Location = New System.Drawing.Point(4, 22)
        Me.tpRegisterDevice.Name = "tpRegisterDevice"
        Me.tpRegisterDevice.Size = New System.Drawing.Size(405, 236)
        Me.tpRegisterDevice.TabIndex = 5
        Me.tpRegisterDevice.Text = "Register Device"
        Me.tpRegisterDevice.UseVisualStyleBackColor = True
        '
        'Panel5
        '
        Me.Panel5.BackColor = System.Drawing.Color.WhiteSmoke
        Me.Panel5.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel5.Controls.Add(Me.RegDev)
        Me.Panel5.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel5.Location = New System.Drawing.Point(0, 0)
        Me.Panel5.Name = "Panel5"
        Me.Panel5.Size = New System.Drawing.Size(405, 236)
        Me.Panel5.TabIndex = 45
        '
        'sfdMission
        '
        Me.sfdMission.RestoreDirectory = True
        '
        'RegDev
        '
        Me.RegDev.Dock = System.Windows.Forms.DockStyle.Fill
        Me.RegDev.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RegDev.IsRegistered = False
        Me.RegDev.Location = New System.Drawing.Point(0, 0)
        Me.RegDev.Margin = New System.Windows.Forms.Padding(0)
        Me.RegDev.Name = "RegDev"
        Me.RegDev.Size = New System.Drawing.Size(401, 232)
        Me.RegDev.TabIndex = 0
        '
        'lSafeRecord
        '
        Me.lSafeRecord.BackColor = System.Drawing.Color.White
        Me.lSafeRecord.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lSafeRecord.Location = New System.Drawing.Point(3, 216)
        Me.lSafeRecord.Name = "lSafeRecord"
        Me.lSafeRecord.Size = New System.Drawing.Size(395, 14)
        Me.lSafeRecord.TabIndex = 13
        '
        'fC308B21
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(582, 317)
        Me.Controls.Add(Me.ctlTabs)
        Me.Name = "fC308B21"
        Me.Text = "fC308B21"
        Me.Controls.SetChildIndex(Me.pctHeader, 0)
        Me.Controls.SetChildIndex(Me.lblHeader, 0)
        Me.Controls.SetChildIndex(Me.ctlTabs, 0)
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ctlTabs.ResumeLayout(False)
        Me.tpConfig.ResumeLayout(False)
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.tpMission.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        CType(Me.nudLowTemp, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudHighTemp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.nudDelay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudRate, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpLogData.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.Panel2.PerformLayout()
        CType(Me.dgwLogData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpChart.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        CType(Me.chLog, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        Me.tpRegisterDevice.ResumeLayout(False)
        Me.Panel5.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Protected Friend WithEvents ctlTabs As System.Windows.Forms.TabControl
    Friend WithEvents tpConfig As System.Windows.Forms.TabPage
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents lRTC As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents tpMission As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents tbDescription As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents lMissionStatus As System.Windows.Forms.Label
    Friend WithEvents bStartMission As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents nudLowTemp As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudHighTemp As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents cbRollover As System.Windows.Forms.CheckBox
    Friend WithEvents cbSynchTime As System.Windows.Forms.CheckBox
    Friend WithEvents nudDelay As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudRate As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents tpLogData As System.Windows.Forms.TabPage
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents dgwLogData As System.Windows.Forms.DataGridView
    Friend WithEvents DateTime As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Value As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents tpChart As System.Windows.Forms.TabPage
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents sfdMission As System.Windows.Forms.SaveFileDialog
    Friend WithEvents bCSVExport As System.Windows.Forms.Button
    Friend WithEvents lMissionFirstSample As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents bSaveToFile As System.Windows.Forms.Button
    Friend WithEvents lTempAlarm As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents lRolloverOccurred As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lSamples As System.Windows.Forms.Label
    Friend WithEvents lSample As System.Windows.Forms.Label
    Friend WithEvents bGetLog As System.Windows.Forms.Button
    Friend WithEvents chLog As System.Windows.Forms.DataVisualization.Charting.Chart
    Friend WithEvents tpRegisterDevice As System.Windows.Forms.TabPage
    Friend WithEvents Panel5 As System.Windows.Forms.Panel
    Friend WithEvents RegDev As CALRAVEL.C308.UI.WrapperLib.ucRegisterDevice
    Friend WithEvents lSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents tpManufacturer As System.Windows.Forms.TabPage
    Friend WithEvents ctlPPManufacturer As CALRAVEL.Controls.ctlProtectedPanel
    Friend WithEvents bDisableClock As System.Windows.Forms.Button
    Friend WithEvents lSafeRecord As System.Windows.Forms.Label
#End Region
End Class
