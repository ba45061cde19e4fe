' Partial form logic for a four-channel counter device window, translating between on-screen
' controls and device variables. Reads follow one pattern: mark the tab as updating, disable the
' form, register a MonitoredVar for the variable in _dws.Vars, stamp _initTime and switch
' monitoring on. Writes build a value from the controls, serialize it where needed, and pass it to
' WriteInit. UpdateSetupUI and ConfiguraRT fill the controls from a KfactorStruct, and the
' Read/Write setup pair mirrors that mapping. _ISfirmwareVersionR2 selects between two layouts,
' and under it the last entry of _counterTypeString marks a channel as a plain digital input
' rather than a counter.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes
Imports ZabutLegacy.Adranon
Imports CALRAVEL

Partial Public Class fSM1TCPImpCount
    Inherits DeviceWindowPlus

    'VAR_REALTIME_PARAMS ========================================================
    Private Sub ConfiguraRT(ByVal SP As KfactorStruct)
        ' A Nothing struct leaves every real-time label as it was.
        If Not SP Is Nothing Then
            ' Under R2 each channel can be a counter or a digital input; for inputs the total,
            ' mean and total-reset labels are blanked because they carry no counter data.
            If (_ISfirmwareVersionR2) Then
                If (SP.K(0).Counter) Then
                    lIn1.Text = "Counter 1"
                Else
                    lIn1.Text = "Digital Input 1"
                    lTotal1.Text() = ""
                    lMeanRT1.Text() = ""
                    lTotalRes1.Text() = ""
                End If
                If (SP.K(1).Counter) Then
                    lIn2.Text = "Counter 2"
                Else
                    lIn2.Text = "Digital Input 2"
                    lTotal2.Text() = ""
                    lMeanRT2.Text() = ""
                    lTotalRes2.Text() = ""
                End If
                If (SP.K(2).Counter) Then
                    lIn3.Text = "Counter 3"
                Else
                    lIn3.Text = "Digital Input 3"
                    lTotal3.Text() = ""
                    lMeanRT3.Text() = ""
                    lTotalRes3.Text() = ""
                End If
                If (SP.K(3).Counter) Then
                    lIn4.Text = "Counter 4"
                Else
                    lIn4.Text = "Digital Input 4"
                    lTotal4.Text() = ""
                    lMeanRT4.Text() = ""
                    lTotalRes4.Text() = ""
                End If
            Else
                ' Without R2 only the fifth and sixth mean labels are cleared; the per-channel
                ' captions are not touched.
                lMean5.Text = ""
                lMean6.Text = ""
            End If
        End If
    End Sub

    'VAR_SETUP_PARAMS ===========================================================
    Private Sub UpdateSetupUI(ByVal SP As KfactorStruct)
        ' Shown in the four K fields when no setup could be obtained; the other setup controls
        ' keep their previous contents in that case.
        Dim defaultstr As String = "Err"

        If SP Is Nothing Then
            K1factor.Text = defaultstr
            K2factor.Text = defaultstr
            K3factor.Text = defaultstr
            K4factor.Text = defaultstr
        Else
            ' FormatNumber with 2 gives two decimals, e.g. K = 1.5 becomes "1.50 " including the
            ' trailing space.
            K1factor.Text = FormatNumber(SP.K(0).K.ToString, 2) & " "
            K2factor.Text = FormatNumber(SP.K(1).K.ToString, 2) & " "
            K3factor.Text = FormatNumber(SP.K(2).K.ToString, 2) & " "
            K4factor.Text = FormatNumber(SP.K(3).K.ToString, 2) & " "

            ControlReadDailyTime(SP.K(0), CbDaily1, TimeFactorM1, TimeFactorH1)
            ControlReadDailyTime(SP.K(1), CbDaily2, TimeFactorM2, TimeFactorH2)
            ControlReadDailyTime(SP.K(2), CbDaily3, TimeFactorM3, TimeFactorH3)
            ControlReadDailyTime(SP.K(3), CbDaily4, TimeFactorM4, TimeFactorH4)

            ' R2 adds editable reset times and the "disabled" counter type; older firmware shows
            ' the raw type index and keeps the reset fields disabled.
            If _ISfirmwareVersionR2 Then
                AbilitaCampiAggiuntiviSetup(True)
                ' The culture's time separator is used so the text can be split again by the
                ' string overload of ControlDailyTime when writing.
                Dim formatSeparator As String = System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.TimeSeparator

                ' Two-digit hour and minute, e.g. ResetTimeH = 7 and ResetTimeM = 5 give "07:05"
                ' with a ":" separator.
                tbResH1.Text = SP.K(0).ResetTimeH.ToString("00") & formatSeparator & SP.K(0).ResetTimeM.ToString("00")
                tbResH2.Text = SP.K(1).ResetTimeH.ToString("00") & formatSeparator & SP.K(1).ResetTimeM.ToString("00")
                tbResH3.Text = SP.K(2).ResetTimeH.ToString("00") & formatSeparator & SP.K(2).ResetTimeM.ToString("00")
                tbResH4.Text = SP.K(3).ResetTimeH.ToString("00") & formatSeparator & SP.K(3).ResetTimeM.ToString("00")

                ControllaTipoContatore(0, SP.K(0), CbType1)
                ControllaTipoContatore(1, SP.K(1), CbType2)
                ControllaTipoContatore(2, SP.K(2), CbType3)
                ControllaTipoContatore(3, SP.K(3), CbType4)
            Else
                AbilitaCampiAggiuntiviSetup(False)
                CbType1.SelectedIndex = SP.K(0).Type
                CbType2.SelectedIndex = SP.K(1).Type
                CbType3.SelectedIndex = SP.K(2).Type
                CbType4.SelectedIndex = SP.K(3).Type
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps a channel's Counter flag to its type combo: a counter shows its stored Type, a
    ''' non-counter selects the last entry, and the channel's setup fields are enabled or disabled
    ''' to match.
    ''' </summary>
    Private Sub ControllaTipoContatore(count As Integer, K As Kfactor, cb As ComboBox)
        If K.Counter Then
            cb.SelectedIndex = K.Type
            AbilitaCampiContatoreSetup(count, True) 'Abilita
        Else
            cb.SelectedIndex = _counterTypeString.Length - 1
            AbilitaCampiContatoreSetup(count, False) 'Disabilita
        End If
    End Sub

    ''' <summary>
    ''' Inverse of ControllaTipoContatore, used when writing: the last combo entry means "not a
    ''' counter" and stores Type 0; any other index becomes the Type. Changes go through the ByRef
    ''' parameter into the caller's element, e.g. SP.K(0).
    ''' </summary>
    Private Sub AggiornaTipoContatore(cb As ComboBox, ByRef K As Kfactor)
        If cb.SelectedIndex = _counterTypeString.Length - 1 Then 'disabilitato
            K.Counter = False
            K.Type = 0
        Else
            K.Counter = True
            K.Type = cb.SelectedIndex
        End If
    End Sub

    ''' <summary>
    ''' Sets the enabled state of all four reset-time boxes at once.
    ''' </summary>
    Private Sub AbilitaCampiAggiuntiviSetup(ByVal en As Boolean)
        tbResH1.Enabled = en
        tbResH2.Enabled = en
        tbResH3.Enabled = en
        tbResH4.Enabled = en
    End Sub

    ''' <summary>
    ''' count is the zero-based channel number; values outside 0 to 3 change no control but, when en
    ''' is True, still reach DailyChecked.
    ''' </summary>
    Private Sub AbilitaCampiContatoreSetup(ByVal count As Integer, ByVal en As Boolean)
        Select Case count
            Case 0
                K1factor.Enabled = en
                CbDaily1.Enabled = en
                TimeFactorH1.Enabled = en
                TimeFactorM1.Enabled = en
                ' The reset-time box can only be enabled on R2 firmware, whatever en is.
                If _ISfirmwareVersionR2 Then
                    tbResH1.Enabled = en
                Else
                    tbResH1.Enabled = False
                End If
            Case 1
                K2factor.Enabled = en
                CbDaily2.Enabled = en
                TimeFactorH2.Enabled = en
                TimeFactorM2.Enabled = en
                If _ISfirmwareVersionR2 Then
                    tbResH2.Enabled = en
                Else
                    tbResH2.Enabled = False
                End If
            Case 2
                K3factor.Enabled = en
                CbDaily3.Enabled = en
                TimeFactorH3.Enabled = en
                TimeFactorM3.Enabled = en
                If _ISfirmwareVersionR2 Then
                    tbResH3.Enabled = en
                Else
                    tbResH3.Enabled = False
                End If
            Case 3
                K4factor.Enabled = en
                CbDaily4.Enabled = en
                TimeFactorH4.Enabled = en
                TimeFactorM4.Enabled = en
                If _ISfirmwareVersionR2 Then
                    tbResH4.Enabled = en
                Else
                    tbResH4.Enabled = False
                End If
        End Select
        ' Re-applies the daily checkbox afterwards, so enabling a channel does not leave its
        ' interval fields editable while daily is checked.
        If en Then
            DailyChecked(count)
        End If
    End Sub

    ''' <summary>
    ''' Parameters are minutes before hours; callers pass TimeFactorM before TimeFactorH to match.
    ''' </summary>
    Private Sub ControlReadDailyTime(ByVal Kf As Kfactor, ByVal cbDaily As CheckBox, ByVal TimeM As TextBox, ByVal TimeH As TextBox)
        TimeM.Text = FormatNumber(Kf.TimeM.ToString, 0) & " "
        TimeH.Text = FormatNumber(Kf.TimeH.ToString, 0) & " "

        ' 24 hours 0 minutes is the stored form of the daily setting, e.g. TimeH = 24 and TimeM =
        ' 0 checks the box and locks the interval fields; any other pair leaves them editable.
        If (Kf.TimeH = 24 And Kf.TimeM = 0) Then
            cbDaily.Checked = True
            TimeH.Enabled = False
            TimeM.Enabled = False
        Else
            cbDaily.Checked = False
            TimeH.Enabled = True
            TimeM.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Writes the daily setting back as the 24:00 pair, which is why the 0 to 23 hour check is
    ''' skipped for checked channels.
    ''' </summary>
    Private Sub ControlDailyTime(ByRef Kf As Kfactor, ByVal cbDaily As CheckBox, ByVal TimeM As String, ByVal timeH As String)
        If cbDaily.Checked Then
            Kf.TimeM = 0
            Kf.TimeH = 24
        Else
            ' CByte throws on text that is not a number from 0 to 255; WriteSetup catches that and
            ' writes nothing.
            Kf.TimeM = CByte(TimeM)
            Kf.TimeH = CByte(timeH)
            ' Range checks are labelled with the captions of Label14 and Label13, which the
            ' messages then quote.
            CheckFieldRange(Label14.Text, Kf.TimeH, 0, 23)
            CheckFieldRange(Label13.Text, Kf.TimeM, 0, 59)
        End If
    End Sub

    ''' <summary>
    ''' Parses a reset time typed as hours, separator, minutes, e.g. "07:30" gives ResetTimeH = 7
    ''' and ResetTimeM = 30.
    ''' </summary>
    Private Sub ControlDailyTime(ByRef Kf As Kfactor, ByVal TimeMH As String)
        Dim TimeM As String = ""
        Dim timeH As String = ""

        Dim formatSeparator As String = System.Windows.Forms.Application.CurrentCulture.DateTimeFormat.TimeSeparator
        ' Text without the separator yields a single element, so reading valueArray(1) throws and
        ' the write is abandoned by WriteSetup's handler.
        Dim valueArray As String() = TimeMH.Split(New String() {formatSeparator}, StringSplitOptions.None)

        TimeM = valueArray(1)
        timeH = valueArray(0)

        Kf.ResetTimeM = CByte(TimeM)
        Kf.ResetTimeH = CByte(timeH)
        ' Both checks use the Label40 caption, since hour and minute share one box.
        CheckFieldRange(Label40.Text, Kf.ResetTimeH, 0, 23)
        CheckFieldRange(Label40.Text, Kf.ResetTimeM, 0, 59)
    End Sub


    'Handlers ===================================================================
    Private Sub CbType1_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbType1.SelectedIndexChanged, _
                                  CbType2.SelectedIndexChanged, _
                                  CbType3.SelectedIndexChanged, _
                                  CbType4.SelectedIndexChanged
        ' Without R2 the type combos only set the type; field enabling follows the counter/input
        ' choice only on R2.
        If _ISfirmwareVersionR2 Then
            If (sender.Equals(CbType1)) Then
                ' Choosing the last entry turns the channel into a digital input and disables its
                ' counter fields.
                If CbType1.SelectedIndex = _counterTypeString.Length - 1 Then
                    AbilitaCampiContatoreSetup(0, False)
                Else
                    AbilitaCampiContatoreSetup(0, True)
                End If
            ElseIf (sender.Equals(CbType2)) Then
                If CbType2.SelectedIndex = _counterTypeString.Length - 1 Then
                    AbilitaCampiContatoreSetup(1, False)
                Else
                    AbilitaCampiContatoreSetup(1, True)
                End If

            ElseIf (sender.Equals(CbType3)) Then
                If CbType3.SelectedIndex = _counterTypeString.Length - 1 Then
                    AbilitaCampiContatoreSetup(2, False)
                Else
                    AbilitaCampiContatoreSetup(2, True)
                End If

            ElseIf (sender.Equals(CbType4)) Then
                If CbType4.SelectedIndex = _counterTypeString.Length - 1 Then
                    AbilitaCampiContatoreSetup(3, False)
                Else
                    AbilitaCampiContatoreSetup(3, True)
                End If
            End If
        End If
    End Sub


    Private Sub Cbdaily_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CbDaily4.CheckedChanged, _
                                    CbDaily2.CheckedChanged, _
                                    CbDaily1.CheckedChanged, _
                                    CbDaily3.CheckedChanged

        ' All four checkboxes share this handler; the sender picks the zero-based channel for
        ' DailyChecked.
        If (sender.Equals(CbDaily1)) Then
            DailyChecked(0)
        ElseIf (sender.Equals(CbDaily2)) Then
            DailyChecked(1)
        ElseIf (sender.Equals(CbDaily3)) Then
            DailyChecked(2)
        ElseIf (sender.Equals(CbDaily4)) Then
            DailyChecked(3)
        End If
    End Sub

    ''' <summary>
    ''' Daily mode locks the interval hour/minute boxes and, on R2, unlocks the reset-time box, so
    ''' at most one of the two time settings is editable per channel.
    ''' </summary>
    Protected Sub DailyChecked(count As Integer)
        Select Case count
            Case 0
                TimeFactorH1.Enabled = Not CbDaily1.Checked
                TimeFactorM1.Enabled = Not CbDaily1.Checked

                If _ISfirmwareVersionR2 Then
                    tbResH1.Enabled = CbDaily1.Checked
                End If
            Case 1
                TimeFactorH2.Enabled = Not CbDaily2.Checked
                TimeFactorM2.Enabled = Not CbDaily2.Checked

                If _ISfirmwareVersionR2 Then
                    tbResH2.Enabled = CbDaily2.Checked
                End If
            Case 2
                TimeFactorH3.Enabled = Not CbDaily3.Checked
                TimeFactorM3.Enabled = Not CbDaily3.Checked

                If _ISfirmwareVersionR2 Then
                    tbResH3.Enabled = CbDaily3.Checked
                End If
            Case 3
                TimeFactorH4.Enabled = Not CbDaily4.Checked
                TimeFactorM4.Enabled = Not CbDaily4.Checked

                If _ISfirmwareVersionR2 Then
                    tbResH4.Enabled = CbDaily4.Checked
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Starts continuous real-time polling, as opposed to the one-shot ReadSample; the read button
    ''' is disabled while polling runs.
    ''' </summary>
    Private Sub PollingRT()
        If Not ctlTabs.TabPages(TAB_REALTIME).Enabled Then
            EnableCtls(True, TAB_REALTIME)
        End If

        bReadRT.Enabled = False
        bStartPolling.Text = "Stop Polling"
        _polling = True
        'remember dl_time settings
        VarInit()
        Update()

        Try
            ' Marks the current monitoring session as polling.
            _writeArg = "polling"
            _dws.Vars.Add("VAR_REALTIME_PARAMS", New MonitoredVar("VAR_REALTIME_PARAMS", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            StopPolling()
        End Try
    End Sub

    ''' <summary>
    ''' Turns monitoring off before clearing the registered variables, then resets the polling
    ''' state, the fault counter and the VAR_DL_TIME properties.
    ''' </summary>
    Private Sub StopPolling()
        _dws.MonitorEnabled = False
        _dws.Vars.Clear()
        _polling = False
        bReadRT.Enabled = True
        _writeArg = Nothing
        bStartPolling.Text = "Start Polling"
        _RTFaultTimes = 0
        'restore dl_time settings
        VarTerminate()
    End Sub

    ''' <summary>
    ''' One-shot real-time read; the form stays disabled until the read completes, and on failure
    ''' this method re-enables it itself.
    ''' </summary>
    Private Sub ReadSample()
        SetUpdating(True, TAB_REALTIME)
        MyBase.Enabled = False
        Update()
        Try
            _dws.Vars.Add("VAR_REALTIME_PARAMS", New MonitoredVar("VAR_REALTIME_PARAMS", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MyBase.Enabled = True
            SetUpdating(False, TAB_REALTIME)
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The _initRTC guard stops a second call from saving the already-changed values as the
    ''' originals, which would make VarTerminate restore the wrong settings.
    ''' </summary>
    Private Sub VarInit()
        If Not _initRTC Then
            _initRTC = True
            _varDLTimeOldMonitorStatus = _service.GetVarProp(_address, "VAR_DL_TIME", Props.VarMon)
            _varDLTimeOldInterval = _service.GetVarProp(_address, "VAR_DL_TIME", Props.Interval)
            ' Interval 10 with continuous monitoring keeps VAR_DL_TIME refreshed during polling.
            _service.SetVarProp(_address, "VAR_DL_TIME", Props.Interval, 10)
            _service.SetVarProp(_address, "VAR_DL_TIME", Props.VarMon, CShort(CALRAVEL.Vars.VAR_MON.VAR_CONT_MON))
        End If

    End Sub
    ''' <summary>
    ''' Writes back the interval and monitor mode saved by VarInit and clears the flag so the next
    ''' VarInit takes a fresh snapshot.
    ''' </summary>
    Private Sub VarTerminate()
        _service.SetVarProp(_address, "VAR_DL_TIME", "Interval", CInt(_varDLTimeOldInterval))
        _service.SetVarProp(_address, "VAR_DL_TIME", "VarMon", CShort(_varDLTimeOldMonitorStatus))
        _initRTC = False
    End Sub

    'VAR_SETUP_PARAMS ---------------------------------------------------------
    Private Sub ReadSetup()
        SetUpdating(True, TAB_SETUP)
        MyBase.Enabled = False
        Update()
        Try
            _dws.Vars.Add("VAR_SETUP_PARAMS", New MonitoredVar("VAR_SETUP_PARAMS", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MyBase.Enabled = True
            SetUpdating(False, TAB_SETUP)
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' A new struct is filled entirely from the controls, so any field the form does not show is
    ''' sent with its initial value.
    ''' </summary>
    Private Sub WriteSetup()
        Try
            Dim SP As New KfactorStruct
            ' A K box that does not convert to Single throws here, before anything is sent.
            SP.K(0).K = CSng(K1factor.Text)
            SP.K(1).K = CSng(K2factor.Text)
            SP.K(2).K = CSng(K3factor.Text)
            SP.K(3).K = CSng(K4factor.Text)

            ControlDailyTime(SP.K(0), CbDaily1, TimeFactorM1.Text, TimeFactorH1.Text)
            ControlDailyTime(SP.K(1), CbDaily2, TimeFactorM2.Text, TimeFactorH2.Text)
            ControlDailyTime(SP.K(2), CbDaily3, TimeFactorM3.Text, TimeFactorH3.Text)
            ControlDailyTime(SP.K(3), CbDaily4, TimeFactorM4.Text, TimeFactorH4.Text)

            ' Only R2 sends reset times and uses the counter/input encoding; only in that case is
            ' the built setup kept in _newSetup.
            If _ISfirmwareVersionR2 Then
                ControlDailyTime(SP.K(0), tbResH1.Text)
                ControlDailyTime(SP.K(1), tbResH2.Text)
                ControlDailyTime(SP.K(2), tbResH3.Text)
                ControlDailyTime(SP.K(3), tbResH4.Text)

                AggiornaTipoContatore(CbType1, SP.K(0))
                AggiornaTipoContatore(CbType2, SP.K(1))
                AggiornaTipoContatore(CbType3, SP.K(2))
                AggiornaTipoContatore(CbType4, SP.K(3))
                _newSetup = SP
            Else
                ' Older firmware takes the combo index as the type directly.
                SP.K(0).Type = CByte(CbType1.SelectedIndex)
                SP.K(1).Type = CByte(CbType2.SelectedIndex)
                SP.K(2).Type = CByte(CbType3.SelectedIndex)
                SP.K(3).Type = CByte(CbType4.SelectedIndex)
            End If

            ' The struct is sent in binary form; reaching WriteInit means every conversion and
            ' range check above passed.
            Dim value As Object = BinSerializeEx.ObjectToBytes(SP)
            WriteInit("VAR_SETUP_PARAMS", value)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    'VAR_DL_TRIGGERTIME ------------------------------------------------------
    Protected Sub ReadTriggerTime()
        SetUpdating(True, TAB_DATALOGGER)
        Enabled = False
        Update()
        Try
            _dws.Vars.Add("VAR_DL_TRIGGERTIME", New MonitoredVar("VAR_DL_TRIGGERTIME", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MyBase.Enabled = True
            SetUpdating(False, TAB_DATALOGGER)
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Encodes the trigger time as seconds: new firmware uses hh*3600 + mm*60 + ss, e.g. 01:02:03
    ''' gives 3723; when _oldFW is set the hour is dropped and the same input gives 123.
    ''' </summary>
    Protected Sub WriteTriggerTime()
        Try
            Dim hh As Integer = SafeTo.ToInt32(HOUR.Text)
            Dim mm As Integer = SafeTo.ToInt32(MIN.Text)
            Dim ss As Integer = SafeTo.ToInt32(SEC.Text)
            Dim value As Double = If(_oldFW, ss + mm * 60, hh * 3600 + mm * 60 + ss)
            WriteInit("VAR_DL_TRIGGERTIME", value)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Sends the PC's current local time as VAR_DL_TIME.
    ''' </summary>
    Private Sub WriteDLTime()
        Try
            WriteInit("VAR_DL_TIME", Now)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    'VAR_RESET ----------------------------------------------------------------
    Private Sub ReadOffset()
        SetUpdating(True, TAB_DATALOGGER)
        MyBase.Enabled = False
        Update()
        Try
            _dws.Vars.Add("VAR_RESET", New MonitoredVar("VAR_RESET", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MyBase.Enabled = True
            SetUpdating(False, TAB_DATALOGGER)
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' choice is a bit mask of the channels to clear: bit 0 for counter 1 up to bit 3 for counter
    ''' 4, e.g. counters 1 and 3 give 1 + 4 = 5.
    ''' </summary>
    Private Sub ClearCounters()
        Try
            Dim o As New Offsets
            o.choice = 0
            If cbClCount1.Checked Then o.choice += &H1
            If cbClCount2.Checked Then o.choice += &H2
            If cbClCount3.Checked Then o.choice += &H4
            If cbClCount4.Checked Then o.choice += &H8

            ' All four offsets are parsed and range-checked even for unchecked channels, so a bad
            ' value in any box stops the whole write.
            o.Offset(0) = CSng(tbSetCount1.Text.Trim)
            o.Offset(1) = CSng(tbSetCount2.Text.Trim)
            o.Offset(2) = CSng(tbSetCount3.Text.Trim)
            o.Offset(3) = CSng(tbSetCount4.Text.Trim)

            ' Offsets must be 0 or more, with Single.MaxValue as the top; messages name the
            ' matching checkbox caption.
            CheckFieldRange(cbClCount1.Text, o.Offset(0), 0, Single.MaxValue)
            CheckFieldRange(cbClCount2.Text, o.Offset(1), 0, Single.MaxValue)
            CheckFieldRange(cbClCount3.Text, o.Offset(2), 0, Single.MaxValue)
            CheckFieldRange(cbClCount4.Text, o.Offset(3), 0, Single.MaxValue)

            Dim value As Object = BinSerializeEx.ObjectToBytes(o)
            WriteInit("VAR_RESET", value)
        Catch ex As Exception
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    'VAR_PRINTER_SETTINGS -----------------------------------------------------
    Private Sub ReadPrinterSettings()
        SetUpdating(True, TAB_PRINTER)
        MyBase.Enabled = False
        Update()
        Try
            _dws.Vars.Add("VAR_PRINTER_SETTINGS", New MonitoredVar("VAR_PRINTER_SETTINGS", _address, _service))
            _initTime = DateTime.Now
            _dws.MonitorEnabled = True
        Catch ex As Exception
            MyBase.Enabled = True
            SetUpdating(False, TAB_PRINTER)
            MessageBox.Show(ex.Message, MyBase.Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
