Imports ZabutLegacy
Imports ZabutLegacy.Adranon

Public Class fC308B22
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow
    ''' <summary>
    ''' Sample width in bytes: 1 at the 0.5 resolution and 2 at 0.0625. MAX_SAMPLES is divided by it
    ''' to get the mission capacity, so 8192 \ 2 = 4096 samples at high resolution.
    ''' </summary>
    Dim ByteResolution As Integer = 1
    ''' <summary>
    ''' Tab indexes in their design-time order. _dws_VisCtls and _dws_EnableCtls rely on this order.
    ''' </summary>
    Const TAB_SETUP = 0
    Const TAB_MISSION = 1
    Const TAB_LOGDATA = 2
    Const TAB_CHART = 3
    Const TAB_MANUFACTURER = 4
    Const TAB_REG = 5
    Const MAX_SAMPLES = 8192
    Protected WithEvents _dws As CALRAVEL.Nodes.Devices.DeviceWindowState
    ''' <summary>
    ''' Last decoded device status. Every UI refresh, the grid and chart timestamps, mission start
    ''' and file save read from it. It is replaced whenever VAR_SETUP_PARAMS is decoded or a saved
    ''' file's status is loaded.
    ''' </summary>
    Private s22 As New CALRAVEL.C308.Nodes.Drivers.Status22New
    Private _d_UpdateUI As d_UpdateUI
    ''' <summary>
    ''' Samples of the current log in acquisition order. Sample r is taken to be at FirstSampleDate
    ''' plus Rate * r seconds.
    ''' </summary>
    Private mLogData As New List(Of Single)
    ''' <summary>
    ''' One path is shared by the .308 save and the CSV export. The last file written in either one
    ''' seeds the folder and name of the next save dialog.
    ''' </summary>
    Private mFileName As String = ""
    Private mFromFile As Boolean = False
    Private mIsRegistered As Boolean = False
    Private mHighAlarmOccurred As Boolean = False
    Private mLowAlarmOccurred As Boolean = False
    ''' <summary>
    ''' Format with {0} as the start and {1} as the end of the time span that fits in memory.
    ''' </summary>
    Private mSafeRecord As String = "Safe record from {0} to {1}"

    ''' <summary>
    ''' Builds the form from the log variables held by _service. A saved file is decoded at once. A
    ''' live device instead starts the monitor, which fills the UI later through _dws_UpdateUI.
    ''' </summary>
    Private Sub fC308B22_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Disables the Windows Forms check that raises an exception when a control is accessed
        ' from a thread other than its creator.
        CheckForIllegalCrossThreadCalls = False
        Try
            _dws = New CALRAVEL.Nodes.Devices.DeviceWindowState
            _dws.Title = "CALRAVEL Driver for C308 Temp 1F Datalogger"
            Text = _dws.Title
            lblHeader.Text = "C308 Temp 1F Datalogger"

            cbRes.Items.Clear()
            cbRes.Items.Add("0.5")
            cbRes.Items.Add("0.0625")
            cbRes.SelectedIndex = 0

            lTempAlarm.Text = ""

            ' mIsRegistered must be read before _dws_VisCtls, which uses it to choose the tabs to
            ' remove.
            mFromFile = _service.GetLogVar(_address, "FromFile")
            mIsRegistered = _service.GetLogVar(_address, "IsRegistered")
            _dws_VisCtls()

            If mIsRegistered Then
                If mFromFile Then
                    ' TryCast yields Nothing if the bytes are not a Status22New. UpdateSetupUI
                    ' then leaves the setup controls untouched.
                    s22 = TryCast(BinSerializeEx.BytesToObject(CType(_service.GetLogVar(_address, "FileStatus"), Byte())), CALRAVEL.C308.Nodes.Drivers.Status22New)
                    UpdateSetupUI()

                    mLogData = CType(BinSerializeEx.BytesToObject(CType(_service.GetLogVar(_address, "TempLog"), Byte())), List(Of Single))
                    RefreshGrid()
                    RefreshChart()

                    ' A saved file can't run or download a mission, so those two buttons stay off.
                    ' SetButtonEn also leaves them alone while mFromFile is True.
                    Me.tbDescription.Text = _service.GetLogVar(_address, "Description").ToString
                    bGetLog.Enabled = False
                    bStartMission.Enabled = False
                Else
                    ' Live path: the tabs stay disabled and the fields show "updating..." until
                    ' the monitor acquires VAR_SETUP_PARAMS and _dws_UpdateUI re-enables them.
                    _dws_EnableCtls(False)
                    _dws.Vars.Add("VAR_SETUP_PARAMS", New CALRAVEL.Nodes.Devices.MonitoredVar("VAR_SETUP_PARAMS", _address, _service))
                    SetUpdating(True)
                    _dws.MonitorEnabled = True
                End If
                lSerialNumber.Text = _service.GetLogVar(_address, "SerialNumber").ToString
            Else
                Dim att = New AttivazioneProdotti.cAttivazione()
                ' Unregistered devices only keep the registration tab. Its control gets the serial
                ' number so registration can proceed.
                RegDev.IsRegistered = False
                RegDev.lSerialNumberReg.Text = _service.GetLogVar(_address, "SerialNumber").ToString
            End If


        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Destroy runs only when the close comes from something other than the user. The monitor is
    ''' switched off in every case.
    ''' </summary>
    Private Sub fC308B22_FormClosing(sender As Object, ByRef e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
        End If
        _dws.MonitorEnabled = False
    End Sub

    Protected Overridable Sub Destroy()
        Try
            If (_dws Is Nothing = False) Then
                _dws.Unloading = True
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Tab indexes are valid only while the setup to manufacturer tabs still exist. The Try
    ''' swallows the error when _dws_VisCtls has removed them.
    ''' </summary>
    Protected Sub _dws_EnableCtls(ByVal flag As Boolean) Handles _dws.EnableCtls
        Try
            ctlTabs.TabPages(TAB_SETUP).Enabled = flag
            ctlTabs.TabPages(TAB_MISSION).Enabled = flag
            ctlTabs.TabPages(TAB_LOGDATA).Enabled = flag
            ctlTabs.TabPages(TAB_CHART).Enabled = flag
            ctlTabs.TabPages(TAB_MANUFACTURER).Enabled = flag
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes tabs from the highest index down, so each removal leaves the lower indexes
    ''' unchanged. Unregistered, indexes 4 to 0 go and only the former TAB_REG page is left.
    ''' </summary>
    Protected Sub _dws_VisCtls()
        If mIsRegistered Then
            ctlTabs.TabPages.RemoveAt(TAB_REG)
        Else
            ctlTabs.TabPages.RemoveAt(TAB_MANUFACTURER)
            ctlTabs.TabPages.RemoveAt(TAB_CHART)
            ctlTabs.TabPages.RemoveAt(TAB_LOGDATA)
            ctlTabs.TabPages.RemoveAt(TAB_MISSION)
            ctlTabs.TabPages.RemoveAt(TAB_SETUP)
        End If
    End Sub

#Region "Setup UI"
    ''' <summary>
    ''' True fills the status labels with "updating..." and locks every input and action button.
    ''' False restores only the title and the enabled state, leaving label text for UpdateSetupUI to
    ''' overwrite.
    ''' </summary>
    Protected Sub SetUpdating(ByVal flag As Boolean)
        If flag Then
            Dim msg As String = "updating..."

            Text = _dws.Title & " - " & msg
            lRTC.Text = msg
            lHighTemp.Text = msg
            lLowTemp.Text = msg
            lSamples.Text = msg
            lRolloverOccurred.Text = msg
            lMissionFirstSample.Text = msg
            lMissionStatus.Text = msg
        Else
            Text = _dws.Title
        End If

        nudRate.Enabled = Not flag
        nudDelay.Enabled = Not flag
        cbRes.Enabled = Not flag
        cbRollover.Enabled = Not flag
        cbSynchTime.Enabled = Not flag
        nudHighTemp.Enabled = Not flag
        nudLowTemp.Enabled = Not flag
        bStartMission.Enabled = Not flag
        bGetLog.Enabled = Not flag
        bSaveToFile.Enabled = Not flag
        bCSVExport.Enabled = Not flag
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Re-enables the file buttons after a save or export. Start and Get Log are touched only for a
    ''' live device.
    ''' </summary>
    Protected Sub SetButtonEn(ByVal flag As Boolean)
        If mFromFile = False Then
            bStartMission.Enabled = flag
            bGetLog.Enabled = flag
        End If
        bSaveToFile.Enabled = flag
        bCSVExport.Enabled = flag
        Refresh()
    End Sub

    ''' <summary>
    ''' Handles the monitor event. VAR_SETUP_PARAMS is copied into the UI once, and a read is
    ''' requested again until the value is both acquired and valid.
    ''' </summary>
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        Try
            Dim vSetup As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars("VAR_SETUP_PARAMS")
            If (vSetup.ValueIsInUI = False) Then
                If (vSetup.ValueIsAcquired) Then
                    ' SettingControls brackets the period in which UpdateSetupUI writes into the
                    ' controls.
                    _dws.SettingControls = True
                    s22 = TryCast(BinSerializeEx.BytesToObject(CType(vSetup.Value, Byte())), CALRAVEL.C308.Nodes.Drivers.Status22New)
                    UpdateSetupUI()
                    _dws.SettingControls = False
                    ' ValueIsInUI follows ValueIsValid, so an invalid value is decoded again on a
                    ' later event rather than treated as done.
                    vSetup.ValueIsInUI = vSetup.ValueIsValid
                    ' After the first acquisition the monitor stops. bDisableClock_Click turns it
                    ' back on when the status must be re-read.
                    _dws.MonitorEnabled = False
                End If
                If (vSetup.ValueIsAcquired And vSetup.ValueIsValid) = False Then vSetup.ReadIfNotBusy()
            End If

            If _dws.FirstTime = False Then SetUpdating(False)

            ' The tabs become usable only when every monitored variable holds a valid value.
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)
        Catch ex As Exception
            ' On error the busy state, the monitor and the tabs are all released so the form does
            ' not stay locked.
            Console.WriteLine(ex.Message)
            _dws.SettingControls = False
            _dws.MonitorEnabled = False
            SetUpdating(False)
            _dws_EnableCtls(True)
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the status into labels and into the mission inputs. The inputs then start from the
    ''' device's current mission.
    ''' </summary>
    Private Sub UpdateSetupUI()
        If (s22 Is Nothing = False) Then
            If s22.IsClockEnabled Then
                lRTC.Text = s22.RTCDate.ToString("dd/MM/yyyy HH:mm:ss")
                bDisableClock.Enabled = True
            Else
                lRTC.Text = "Disabled"
                bDisableClock.Enabled = False
            End If
            lHighTemp.Text = s22.Config.HighTemp.ToString
            lLowTemp.Text = s22.Config.LowTemp.ToString
            If s22.BatteryAlarm Then
                lBatteryAlarm.Text = "YES"
                lBatteryAlarm.BackColor = Color.Red
            Else
                lBatteryAlarm.Text = "NO"
                lBatteryAlarm.BackColor = Color.LimeGreen
            End If

            ' Setting nudRate and cbRes raises their change events, and OnRateChanged may then
            ' write lSafeRecord. The explicit UpdateSafeRecord calls below run later and set the
            ' final text.
            nudRate.Value = s22.Mission.Rate
            nudDelay.Value = s22.Mission.Delay
            ' High resolution selects 0.0625 and a 2-byte sample, halving capacity to 4096
            ' samples.
            If s22.Mission.HighTempResolution Then
                cbRes.SelectedIndex = 1
                ByteResolution = 2
            Else
                cbRes.SelectedIndex = 0
                ByteResolution = 1
            End If
            cbRollover.Checked = s22.Mission.Rollover
            cbSynchTime.Checked = s22.Mission.TimeSync

            nudHighTemp.Value = s22.Mission.HighTemp
            nudLowTemp.Value = s22.Mission.LowTemp

            If mFromFile Then
                lMissionStatus.Text = "Saved"
                bStartMission.Text = "Start Mission"
                ' A saved file shows the span actually recorded, start plus Rate * MissionSamples.
                If s22.Mission.MissionSamples = 0 Then
                    lSafeRecord.Text = ""
                Else
                    UpdateSafeRecord(s22.Mission.FirstSampleDate, s22.Mission.Rate, s22.Mission.MissionSamples)
                End If

            Else
                If s22.Mission.InProgress Then
                    lMissionStatus.Text = "In Progress"
                    bStartMission.Text = "Stop Mission"
                    If s22.Mission.MissionSamples = 0 Then
                        ' While a mission is running but has no samples yet, the span is estimated
                        ' from the current time.
                        UpdateSafeRecord(Now, s22.Mission.Rate, MAX_SAMPLES \ ByteResolution)
                    Else
                        UpdateSafeRecord(s22.Mission.FirstSampleDate, s22.Mission.Rate, MAX_SAMPLES \ ByteResolution)
                    End If

                Else
                    lMissionStatus.Text = "Stopped"
                    bStartMission.Text = "Start Mission"
                    ' A stopped device shows the span a new mission would cover from now.
                    UpdateSafeRecord(Now, nudRate.Value, MAX_SAMPLES \ ByteResolution)
                End If

            End If

            lSamples.Text = s22.Mission.MissionSamples.ToString
            If s22.Mission.MissionSamples > 0 Then
                lMissionFirstSample.Text = s22.Mission.FirstSampleDate.ToString("dd/MM/yyyy HH:mm:ss")
            Else
                lMissionFirstSample.Text = "No Samples"
            End If

            lRolloverOccurred.Text = s22.Mission.RolloverOccurred.ToString
        End If
    End Sub

    ''' <summary>
    ''' The end is InitDate plus Rate * Samples seconds. At Rate 60 and 4096 samples that is 245760
    ''' s, so a start of 01/01/24 00:00:00 gives an end of 03/01/24 20:16:00.
    ''' </summary>
    Private Sub UpdateSafeRecord(ByVal InitDate As Date, ByVal Rate As Integer, ByVal Samples As Integer)

        lSafeRecord.Text = String.Format(mSafeRecord, InitDate.ToString("dd/MM/yy HH:mm:ss"), InitDate.AddSeconds(Rate * Samples).ToString("dd/MM/yy HH:mm:ss"))
    End Sub
