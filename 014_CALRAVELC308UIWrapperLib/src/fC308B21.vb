' Drives the window for one temperature datalogger at _address: it shows the logger's clock and
' mission settings, starts and stops missions, reads the temperature log, and shows the log as a
' grid and a chart. From there the log can be saved to a .308 file or exported to CSV. On load,
' the IsRegistered and FromFile log vars decide the mode: registration tab only, a saved file read
' from service log vars, or a live device whose VAR_SETUP_PARAMS value is monitored through _dws
' and delivered to _dws_UpdateUI. All views share s21 (status and mission) and mLogData (one
' temperature per sample). Sample times are derived as FirstSampleDate + index × Rate minutes.
Imports CALRAVEL.C308.Nodes.Devices
Imports CALRAVEL.C308.Nodes.Drivers
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes

Partial Public Class fC308B21
    Inherits DeviceWindow

    ''' <summary>
    ''' Indices of the designer's tab pages in their original order; _dws_VisCtls removes pages from
    ''' the highest index down so each smaller index still points at the page it names when its turn
    ''' comes.
    ''' </summary>
    Const TAB_SETUP As Integer = 0
    Const TAB_MISSION As Integer = 1
    Const TAB_LOGDATA As Integer = 2
    Const TAB_CHART As Integer = 3
    Const TAB_MANUFACTURER As Integer = 4
    Const TAB_REG As Integer = 5

    ''' <summary>
    ''' Sample capacity used for the "safe record" window, for example Rate 5 gives 5 × 2048 = 10240
    ''' minutes, about 7 days 2 h 40 min.
    ''' </summary>
    Const MAX_SAMPLES As Integer = 2048

    ''' <summary>
    ''' Monitoring state; its EnableCtls and UpdateUI events are handled below.
    ''' </summary>
    Protected WithEvents _dws As DeviceWindowState

    ''' <summary>
    ''' Latest status and mission read from the device or file; replaced by each read, and
    ''' UpdateSetupUI does nothing while it is Nothing.
    ''' </summary>
    Dim s21 As New Status21New
    Private Delegate Sub d_UpdateUI()
    Private _d_UpdateUI As d_UpdateUI

    ''' <summary>
    ''' Temperatures in sample order; entry i belongs to FirstSampleDate + i × Rate minutes.
    ''' </summary>
    Dim mLogData As New List(Of Single)
    ''' <summary>
    ''' Last path chosen in either save dialog; it prefills both the .308 save and the CSV export.
    ''' </summary>
    Dim mFileName As String = ""
    ''' <summary>
    ''' True when the window shows a saved file instead of a live device; this keeps Start Mission
    ''' and Get Log disabled.
    ''' </summary>
    Dim mFromFile As Boolean = False
    Dim mIsRegistered As Boolean = False

    ''' <summary>
    ''' Recomputed from scratch by every RefreshGrid call.
    ''' </summary>
    Dim mHighAlarmOccurred As Boolean = False
    Dim mLowAlarmOccurred As Boolean = False

    ''' <summary>
    ''' Two placeholders, the start and end of the window, filled by UpdateSafeRecord.
    ''' </summary>
    Dim mSafeRecord As String = "Safe record from {0} to {1}"

    Private Sub fC308B21_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Turns off the WinForms cross-thread check, so any handler running on a worker thread can
        ' set control properties without the InvalidOperationException.
        Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

        Try
            _dws = New DeviceWindowState

            _dws.Title = "CALRAVEL Driver for C308 Temp Datalogger"
            Me.Text = _dws.Title
            lblHeader.Text = "C308 Temp Datalogger"

            lTempAlarm.Text = ""
            ' GetLogVar returns Object; these assignments rely on implicit conversion to Boolean.
            mFromFile = Me._service.GetLogVar(_address, "FromFile")
            mIsRegistered = Me._service.GetLogVar(_address, "IsRegistered")

            ' Must follow the two reads above, because the pages removed depend on mIsRegistered.
            _dws_VisCtls()

            If mIsRegistered Then
                If mFromFile Then
                    ' The status is deserialized before RefreshGrid and RefreshChart, because both
                    ' take FirstSampleDate and Rate from s21.
                    s21 = TryCast(CType(Me._service.GetLogVar(Me._address, "FileStatus"), Byte()).BytesToObject(), Status21New)
                    UpdateSetupUI()
                    mLogData = CType(Me._service.GetLogVar(_address, "TempLog"), Byte()).BytesToObject()
                    RefreshGrid()
                    RefreshChart()
                    tbDescription.Text = Me._service.GetLogVar(_address, "Description").ToString()
                    bGetLog.Enabled = False
                    bStartMission.Enabled = False
                Else
                    ' Live mode: the tabs stay disabled until _dws_UpdateUI finds all monitored
                    ' values valid.
                    _dws_EnableCtls(False)

                    'Start Variables monitoring
                    _dws.Vars.Add("VAR_SETUP_PARAMS", New MonitoredVar("VAR_SETUP_PARAMS", Me._address, Me._service))
                    ' Shows the "updating..." placeholders until the first status arrives through
                    ' _dws_UpdateUI.
                    SetUpdating(True)
                    _dws.MonitorEnabled = True
                End If
                lSerialNumber.Text = Me._service.GetLogVar(_address, "SerialNumber").ToString()
            Else
                Dim attivazione As New AttivazioneProdotti.cAttivazione()
                ' Unregistered: only the registration tab remains, showing the serial number.
                RegDev.IsRegistered = False
                RegDev.lSerialNumberReg.Text = Me._service.GetLogVar(_address, "SerialNumber").ToString()
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Destroy runs only for closes not started by the user, but monitoring stops on every close.
    ''' </summary>
    Private Sub fC308B21_FormClosing(sender As Object, ByRef e As FormClosingEventArgs) Handles MyBase.FormClosing
        If e.CloseReason <> CloseReason.UserClosing Then
            Destroy()
        End If
        _dws.MonitorEnabled = False
    End Sub

    ''' <summary>
    ''' Flags _dws as unloading; any error is swallowed so closing continues.
    ''' </summary>
    Protected Overridable Sub Destroy()
        Try
            If _dws IsNot Nothing Then
                _dws.Unloading = True
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Also called directly from Load and _dws_UpdateUI; the registration tab is never toggled, and
    ''' exceptions are ignored.
    ''' </summary>
    Protected Sub _dws_EnableCtls(flag As Boolean) Handles _dws.EnableCtls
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
    ''' Registered removes the registration page; unregistered removes pages 4 down to 0, leaving
    ''' only the registration page.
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

    ''' <summary>
    ''' True puts placeholders in the status labels and title and locks editing; False restores only
    ''' the title, leaving the labels to UpdateSetupUI. Refresh repaints at once because callers
    ''' then block on WaitForComplete.
    ''' </summary>
    Protected Sub SetUpdating(flag As Boolean)
        If flag Then
            Dim nl = "updating..."
            Me.Text = _dws.Title & " - " & nl

            lRTC.Text = nl
            lSamples.Text = nl
            lRolloverOccurred.Text = nl

            lMissionFirstSample.Text = nl
            lMissionStatus.Text = nl
        Else
            Me.Text = _dws.Title
        End If

        nudRate.Enabled = Not flag
        nudDelay.Enabled = Not flag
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
    ''' In file mode Start Mission and Get Log are left untouched, so they stay disabled.
    ''' </summary>
    Protected Sub SetButtonEn(flag As Boolean)
        If Not mFromFile Then
            bStartMission.Enabled = flag
            bGetLog.Enabled = flag
        End If
        bSaveToFile.Enabled = flag
        bCSVExport.Enabled = flag
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' On the first acquired value not yet shown, the handler deserializes it into s21, fills the
    ''' setup tab and stops monitoring, so each monitoring session ends after one acquisition.
    ''' ValueIsInUI is set only for a valid value; otherwise another read is requested.
    ''' </summary>
    Protected Overridable Sub _dws_UpdateUI() Handles _dws.UpdateUI
        Try
            Dim v As MonitoredVar
            v = _dws.Vars("VAR_SETUP_PARAMS")
            If (Not v.ValueIsInUI) Then
                If v.ValueIsAcquired Then
                    _dws.SettingControls = True
                    s21 = TryCast(CType(v.Value, Byte()).BytesToObject(), Status21New)
                    UpdateSetupUI()
                    _dws.SettingControls = False
                    v.ValueIsInUI = v.ValueIsValid
                    _dws.MonitorEnabled = False
                End If
                If Not (v.ValueIsAcquired And v.ValueIsValid) Then
                    v.ReadIfNotBusy()
                End If

            End If

            ' The placeholders stay while _dws reports FirstTime.
            If (Not _dws.FirstTime) Then
                SetUpdating(False)
            End If
            _dws_EnableCtls(_dws.Vars.AllValuesAreValid)
        Catch ex As Exception
            ' On any error it resets monitoring, editing and tabs so the window is not left
            ' locked.
            Console.WriteLine(ex.Message)
            _dws.SettingControls = False
            _dws.MonitorEnabled = False
            SetUpdating(False)
            _dws_EnableCtls(True)
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try


    End Sub

    ''' <summary>
    ''' Picks the safe-record window: a saved file spans its recorded samples from the first sample;
    ''' a running mission spans full capacity from the first sample, or from now if none yet; a
    ''' stopped logger previews full capacity from now at the rate shown in nudRate.
    ''' </summary>
    Private Sub UpdateSetupUI()
        If s21 IsNot Nothing Then
            If s21.IsClockEnabled Then
                lRTC.Text = s21.RTCDate.ToString("dd/MM/yyyy HH:mm:ss")
                bDisableClock.Enabled = True
            Else
                lRTC.Text = "Disabled"
                bDisableClock.Enabled = False
            End If

            ' Setting nudRate.Value raises nudRate_ValueChanged; the branch below then overwrites
            ' its safe-record text. NumericUpDown throws if a value lies outside its
            ' Minimum–Maximum range.
            nudRate.Value = s21.Mission.Rate
            nudDelay.Value = s21.Mission.Delay
            cbRollover.Checked = s21.Mission.Rollover
            cbSynchTime.Checked = s21.Mission.TimeSync

            nudHighTemp.Value = s21.Mission.HighTemp
            nudLowTemp.Value = s21.Mission.LowTemp

            If mFromFile Then
                lMissionStatus.Text = "Saved"
                bStartMission.Text = "Start Mission"
                If s21.Mission.MissionSamples = 0 Then
                    lSafeRecord.Text = ""
                Else
                    UpdateSafeRecord(s21.Mission.FirstSampleDate, s21.Mission.Rate, s21.Mission.MissionSamples)
                End If

            ElseIf s21.Mission.InProgress Then
                lMissionStatus.Text = "In Progress"
                bStartMission.Text = "Stop Mission"
                If s21.Mission.MissionSamples = 0 Then
                    UpdateSafeRecord(Now, s21.Mission.Rate, MAX_SAMPLES)
                Else
                    UpdateSafeRecord(s21.Mission.FirstSampleDate, s21.Mission.Rate, MAX_SAMPLES)
                End If
            Else
                lMissionStatus.Text = "Stopped"
                bStartMission.Text = "Start Mission"
                UpdateSafeRecord(Now, CInt(nudRate.Value), MAX_SAMPLES)
            End If
            lSamples.Text = s21.Mission.MissionSamples.ToString()
            If s21.Mission.MissionSamples > 0 Then
                lMissionFirstSample.Text = s21.Mission.FirstSampleDate.ToString("dd/MM/yyyy HH:mm:ss")
            Else
                lMissionFirstSample.Text = "No Samples"
            End If

            lRolloverOccurred.Text = s21.Mission.RolloverOccurred.ToString()
        End If
    End Sub

    ''' <summary>
    ''' End = InitDate + Rate × Samples minutes; for example Rate 10 with 2048 samples adds 20480
    ''' minutes, 14 days 5 h 20 min.
    ''' </summary>
    Private Sub UpdateSafeRecord(InitDate As Date, Rate As Integer, Samples As Integer)
        lSafeRecord.Text = String.Format(mSafeRecord, InitDate.ToString("dd/MM/yy HH:mm:ss"),
                                         InitDate.AddMinutes(Rate * Samples).ToString("dd/MM/yy HH:mm:ss"))
    End Sub

    ''' <summary>
    ''' Toggles the mission. When running, it sends a stop with the current s21; otherwise it copies
    ''' the form's settings and the PC time into s21 and sends a start. It then re-reads the status,
    ''' and after a stop it downloads the log; after a start it clears the log.
    ''' </summary>
    Private Sub bStartMission_Click(sender As Object, e As EventArgs) Handles bStartMission.Click
        Try
            SetUpdating(True)
            ' 1 - If the mission is running stop it, else start it
            Dim execStart = True
            If s21.Mission.InProgress Then
                execStart = False
            Else
                If s21.IsClockEnabled = False Then
                    If MsgBox("To start the mission ths clock must be enabled. Enable the clock?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, Me.Text) <> MsgBoxResult.Yes Then
                        ' Exit Sub inside Try still runs Finally, so the placeholders are removed.
                        Exit Sub
                    End If
                End If

                ' 2 - Set the mission parameters and the clock
                execStart = True
                ' NumericUpDown values are Decimal and are narrowed implicitly into the mission
                ' fields.
                s21.Mission.Rate = nudRate.Value
                s21.Mission.Delay = nudDelay.Value
                s21.Mission.HighTemp = nudHighTemp.Value
                s21.Mission.LowTemp = nudLowTemp.Value
                s21.Mission.Rollover = cbRollover.Checked
                s21.Mission.TimeSync = cbSynchTime.Checked
                ' The clock is written with the mission, which is how a disabled clock gets
                ' enabled after the prompt above.
                s21.RTCDate = Now
            End If

            ' 3 - start the mission by calling ExecuteVarWrite
            Dim ret As TaskAsyncResult
            ' Payload order is the start/stop flag, then the status object.
            Dim st = New ArrayList From {execStart, s21}
            ret = Me._service.ExecuteVarWrite(Me._address, "VAR_START", st.ObjectToBytes())
            ' Blocks the UI thread until the write finishes.
            TaskAsyncResult.WaitForComplete(ret)

            If Not ret.Success Then
                Throw ret.Error
            End If

            ' 4 - read status
            Threading.Thread.Sleep(500)
            ret = Me._service.ExecuteVarRead(Me._address, "VAR_SETUP_PARAMS")
            TaskAsyncResult.WaitForComplete(ret)
            If Not ret.Success Then
                Throw ret.Error
            End If

            ' The fresh status is taken from the monitored variable's value after the explicit
            ' read.
            Dim v = _dws.Vars("VAR_SETUP_PARAMS")
            s21 = TryCast(CType(v.Value, Byte()).BytesToObject(), Status21New)
            UpdateSetupUI()

            ' A new mission starts with an empty log.
            If execStart Then
                ' New data 
                mLogData = New List(Of Single)
            Else
                ' 5 - read log
                ret = Me._service.ExecuteVarRead(Me._address, "VAR_TEMPLOG")
                TaskAsyncResult.WaitForComplete(ret)
                If Not ret.Success Then
                    Throw ret.Error
                End If
                ' Same TempLog log var that Load reads in file mode.
                mLogData = CType(Me._service.GetLogVar(_address, "TempLog"), Byte()).BytesToObject()
            End If

            ' Redrawn with the freshly read s21, so times use the new FirstSampleDate and Rate.
            RefreshGrid()
            RefreshChart()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUpdating(False)
        End Try
    End Sub

    ''' <summary>
    ''' Downloads the log, then reloads s21 from the monitored variable's current value without a
    ''' new status read.
    ''' </summary>
    Private Sub bGetLog_Click(sender As Object, e As EventArgs) Handles bGetLog.Click
        Try
            SetUpdating(True)
            ' Read the log
            Dim ret As TaskAsyncResult
            ret = Me._service.ExecuteVarRead(Me._address, "VAR_TEMPLOG")
            TaskAsyncResult.WaitForComplete(ret)
            If Not ret.Success Then
                Throw ret.Error
            End If
            mLogData = CType(Me._service.GetLogVar(_address, "TempLog"), Byte()).BytesToObject()
            ' Drawn before s21 is reloaded below, so times come from the previously held status.
            RefreshGrid()
            RefreshChart()

            ' Get Status
            Dim v = _dws.Vars("VAR_SETUP_PARAMS")
            s21 = TryCast(CType(v.Value, Byte()).BytesToObject(), Status21New)
            UpdateSetupUI()
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetUpdating(False)
        End Try
    End Sub

    ''' <summary>
    ''' For example Rate 5 gives 300 seconds per row, so row 3 is at FirstSampleDate + 900 s. Alarms
    ''' use strict comparison: a value equal to HighTemp or LowTemp raises none. The label shows
    ''' True or False.
    ''' </summary>
    Private Sub RefreshGrid()
        dgwLogData.Rows.Clear()
        Dim SampleDate As Date = s21.Mission.FirstSampleDate
        Dim Rate As Integer = s21.Mission.Rate * 60

        mHighAlarmOccurred = False
        mLowAlarmOccurred = False

        If mLogData.Count > 0 Then
            For idx = 0 To mLogData.Count - 1
                dgwLogData.Rows.Add(SampleDate.AddSeconds(Rate * idx).ToString("dd/MM/yyyy HH:mm:ss"), mLogData(idx).ToString)
                If Not mHighAlarmOccurred AndAlso mLogData(idx) > s21.Mission.HighTemp Then
                    mHighAlarmOccurred = True
                End If
                If Not mLowAlarmOccurred AndAlso mLogData(idx) < s21.Mission.LowTemp Then
                    mLowAlarmOccurred = True
                End If
            Next
        End If

        lTempAlarm.Text = (mHighAlarmOccurred Or mLowAlarmOccurred).ToString
    End Sub

    ''' <summary>
    ''' Binds the samples to series 0, then rebuilds the two alarm series as horizontal two-point
    ''' lines over the same time span.
    ''' </summary>
    Private Sub RefreshChart()
        Dim SampleDate As Date = s21.Mission.FirstSampleDate
        Dim Rate As Integer = s21.Mission.Rate * 60

        Dim xl As New List(Of Date)

        If mLogData.Count > 0 Then
            For idx = 0 To mLogData.Count - 1
                xl.Add(SampleDate.AddSeconds(Rate * idx))
            Next
        End If

        chLog.Series(0).Points.DataBindXY(xl, mLogData)

        ' Removes the alarm series from a previous call so repeated refreshes don't stack lines;
        ' series 0 is kept.
        If chLog.Series.Count > 1 Then
            While chLog.Series.Count > 1
                chLog.Series.RemoveAt(1)
            End While
        End If

        chLog.Series.Add("High Alarm")
        With chLog.Series(chLog.Series.Count - 1)
            .ChartArea = chLog.ChartAreas(0).Name
            .ChartType = DataVisualization.Charting.SeriesChartType.Line
            .Color = Drawing.Color.Red
            .BorderWidth = 2
        End With

        chLog.Series(chLog.Series.Count - 1).Points.AddXY(SampleDate, s21.Mission.HighTemp)
        ' The alarm line runs from the first to the last sample time; with an empty log it ends
        ' where it starts.
        chLog.Series(chLog.Series.Count - 1).Points.AddXY(SampleDate.AddSeconds(Rate * Math.Max(mLogData.Count - 1, 0)), s21.Mission.HighTemp)


        chLog.Series.Add("Low Alarm")
        With chLog.Series(chLog.Series.Count - 1)
            .ChartArea = chLog.ChartAreas(0).Name
            .ChartType = DataVisualization.Charting.SeriesChartType.Line
            .Color = Drawing.Color.Blue
            .BorderWidth = 2
        End With

        chLog.Series(chLog.Series.Count - 1).Points.AddXY(SampleDate, s21.Mission.LowTemp)
        chLog.Series(chLog.Series.Count - 1).Points.AddXY(SampleDate.AddSeconds(Rate * Math.Max(mLogData.Count - 1, 0)), s21.Mission.LowTemp)

    End Sub

    ''' <summary>
    ''' Confirms an empty log, edits the description in a dialog, then serializes serial number,
    ''' s21, log and description into a ButtonContainer21New and writes it. Every Exit Sub path
    ''' still re-enables buttons through Finally.
    ''' </summary>
    Private Sub bSaveToFile_Click(sender As Object, e As EventArgs) Handles bSaveToFile.Click
        Try
            SetButtonEn(False)
            If mLogData.Count = 0 Then
                If MessageBox.Show("There is no log data. Continue?", Me.Name,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If
            End If

            Dim description As String = tbDescription.Text
            Using d As New fAddDescription
                d.tbDescription.Text = description
                d.tbDescription.Select()
                If d.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    Exit Sub
                End If
                description = d.tbDescription.Text.Trim()
            End Using

            ' mFileName is shared with CSV export, so after an export this dialog opens on the
            ' .csv name.
            If mFileName <> "" Then
                sfdMission.FileName = IO.Path.GetFileName(mFileName)
                sfdMission.InitialDirectory = IO.Path.GetDirectoryName(mFileName)
            End If

            sfdMission.Filter = "308 Files (*.308)|*.308"
            If sfdMission.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If sfdMission.FileName <> "" Then
                    mFileName = sfdMission.FileName
                    Dim cnt As New ButtonContainer21New
                    cnt.SerialNumber = lSerialNumber.Text
                    cnt.StatusData = s21
                    cnt.LogData = mLogData
                    cnt.Description = description
                    Dim buffer As Byte() = cnt.ObjectToBytes()
                    ' False overwrites any existing file.
                    My.Computer.FileSystem.WriteAllBytes(mFileName, buffer, False)
                    ' The trimmed description reaches the form only after a successful write.
                    tbDescription.Text = description
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetButtonEn(True)
        End Try
    End Sub

    ''' <summary>
    ''' Writes two header lines and then one "date, value" line per sample, split by the culture's
    ''' list separator. For example, where the decimal separator is a comma that separator is
    ''' usually ";" so values don't collide. The description comes from the form, not from a dialog.
    ''' </summary>
    Private Sub bCSVExport_Click(sender As Object, e As EventArgs) Handles bCSVExport.Click
        Try
            SetButtonEn(False)
            If mLogData.Count = 0 Then
                If MessageBox.Show("There is no log data. Continue?", Me.Name,
                    MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> Windows.Forms.DialogResult.Yes Then
                    Exit Sub
                End If
            End If

            If mFileName <> "" Then
                sfdMission.FileName = IO.Path.GetFileName(mFileName)
                sfdMission.InitialDirectory = IO.Path.GetDirectoryName(mFileName)
            End If

            sfdMission.Filter = "CSV File (*.csv)|*.csv"
            If sfdMission.ShowDialog() = Windows.Forms.DialogResult.OK Then
                If sfdMission.FileName <> "" Then
                    mFileName = sfdMission.FileName

                    Dim SampleDate As Date = s21.Mission.FirstSampleDate
                    Dim Rate As Integer = s21.Mission.Rate * 60

                    Using sw As IO.StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(mFileName, False)
                        sw.WriteLine("Serial Number:" & My.Application.Culture.TextInfo.ListSeparator & lSerialNumber.Text)
                        sw.WriteLine("Description:" & My.Application.Culture.TextInfo.ListSeparator & tbDescription.Text)

                        ' With an empty log only the two header lines are written.
                        For idx = 0 To mLogData.Count - 1
                            sw.WriteLine(SampleDate.AddSeconds(Rate * idx).ToString("dd/MM/yyyy HH:mm:ss") & My.Application.Culture.TextInfo.ListSeparator & mLogData(idx).ToString)
                        Next
                    End Using
                End If
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            SetButtonEn(True)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the new state; the tab layout set by _dws_VisCtls is not rebuilt here.
    ''' </summary>
    Private Sub RegDev_RegisteredChanged(IsRegistered As Boolean) Handles RegDev.RegisteredChanged
        mIsRegistered = IsRegistered
    End Sub

    ''' <summary>
    ''' Sends the current s21 to VAR_DISABLE_CLOCK. Finally always marks the status as not shown,
    ''' requests a read and restarts monitoring, so _dws_UpdateUI refreshes the UI and clears the
    ''' placeholders.
    ''' </summary>
    Private Sub bDisableClock_Click(sender As Object, e As EventArgs) Handles bDisableClock.Click
        Try
            bDisableClock.Enabled = False
            SetUpdating(True)
            Dim ret As TaskAsyncResult
            Dim ldati As New ArrayList From {s21}
            ret = Me._service.ExecuteVarWrite(Me._address, "VAR_DISABLE_CLOCK", ldati.ObjectToBytes())
            TaskAsyncResult.WaitForComplete(ret)
            If Not ret.Success Then
                Throw ret.Error
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            Try
                bDisableClock.Enabled = True
                Dim v As MonitoredVar
                v = _dws.Vars("VAR_SETUP_PARAMS")
                v.ValueIsInUI = False
                v.ReadIfNotBusy()
                _dws.MonitorEnabled = True
            Catch ex As Exception
                ' Cleared here only if restarting the read fails; otherwise _dws_UpdateUI does it.
                SetUpdating(False)
            End Try
        End Try

    End Sub

    Private Sub nudRate_ValueChanged(sender As Object, e As EventArgs) Handles nudRate.ValueChanged
        OnRateChanged()
    End Sub

    ''' <summary>
    ''' Previews the window only for a stopped live logger; for example setting the rate to 1 shows
    ''' now to now + 2048 minutes (34 h 8 min).
    ''' </summary>
    Private Sub OnRateChanged()
        If Not (mFromFile Or s21.Mission.InProgress) Then
            UpdateSafeRecord(Now, CInt(nudRate.Value), MAX_SAMPLES)
        End If

    End Sub
End Class
