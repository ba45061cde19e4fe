' Builds and drives a device window for a pulse counter. After model detection it puts the tabs in
' a fixed order and sets the titles; after firmware detection it fills the counter-type lists. Tab
' changes and logons on the three password panels lazily read device data one item per pass. The
' Setup, Datalogger and Printer panels log on and off together. Each UI update cycle checks the
' pending `_writeVariable`, reports a finished write, then falls back to "RTC" clock display.
Imports PeldedorLegacy.LanguageExtensions

Partial Public Class fSM1TCPImpCount
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus


    Protected Overrides Sub LoadAfterModelDetecting()
        MyBase.LoadAfterModelDetecting()

        ' The pages are taken by reference rather than by index: Mono's TabControl orders the
        ' designer's pages by their child index.
        Dim tpZero As TabPage = ctlTabs.TabPages("tpManufacturer")


        ' All five pages are removed and re-added so their order no longer depends on the order
        ' the designer gave them.
        ctlTabs.TabPages.Remove(tpPrinter)
        ctlTabs.TabPages.Remove(tpDatalogger)
        ctlTabs.TabPages.Remove(tpSetup)
        ctlTabs.TabPages.Remove(tpRealTime)
        ctlTabs.TabPages.Remove(tpZero)
        ctlTabs.TabPages.Add(tpRealTime)
        ctlTabs.TabPages.Add(tpSetup)
        ctlTabs.TabPages.Add(tpDatalogger)
        ctlTabs.TabPages.Add(tpPrinter)
        ' tpZero is added last, so the manufacturer page follows the real time, setup, datalogger
        ' and printer pages.
        ctlTabs.TabPages.Add(tpZero)
        ' The index is read from the page's actual position, not assumed; if the control holds
        ' only these five pages it becomes 4.
        TAB_MANUFACTURER = ctlTabs.TabPages.IndexOf(tpZero)

        _modelVerbose = "Smart1 C840 Pulse Counter"
        _title = "CALRAVEL Driver for Smart1 C840 Pulse Counter"

        lblHeader.Text = _modelVerbose
        _dws.Title = _title
        MyBase.Text = _dws.Title

        lModel.Text = _modelVerbose
        lAddress.Text = _addressDriver

        ' `_isNetScan` is only ever set to True here; for any other service type it keeps its
        ' prior value.
        If TypeOf _service Is CALRAVEL.Nodes.Devices.Device Then
            _isNetScan = True
        End If

        ' CBool throws if the logged value cannot be converted, so the stored "_oldFw" entry must
        ' be Boolean-compatible.
        _oldFW = CBool(_service.GetLogVar(_address, "_oldFw"))
    End Sub

    Protected Overrides Sub FormBeforeClosing()
        ' Releases the variables that `VarInit` set up for the datalogger clock before the window
        ' closes.
        VarTerminate()
    End Sub

    Protected Overrides Sub LoadAfterAll()
        ' If the control holds only the reordered pages, index 0 is the real-time page.
        ctlTabs.SelectedTab = ctlTabs.TabPages(0)

    End Sub
    Protected Overrides Sub DoAfterFirmwareVersionDetect()
        ' Firmware at or above the R2 major version unlocks the extra counter type and the
        ' printer-enable option.
        _ISfirmwareVersionR2 = FirmwareVersionMajorEqualThen(_firmwareVersion, _firmwareVersionR2)


        ' Clearing first keeps repeated firmware detection from duplicating entries.
        CbType1.Items.Clear()
        CbType2.Items.Clear()
        CbType3.Items.Clear()
        CbType4.Items.Clear()

        ' Older firmware omits the last counter type. With 5 strings, old firmware lists indices
        ' 0..3 and R2 lists 0..4; with one string the old range is 0 to -1 and nothing is added.
        Dim ctnMax As Integer = _counterTypeString.Length - 2

        If _ISfirmwareVersionR2 Then
            ctnMax = _counterTypeString.Length - 1
        End If

        For ctn As Integer = 0 To ctnMax
            CbType1.Items.Add(_counterTypeString(ctn))
            CbType2.Items.Add(_counterTypeString(ctn))
            CbType3.Items.Add(_counterTypeString(ctn))
            CbType4.Items.Add(_counterTypeString(ctn))

        Next

        cbEnPrinter.Visible = _ISfirmwareVersionR2

        EnableCtls(True, ModbusCtlIndex.Setup)
        EnableCtls(True, ModbusCtlIndex.Datalogger)
        EnableCtls(True, ModbusCtlIndex.Printer)

    End Sub
    Protected Overrides Sub ctlTabs_SelectedIndexChangedInternalInit()
        ' Leaving the real-time tab stops polling. Leaving the datalogger tab drops its variables
        ' and clears `_writeVariable`, which ends the "RTC" clock refresh.
        If ctlTabs.SelectedIndex <> TAB_REALTIME AndAlso _polling Then
            StopPolling()
        End If


        If ctlTabs.SelectedIndex <> TAB_DATALOGGER Then
            VarTerminate()
            _writeVariable = ""
        End If
    End Sub
    Protected Overrides Sub ctlTabs_SelectedIndexChangedInternal()
        ctlTabs_SelectedIndexChangedInternalInit()

        ' The manufacturer page skips `ctlTabs_ChangedWithoutManufacturer` entirely. When
        ' authenticated it reads the serial number, then the auto-reset value, one per pass; a
        ' later tab change or logon continues the chain.
        If ctlTabs.SelectedTab.Name = "tpManufacturer" Then
            If ctlPPManufacturer.PPIsAuthenticated Then
                If _serialNumber = "" Then
                    ReadSerialNumber()
                    Return
                ElseIf _autoReset Is Nothing Then
                    ReadAutoReset()
                    Return
                End If
            End If

            Return
        End If

        ctlTabs_ChangedWithoutManufacturer()
    End Sub

    Protected Overrides Sub ctlPPManufacturerLogon()
        ' Same read chain as selecting the manufacturer tab, so logging on there fetches whatever
        ' is still missing.
        If _serialNumber = "" Then
            ReadSerialNumber()
            Return
        ElseIf _autoReset Is Nothing Then
            ReadAutoReset()
            Return
        End If
    End Sub

    ''' <summary>
    ''' Each branch issues at most one read and returns, so data arrives over several passes.
    ''' </summary>
    Protected Overrides Sub ctlTabs_ChangedWithoutManufacturer()
        Select Case ctlTabs.SelectedIndex
            Case TAB_REALTIME
                ' On the first visit `ReadSetup` runs and polling does not start; `PollingRT` runs
                ' only once `_setup` exists.
                If _setup Is Nothing Then
                    ReadSetup()
                    Return
                End If
                PollingRT()

            Case TAB_SETUP
                If ctlPPSetup.PPIsAuthenticated AndAlso _setup Is Nothing Then
                    ReadSetup()
                    Return
                End If


            Case TAB_DATALOGGER
                If ctlPPDatalogger.PPIsAuthenticated Then
                    VarInit()

                    ' `Double.MinValue` marks a trigger time not yet read. The offsets are fetched
                    ' only after it; once both are present the clock display starts.
                    If _triggerTime = Double.MinValue Then
                        ReadTriggerTime()
                        Return
                    ElseIf _offsets Is Nothing Then
                        ReadOffset()
                        Return
                    Else
                        _writeVariable = "RTC"
                        _initTime = Now
                        _dws.MonitorEnabled = True
                    End If
                End If

            Case TAB_PRINTER
                If ctlPPPrinter.PPIsAuthenticated Then
                    If _printerSettings Is Nothing Then
                        ReadPrinterSettings()
                        Return
                    End If

                End If
        End Select
    End Sub

    ''' <summary>
    ''' Logging off any one panel logs off the other two. Each handler checks `PPIsAuthenticated`
    ''' first, so the chained `PPOnLogoff` events stop once every panel is logged off.
    ''' </summary>
    Private Sub ctlPPSetup_PPOnLogoff() Handles ctlPPSetup.PPOnLogoff
        If ctlPPDatalogger.PPIsAuthenticated Then
            ctlPPDatalogger.PPLogoff()
        End If

        If ctlPPPrinter.PPIsAuthenticated Then
            ctlPPPrinter.PPLogoff()
        End If

    End Sub
    Private Sub ctlPPDatalogger_PPOnLogoff() Handles ctlPPDatalogger.PPOnLogoff

        If ctlPPSetup.PPIsAuthenticated Then
            ctlPPSetup.PPLogoff()
        End If

        If ctlPPPrinter.PPIsAuthenticated Then
            ctlPPPrinter.PPLogoff()
        End If

    End Sub
    Private Sub ctlPPPrinter_PPOnLogoff() Handles ctlPPPrinter.PPOnLogoff
        If ctlPPSetup.PPIsAuthenticated Then
            ctlPPSetup.PPLogoff()
        End If

        If ctlPPDatalogger.PPIsAuthenticated Then
            ctlPPDatalogger.PPLogoff()
        End If

    End Sub


    Private Sub ctlPPSetup_PPOnLogon() Handles ctlPPSetup.PPOnLogon
        ' `LoginMutex` stops re-entry. Logging on the other panels raises their `PPOnLogon`, and
        ' those handlers return at once while the flag is set, so only the panel the user logged
        ' on runs its read below.
        If LoginMutex Then Return

        LoginMutex = True

        If Not ctlPPDatalogger.PPIsAuthenticated Then
            ' Each panel is logged on with its own stored password.
            ctlPPDatalogger.PPLogOn(ctlPPDatalogger.PPPassword)
        End If

        If Not ctlPPPrinter.PPIsAuthenticated Then
            ctlPPPrinter.PPLogOn(ctlPPPrinter.PPPassword)
        End If

        LoginMutex = False

        If _setup Is Nothing Then
            ReadSetup()
        End If

    End Sub
    Private Sub ctlPPDatalogger_PPOnLogon() Handles ctlPPDatalogger.PPOnLogon
        If LoginMutex Then Return

        LoginMutex = True

        If Not ctlPPSetup.PPIsAuthenticated Then
            ctlPPSetup.PPLogOn(ctlPPSetup.PPPassword)
        End If

        If Not ctlPPPrinter.PPIsAuthenticated Then
            ctlPPPrinter.PPLogOn(ctlPPPrinter.PPPassword)
        End If

        LoginMutex = False

        VarInit()

        ' Same read order as the datalogger tab, but `_initTime` and `MonitorEnabled` are not
        ' touched here.
        If _triggerTime = Double.MinValue Then
            ReadTriggerTime()
        ElseIf _offsets Is Nothing Then
            ReadOffset()
        Else
            _writeVariable = "RTC"
        End If
    End Sub
    Private Sub ctlPPPrinter_PPOnLogon() Handles ctlPPPrinter.PPOnLogon
        If LoginMutex Then Return

        LoginMutex = True

        If Not ctlPPSetup.PPIsAuthenticated Then
            ctlPPSetup.PPLogOn(ctlPPSetup.PPPassword)
        End If

        If Not ctlPPDatalogger.PPIsAuthenticated Then
            ctlPPDatalogger.PPLogOn(ctlPPDatalogger.PPPassword)
        End If

        LoginMutex = False

        If _printerSettings Is Nothing Then
            ReadPrinterSettings()
        End If
    End Sub

    ''' <summary>
    ''' Runs every update cycle. The pending write kind in `_writeVariable` decides what is checked,
    ''' and the timed writes return to "RTC" once they finish.
    ''' </summary>
    Protected Overrides Sub dws_UpdateUI_Vars0()
        MyBase.dws_UpdateUI_Vars0()

        Select Case _writeVariable
            Case "VAR_SETUP_PARAMS"
                ' On success with R2 firmware, `_newSetup` becomes the current setup and the
                ' real-time view is reconfigured; older firmware keeps the previous `_setup`.
                If WriteResult("Setup parameters set successfully.") Then
                    If _ISfirmwareVersionR2 Then
                        _setup = _newSetup
                        ConfiguraRT(_setup)
                    End If
                End If

            Case "VAR_DL_TRIGGERTIME"
                ' `_tar` is checked each cycle until it completes. Then the form is re-enabled,
                ' the outcome shown, and the state cleared so the clock display resumes.
                If _tar.IsCompleted Then
                    Enabled = True
                    SetWriting(False)

                    If _tar.Success Then
                        MessageBox.Show("Trigger time set successfully.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(_tar.Error.Message, Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    _writeVariable = "RTC"
                    _writeArg = Nothing
                    _tar = Nothing
                End If

            Case "VAR_DL_TIME"
                If _tar.IsCompleted Then
                    Enabled = True
                    SetWriting(False)

                    If _tar.Success Then
                        MessageBox.Show("Clock synchronized", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(_tar.Error.Message, Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    _writeVariable = "RTC"
                    _writeArg = Nothing
                    _tar = Nothing
                End If

            Case "VAR_RESET"
                If _tar.IsCompleted Then
                    Enabled = True
                    SetWriting(False)

                    If _tar.Success Then
                        MessageBox.Show("Counters set", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Else
                        MessageBox.Show(_tar.Error.Message, Text & " error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If

                    _writeVariable = "RTC"
                    _writeArg = Nothing
                    _tar = Nothing
                End If

            Case "RTC"
                lblTimePC.Text = Now().ToString("dd/MM/yy HH:mm:ss")

                ' The device clock is updated only when a fresh polled value arrives; `_initTime`
                ' then marks when that reading was taken.
                If _service.Var_GetPolledValueAcquired(_address, "VAR_DL_TIME") Then
                    AggiornaDeviceTime(CDate(_service.Var_GetValue(_address, "VAR_DL_TIME")))
                    _initTime = Now
                End If


            Case "VAR_PRINTER_SETTINGS"
                ' The success message goes to `WriteResult`, whose Boolean result is ignored for
                ' these writes.
                WriteResult("Printer settings set successfully.")

            Case "VAR_RESET_ETH"
                WriteResult("Reset ethernet set successfully.")

            Case "VAR_FACTORY_SETTINGS"
                WriteResult("Factory settings set successfully.")
        End Select
    End Sub
End Class