#End Region

    ''' <summary>
    ''' Toggles the mission. A running mission is stopped with the current status. Otherwise a new
    ''' mission is built from the inputs and sent, then the status is re-read and the log is cleared
    ''' or downloaded.
    ''' </summary>
    Private Sub bStartMission_Click(sender As Object, e As EventArgs) Handles bStartMission.Click
        Try
            SetUpdating(True)
            Dim vEnable As Boolean = True
            If s22.Mission.InProgress Then
                vEnable = False
            Else
                If s22.IsClockEnabled = False Then
                    ' Exit Sub here still runs the Finally block, so the busy state is cleared.
                    If MsgBox("To start the mission ths clock must be enabled. Enable the clock?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Text) <> MsgBoxResult.Yes Then Exit Sub
                End If
                vEnable = True
                ' Index 0 is "0.5" and index 1 is "0.0625". This matches the mapping in
                ' UpdateSetupUI.
                If (cbRes.SelectedIndex = 0) Then
                    s22.Mission.HighTempResolution = False
                Else
                    s22.Mission.HighTempResolution = True
                End If
                s22.Mission.Rate = nudRate.Value
                s22.Mission.Delay = nudDelay.Value
                s22.Mission.tempEnabled = True
                s22.Mission.highTempAlarm = True
                s22.Mission.HighTemp = nudHighTemp.Value
                s22.Mission.lowTempAlarm = True
                s22.Mission.LowTemp = nudLowTemp.Value
                s22.Mission.Rollover = cbRollover.Checked
                s22.Mission.TimeSync = cbSynchTime.Checked
                ' The device clock is sent as the PC's current time together with the mission
                ' settings.
                s22.RTCDate = Now
            End If

            Dim t As Calcara.TaskAsyncResult
            ' The payload is an ArrayList of the start/stop flag followed by the status. Each
            ' write and read below waits for completion and rethrows the task's error.
            t = _service.ExecuteVarWrite(_address, "VAR_START", BinSerializeEx.ObjectToBytes(New ArrayList() From {vEnable, s22}))
            Calcara.TaskAsyncResult.WaitForComplete(t)
            If t.Success = False Then Throw t.Error

            ' Waits half a second between the start/stop write and the status read.
            System.Threading.Thread.Sleep(500)

            t = _service.ExecuteVarRead(_address, "VAR_SETUP_PARAMS")
            Calcara.TaskAsyncResult.WaitForComplete(t)
            If t.Success = False Then Throw t.Error

            ' The refreshed status is taken from the monitored variable after the read completes.
            Dim vSetup As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars("VAR_SETUP_PARAMS")
            s22 = TryCast(BinSerializeEx.BytesToObject(CType(vSetup.Value, Byte())), CALRAVEL.C308.Nodes.Drivers.Status22New)
            UpdateSetupUI()
            If vEnable = True Then
                ' A new mission starts with an empty log, so the grid and chart are cleared.
                mLogData = New List(Of Single)
                RefreshGrid()
                RefreshChart()
            Else
                ' When stopping, the log is read from the device and then taken from the "TempLog"
                ' log variable.
                t = _service.ExecuteVarRead(_address, "VAR_TEMPLOG")
                Calcara.TaskAsyncResult.WaitForComplete(t)
                If t.Success = False Then Throw t.Error

                mLogData = CType(BinSerializeEx.BytesToObject(_service.GetLogVar(_address, "TempLog")), List(Of Single))
                RefreshGrid()
                RefreshChart()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUpdating(False)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the log, then redraws the grid and chart. The status is decoded again from the
    ''' value already cached in VAR_SETUP_PARAMS, and no new setup read is issued.
    ''' </summary>
    Private Sub bGetLog_Click(sender As Object, e As EventArgs) Handles bGetLog.Click
        Try
            SetUpdating(True)
            Dim t = _service.ExecuteVarRead(_address, "VAR_TEMPLOG")
            Calcara.TaskAsyncResult.WaitForComplete(t)
            If t.Success = False Then Throw t.Error

            mLogData = CType(BinSerializeEx.BytesToObject(_service.GetLogVar(_address, "TempLog")), List(Of Single))
            RefreshGrid()
            RefreshChart()
            Dim vVar As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars("VAR_SETUP_PARAMS")
            s22 = TryCast(BinSerializeEx.BytesToObject(CType(vVar.Value, Byte())), CALRAVEL.C308.Nodes.Drivers.Status22New)
            UpdateSetupUI()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUpdating(False)
        End Try
    End Sub

    ''' <summary>
    ''' Rows are timestamped as FirstSampleDate + Rate * r. At Rate 60, row 3 is 180 s after the
    ''' first sample.
    ''' </summary>
    Private Sub RefreshGrid()
        dgwLogData.Rows.Clear()

        Dim initDate As Date = s22.Mission.FirstSampleDate
        Dim rate As Integer = s22.Mission.Rate

        mHighAlarmOccurred = False
        mLowAlarmOccurred = False

        ' Alarms use strict comparisons, so a value equal to HighTemp or LowTemp does not count.
        ' Each flag stops being tested once set.
        If mLogData.Count > 0 Then
            For r = 0 To mLogData.Count - 1
                dgwLogData.Rows.Add(initDate.AddSeconds(rate * r).ToString("dd/MM/yyyy HH:mm:ss"), mLogData(r).ToString)
                If mHighAlarmOccurred = False Then
                    If mLogData(r) > s22.Mission.HighTemp Then mHighAlarmOccurred = True
                End If

                If mLowAlarmOccurred = False Then
                    If mLogData(r) < s22.Mission.LowTemp Then mLowAlarmOccurred = True
                End If
            Next
        End If

        ' Shows "True" if any sample fell outside the limits. An empty log leaves both flags
        ' False.
        lTempAlarm.Text = (mHighAlarmOccurred Or mLowAlarmOccurred).ToString

    End Sub

    ''' <summary>
    ''' Series 0 holds the samples. The alarm series are rebuilt on each call, so repeated refreshes
    ''' do not stack lines.
    ''' </summary>
    Private Sub RefreshChart()
        Dim initDate As Date = s22.Mission.FirstSampleDate
        Dim rate As Integer = s22.Mission.Rate
        Dim vDates As New List(Of Date)
        If mLogData.Count > 0 Then
            For r = 0 To mLogData.Count - 1
                vDates.Add(initDate.AddSeconds(rate * r))
            Next
        End If
        chLog.Series(0).Points.DataBindXY(vDates, mLogData)

        ' Removes every series after the first, which leaves only the sample series before the
        ' alarm lines are added.
        If chLog.Series.Count > 1 Then
            While chLog.Series.Count > 1
                chLog.Series.RemoveAt(1)
            End While
        End If

        chLog.Series.Add("High Alarm")
        Dim sHigh As System.Windows.Forms.DataVisualization.Charting.Series = chLog.Series(chLog.Series.Count - 1)
        sHigh.ChartArea = chLog.ChartAreas(0).Name
        sHigh.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        sHigh.Color = Color.Red
        sHigh.BorderWidth = 2
        ' Each alarm line has two points, from the first to the last sample time. With 5 samples
        ' at Rate 60 it ends 240 s after the start. With no samples Math.Max keeps both points at
        ' the start date.
        sHigh.Points.AddXY(initDate, s22.Mission.HighTemp)
        sHigh.Points.AddXY(initDate.AddSeconds(rate * Math.Max(mLogData.Count - 1, 0)), s22.Mission.HighTemp)

        chLog.Series.Add("Low Alarm")
        Dim sLow As System.Windows.Forms.DataVisualization.Charting.Series = chLog.Series(chLog.Series.Count - 1)
        sLow.ChartArea = chLog.ChartAreas(0).Name
        sLow.ChartType = System.Windows.Forms.DataVisualization.Charting.SeriesChartType.Line
        sLow.Color = Color.DarkBlue
        sLow.BorderWidth = 2
        sLow.Points.AddXY(initDate, s22.Mission.LowTemp)
        sLow.Points.AddXY(initDate.AddSeconds(rate * Math.Max(mLogData.Count - 1, 0)), s22.Mission.LowTemp)
    End Sub

    ''' <summary>
    ''' Saves the serial number, status, log and description as one serialized container. Every Exit
    ''' Sub still re-enables the buttons through Finally.
    ''' </summary>
    Private Sub bSaveToFile_Click(sender As Object, e As EventArgs) Handles bSaveToFile.Click
        Try
            SetButtonEn(False)
            If mLogData.Count = 0 Then
                If MessageBox.Show("There is no log data. Continue?", Name, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            End If
            Dim wrkDescription = tbDescription.Text
            Using f As New fAddDescription()
                f.tbDescription.Text = wrkDescription
                f.tbDescription.Select()
                If f.ShowDialog() <> DialogResult.OK Then Exit Sub
                ' The edited description replaces the form's text only after the file is written.
                wrkDescription = f.tbDescription.Text.Trim
            End Using
            If mFileName <> "" Then
                sfdMission.FileName = IO.Path.GetFileName(mFileName)
                sfdMission.InitialDirectory = IO.Path.GetDirectoryName(mFileName)
            End If
            sfdMission.Filter = "308 Files (*.308)|*.308"
            If sfdMission.ShowDialog = DialogResult.OK Then
                If sfdMission.FileName <> "" Then
                    mFileName = sfdMission.FileName
                    Dim bc As New CALRAVEL.C308.Nodes.Devices.ButtonContainer22New
                    bc.SerialNumber = lSerialNumber.Text
                    bc.s22 = s22
                    bc.LogData = mLogData
                    bc.Description = wrkDescription
                    Dim bytesToWrite As Byte() = BinSerializeEx.ObjectToBytes(bc)
                    ' The last argument False overwrites any existing file.
                    My.Computer.FileSystem.WriteAllBytes(mFileName, bytesToWrite, False)
                    tbDescription.Text = wrkDescription
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetButtonEn(True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes two header lines, then one line per sample. The timestamps match the grid, and fields
    ''' are separated by the application culture's list separator.
    ''' </summary>
    Private Sub bCSVExport_Click(sender As Object, e As EventArgs) Handles bCSVExport.Click
        Try
            SetButtonEn(False)
            If mLogData.Count = 0 Then
                If MessageBox.Show("There is no log data. Continue?", Name, MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
            End If
            If mFileName <> "" Then
                sfdMission.FileName = IO.Path.GetFileName(mFileName)
                sfdMission.InitialDirectory = IO.Path.GetDirectoryName(mFileName)
            End If
            sfdMission.Filter = "CSV File (*.csv)|*.csv"
            If sfdMission.ShowDialog = DialogResult.OK Then
                If sfdMission.FileName <> "" Then
                    mFileName = sfdMission.FileName
                    Dim initDate As Date = s22.Mission.FirstSampleDate
                    Dim rate As Integer = s22.Mission.Rate
                    Using f As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(mFileName, False)
                        f.WriteLine("Serial Number:" & My.Application.Culture.TextInfo.ListSeparator & lSerialNumber.Text)
                        ' Uses the description currently shown on the form, which a save updates.
                        f.WriteLine("Description:" & My.Application.Culture.TextInfo.ListSeparator & tbDescription.Text)
                        For r = 0 To mLogData.Count - 1
                            f.WriteLine(initDate.AddSeconds(rate * r).ToString("dd/MM/yyyy HH:mm:ss") & My.Application.Culture.TextInfo.ListSeparator & mLogData(r).ToString)
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetButtonEn(True)
        End Try
    End Sub

    ''' <summary>
    ''' Zoom reset restores both axes. IsHandled marks the click as already processed.
    ''' </summary>
    Private Sub chLog_AxisScrollBarClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.DataVisualization.Charting.ScrollBarEventArgs) Handles chLog.AxisScrollBarClicked
        If (e.ButtonType = System.Windows.Forms.DataVisualization.Charting.ScrollBarButtonType.ZoomReset) Then
            e.IsHandled = True
            Me.chLog.ChartAreas(0).AxisX.ScaleView.ZoomReset()
            Me.chLog.ChartAreas(0).AxisY.ScaleView.ZoomReset()
        End If
    End Sub

    ''' <summary>
    ''' Only the flag changes. The tabs chosen by _dws_VisCtls at load are not rebuilt here.
    ''' </summary>
    Private Sub RegDev_RegisteredChanged(IsRegistered As Boolean) Handles RegDev.RegisteredChanged
        mIsRegistered = IsRegistered
    End Sub

    ''' <summary>
    ''' Sends the current status with VAR_DISABLE_CLOCK. Whatever the outcome, it then queues a
    ''' fresh read of VAR_SETUP_PARAMS and restarts the monitor, so _dws_UpdateUI refreshes the
    ''' clock fields and clears the busy state.
    ''' </summary>
    Private Sub bDisableClock_Click(sender As Object, e As EventArgs) Handles bDisableClock.Click
        Try
            bDisableClock.Enabled = False
            SetUpdating(True)
            Dim t As Calcara.TaskAsyncResult
            t = _service.ExecuteVarWrite(_address, "VAR_DISABLE_CLOCK", BinSerializeEx.ObjectToBytes(New ArrayList() From {s22}))
            Calcara.TaskAsyncResult.WaitForComplete(t)
            If t.Success = False Then Throw t.Error
        Catch ex As Exception
            MessageBox.Show(ex.Message, Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                bDisableClock.Enabled = True
                Dim vVar As CALRAVEL.Nodes.Devices.MonitoredVar = _dws.Vars("VAR_SETUP_PARAMS")
                ' Clearing ValueIsInUI makes _dws_UpdateUI decode the next value instead of
                ' skipping it.
                vVar.ValueIsInUI = False
                vVar.ReadIfNotBusy()
                _dws.MonitorEnabled = True

            Catch ex As Exception
                ' If the re-read can't be set up, the busy state is cleared here because no
                ' monitor event will clear it.
                SetUpdating(False)
            End Try
        End Try
    End Sub

    Private Sub nudRate_ValueChanged(sender As Object, e As EventArgs) Handles nudRate.ValueChanged
        OnRateChanged()
    End Sub

    ''' <summary>
    ''' Keeps the safe-record span in step with the rate and resolution inputs. For a saved file or
    ''' a running mission the span reflects the recorded mission, so it is left alone.
    ''' </summary>
    Private Sub OnRateChanged()
        If mFromFile Or s22.Mission.InProgress Then Exit Sub
        If cbRes.SelectedIndex = 1 Then
            ByteResolution = 2
        Else
            ByteResolution = 1
        End If

        ' For example, Rate 10 at index 1 gives 10 * 4096 = 40960 s from now.
        UpdateSafeRecord(Now, nudRate.Value, MAX_SAMPLES \ ByteResolution)
    End Sub

    Private Sub cbRes_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cbRes.SelectedIndexChanged
        OnRateChanged()
    End Sub

    Private Delegate Sub d_UpdateUI()

End Class
