' Answers task commands for this device by dispatching first on the command action (read or net
' scan, poll or health check, write) and then on the variable's VARS_SM1W id. Each case calls a
' device read or write routine and publishes the outcome through SetVarValueByNetRequestEx.
' Reading VAR_FIRMWARE_VERSION sets the _isVersion2_03 and _isVersion2_10 flags that later
' branches use to choose between the older protocol and the newer one, where 2.10 numbers channels
' from zero and older firmware from one. VAR_SENSOR_TYPE and VAR_REALTIME_PARAMS reads fill the
' _status_2 and _status fields that sample and trigger handling depend on, so those reads must
' come first. Poll commands fetch no channel value; they keep the USB or wired link alive and
' raise ERR_NO_DATA_YET when life messages or samples stop arriving. Variables not handled here go
' to overridable hooks that throw by default.
Imports CALRAVEL.Tasks
Imports CALRAVEL.Tasks.Utility
Imports CALRAVEL.Exceptions
Imports ZabutLegacy.Dorsara

Partial Public Class DeviceSM1WC312

    Inherits DeviceSM1W

    ''' <summary>
    ''' Every handled case ends by publishing a value, except VAR_START_MISSION, VAR_STOP_MISSION
    ''' and VAR_BATTERY_STATUS writes and the simulated early exits. Any exception from a device
    ''' routine propagates to the caller, so the variable keeps its old value.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command
        Select Case cmd.Action
            ' A network scan reads variables exactly as an ordinary read does.
            Case TASK_ACTION.ACTION_READ, TASK_ACTION.ACTION_NET_SCAN

                ' The variable's numeric EnumID is reinterpreted as a VARS_SM1W value. Ids without
                ' a case here fall to NetRequestGetVarElse.
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL

                        Dim s As String = String.Empty
                        ReadModel(cmd, s)
                        SetVarValueByNetRequestEx(cmd.Var, s)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION

                        Dim s As String = String.Empty
                        Dim fw As String = String.Empty
                        ' If ReadFirmware fails, the flag assignments are skipped and the version
                        ' flags keep whatever values an earlier successful read left.
                        Try
                            ReadFirmware(cmd, s, fw)
                            _isVersion2_01 = FirmwareVersionMajorEqualThen(s, "2.1")
                            _isVersion2_03 = FirmwareVersionMajorEqualThen(s, "2.3")
                            ' Firmware 2.10 is treated as a superset of 2.03, so forcing
                            ' _isVersion2_03 on sends 2.10 through all the newer-protocol branches
                            ' below. The extra _isVersion2_10 checks then only add the zero-based
                            ' channel index and the channel-info read.
                            _isVersion2_10 = FirmwareVersionMajorEqualThen(s, "2.10")
                            If _isVersion2_10 Then
                                _isVersion2_03 = True
                            End If
                        Catch ex2 As Exception
                            ' _detectSleeping is one-shot: the first failure after it is set
                            ' publishes "sleeping" instead of throwing and clears the flag, so a
                            ' second failure is rethrown.
                            If _detectSleeping Then
                                _detectSleeping = False
                                s = "sleeping"
                            Else
                                Throw ex2
                            End If
                        End Try
                        ' On the "sleeping" path fw is still empty, so the stored hardware version
                        ' is cleared as well.
                        _hardwareVersion = fw
                        SetVarValueByNetRequestEx(cmd.Var, s)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER

                        Dim s As String = String.Empty
                        ReadSerialNumber(cmd, s)
                        SetVarValueByNetRequestEx(cmd.Var, s)

                    Case VARS_SM1W.VAR_SENSOR_TYPE

                        If _isVersion2_03 Then
                            Dim sysStatus As New SystemStatus_2
                            ReadStatus_2(cmd, sysStatus)
                            ' The channel count kept in _status_2 is what a later VAR_SAMPLE read
                            ' passes to ReadSample_03, so this read must happen before samples are
                            ' read on newer firmware.
                            _status_2 = sysStatus
                            Dim listCW As New List(Of Pritavik_Channel_Settings)
                            ' If the status reports zero channels, the loop body never runs and an
                            ' empty array is published.
                            For tmpInt As Integer = 1 To sysStatus.channels
                                Dim tempCC As New Pritavik_Channel_Settings
                                If _isVersion2_10 Then
                                    ' The device channel index is zero-based on 2.10 and one-based
                                    ' before it. For example, the third loop pass (tmpInt = 3)
                                    ' queries channel 2 on 2.10 and channel 3 otherwise.
                                    GetChannelSettings(cmd, CByte(tmpInt - 1), tempCC)
                                Else
                                    GetChannelSettings(cmd, CByte(tmpInt), tempCC)
                                End If
                                ' A channel whose type is 0 ends the list, so channels after the
                                ' first empty slot are never read, even if the status reports
                                ' more.
                                If tempCC.type = 0 Then
                                    Exit For
                                End If
                                ' Only flux channels carry a calibration factor in their settings.
                                ' Other types keep whatever CalPar GetChannelSettings returned.
                                If tempCC.type = SENSOR_TYPE_C312.ST_CHF_FLUX Then
                                    Dim calibPar As New C312Calibration2_03
                                    If _isVersion2_10 Then
                                        ReadCalibrationParameters2_03(cmd, CByte(tmpInt - 1), calibPar)
                                    Else
                                        ReadCalibrationParameters2_03(cmd, CByte(tmpInt), calibPar)
                                    End If
                                    ' The device factor M is scaled by 1000 for display, and the
                                    ' write path divides by 1000 again. For example, M = 0.0125 is
                                    ' shown as CalPar = 12.5.
                                    tempCC.CalPar = calibPar.M * 1000.0F
                                End If
                                listCW.Add(tempCC)
                            Next

                            ' Channel information is only read on 2.10 and is cached in
                            ' _channelInfo and persisted through SaveChannelInfo.
                            If _isVersion2_10 Then
                                Dim chInfo As New ChannelInfo
                                ReadChannelInfo(cmd, chInfo)
                                _channelInfo = chInfo
                                SaveChannelInfo()
                            End If

                            SetVarValueByNetRequestEx(cmd.Var, listCW.ToArray)
                        Else
                            Dim t As SENSOR_TYPE_C312 = Nothing
                            ReadSensorType(cmd, t)
                            SetVarValueByNetRequestEx(cmd.Var, CByte(t))
                        End If

                    Case VARS_SM1W.VAR_DL_TIME

                        Dim dt As DateTime
                        ' When ReadDLTimeNew returns False, the device clock is set to the PC's
                        ' current time and that time is published, so the variable never stays
                        ' empty.
                        If ReadDLTimeNew(cmd, dt) Then
                            SetVarValueByNetRequestEx(cmd.Var, dt)
                        Else
                            dt = Now
                            WriteDLTime(dt, cmd)
                            SetVarValueByNetRequestEx(cmd.Var, dt)
                        End If

                    Case VARS_SM1W.VAR_ADDRESS

                        Dim n As Integer = 0
                        ReadAddr(cmd, n)
                        SetVarValueByNetRequestEx(cmd.Var, n)

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME

                        ' The triggers are read into the cached _status object, which must already
                        ' exist, normally from a prior VAR_REALTIME_PARAMS read. Both the trigger
                        ' variable and the realtime-params variable are then republished because
                        ' the triggers live inside that status.
                        ReadDLTriggerTime(cmd, _status.triggers)
                        SetVarValueByNetRequestEx(cmd.Var, _status.triggers)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, _status)

                    Case VARS_SM1W.VAR_SCHANNEL

                        Dim n As Integer = 0
                        ReadSchannel(cmd, n)
                        SetVarValueByNetRequestEx(cmd.Var, n)

                    Case VARS_SM1W.VAR_REALTIME_PARAMS

                        ' While simulating, the device is not queried and nothing is published.
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub

                        ' The object already held by the variable is reused when it is a
                        ' SystemStatus, so ReadStatus updates it in place. Otherwise a new one is
                        ' created.
                        Dim sysStatus As SystemStatus = TryCast(cmd.Var.Value, SystemStatus)
                        If sysStatus Is Nothing Then
                            sysStatus = New SystemStatus
                        End If

                        ReadStatus(cmd, sysStatus)
                        _status = sysStatus
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, sysStatus)
                        ' Triggers are persisted after every status read, since ReadStatus may
                        ' have refreshed _status.triggers.
                        SaveTriggers()

                    Case VARS_SM1W.VAR_ERASE_RAM

                        EraseRam(cmd)

                        ' Erasing produces no data; an empty string is published to complete the
                        ' request.
                        SetVarValueByNetRequestEx(cmd.Var, "")

                    Case VARS_SM1W.VAR_ALARMS

                        ' The newer firmware uses a different alarm record type, so the published
                        ' array's element type depends on the firmware flag.
                        If _isVersion2_03 Then

                            Dim list() As Pritavik_Alarm_Data_Inout_New = Nothing
                            GetAlarms_New(cmd, list)

                            SetVarValueByNetRequestEx(cmd.Var, list)

                        Else

                            Dim list() As Pritavik_Alarm_Data_Inout = Nothing
                            GetAlarms(cmd, list)

                            SetVarValueByNetRequestEx(cmd.Var, list)

                        End If

                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS

                        If _isVersion2_03 Then

                            Dim tmc As Integer = _calChannel

                            If _isVersion2_10 Then
                                tmc = tmc - 1
                            End If

                            If cmd.Args IsNot Nothing AndAlso cmd.Args.Count > 0 Then
                                tmc = CInt(cmd.Args(0))
                            End If

                            Dim calPar As New C312Calibration2_03
                            ReadCalibrationParameters2_03(cmd, tmc, calPar)
                            SetVarValueByNetRequestEx(cmd.Var, calPar)

                        Else

                            Dim calPar As New C312Calibration
                            ReadCalibrationParameters(cmd, calPar)
                            SetVarValueByNetRequestEx(cmd.Var, calPar)

                        End If

                    Case VARS_SM1W.VAR_RAW_SAMPLE

                        Dim res As New SamplePacketC312
                        ReadRawSample(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_UNCAL_SAMPLE

                        Dim res As New SamplePacketC312
                        ReadUncalSample(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_SAMPLE

                        If _isVersion2_03 Then

                            Dim res As New SamplePacketC312_03
                            ' _status_2 is only set by the VAR_SENSOR_TYPE read on newer firmware,
                            ' so that read must have run before this one.
                            ReadSample_03(cmd, _status_2.channels, res)
                            SetVarValueByNetRequestEx(cmd.Var, res)

                        Else

                            Dim res As New SamplePacketC312
                            ReadSample(cmd, res)
                            SetVarValueByNetRequestEx(cmd.Var, res)

                        End If

                    Case VARS_SM1W.VAR_RSSI

                        Dim res As Byte
                        ReadRSSI(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_RESET_DEVICE

                        ResetDevice(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, 0)

                    Case VARS_SM1W.VAR_DEBUG_ON

                        DebugOn(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, 0)

                    Case VARS_SM1W.VAR_DEBUG_OFF

                        DebugOff(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, 0)

                    Case VARS_SM1W.VAR_LIFEMESSAGE_TIME

                        Dim res As UShort
                        ReadLifeMessageTime(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE

                        Dim res As Byte
                        ReadRecTimeAfterLifeMessage(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_ACK_REC_TIMEOUT

                        Dim res As UInt32
                        ReadAckRecTimeout(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_FORCE_DOWNLOAD

                        ForceDownload(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, 0)

                    Case VARS_SM1W.VAR_START_CALIBRATION

                        StartCalibration(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, 0)

                    Case VARS_SM1W.VAR_BATTERY_STATUS

                        Dim res As New Battery_Status
                        ReadBatteryStatus(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_PRINTER_SETTINGS

                        Dim res As New PrinterSettingsC312
                        ReadPrinterSettings(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_DISPLAY_OPTIONS

                        Dim res As New C312_DisplayOptions
                        ReadDisplayOptions(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_SIGNAL

                        Dim res As Byte = 0
                        ReadSignal(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    ' Derived classes can handle further read variables by overriding
                    ' NetRequestGetVarElse.
                    Case Else

                        NetRequestGetVarElse(args)

                End Select

            ' Poll and health-check commands share this supervision logic. It checks the link and
            ' data freshness instead of fetching a value.
            Case TASK_ACTION.ACTION_POLL, TASK_ACTION.ACTION_HEALTH_CHECK

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_CURRENT, _
                      VARS_SM1W.VAR_DL_CHANNEL1, _
                      VARS_SM1W.VAR_DL_CHANNEL2, _
                      VARS_SM1W.VAR_DL_CHANNEL3, _
                      VARS_SM1W.VAR_DL_CHANNEL4, _
                      VARS_SM1W.VAR_DL_CHANNEL5, _
                      VARS_SM1W.VAR_DL_CHANNEL6, _
                      VARS_SM1W.VAR_DL_CHANNEL7, _
                      VARS_SM1W.VAR_DL_CHANNEL8, _
                      VARS_SM1W.VAR_DL_CHANNEL9, _
                      VARS_SM1W.VAR_LUX, _
                      VARS_SM1W.VAR_DL_CHANNEL11, _
                      VARS_SM1W.VAR_DL_CHANNEL12, _
                      VARS_SM1W.VAR_DL_CHANNEL13, _
                      VARS_SM1W.VAR_DL_CHANNEL14, _
                      VARS_SM1W.VAR_DL_CHANNEL15, _
                      VARS_SM1W.VAR_DL_CHANNEL16, _
                      VARS_SM1W.VAR_DL_CHANNEL17, _
                      VARS_SM1W.VAR_DL_CHANNEL18, _
                      VARS_SM1W.VAR_DL_CHANNEL19, _
                      VARS_SM1W.VAR_DL_CHANNEL20


                        ' On USB, _serialExists remembers whether the port was present on the
                        ' previous poll. When the port reappears, the first poll only marks it
                        ' present and reconnects the driver. Later polls reconnect after more than
                        ' five counted no-data errors, and the first of them requests
                        ' VAR_FORCE_DOWNLOAD unless a network scan is running.
                        If _isUSB Then
                            If My.Computer.Ports.SerialPortNames.Contains(_portName) Then
                                If _serialExists Then
                                    If CountErrorNoDati > 5 Then
                                        CountErrorNoDati = 0
                                        Me.Parent.Parent.Driver.Connect()
                                    End If
                                    If _firstTime Then

                                        _firstTime = False
                                        If Not Me.IsNetScan Then
                                            Me.Vars.ItemFromID("VAR_FORCE_DOWNLOAD").Read(New ArrayList)
                                        End If
                                    End If
                                Else
                                    _serialExists = True
                                    Me.Parent.Parent.Driver.Connect()
                                End If
                            Else
                                ' When the port name is missing, the flag is cleared so that the
                                ' port's return triggers a reconnect.
                                _serialExists = False

                            End If
                        ElseIf _downloadInProgress = -1 Then
                            If Me.DeleteDataAtStart Then
                                Dim start As DateTime = Now
                                ' Erasing is retried every 2 seconds for up to 2 minutes. If it
                                ' still fails, DeleteDataAtStart stays True, so the next poll
                                ' tries again.
                                Do

                                    Try
                                        EraseRam(cmd)

                                        Me.DeleteDataAtStart = False
                                    Catch ex As Exception
                                        If Now > start.AddMinutes(2) Then
                                            Exit Do
                                        Else
                                            Threading.Thread.Sleep(2000)
                                            Continue Do
                                        End If
                                    End Try
                                    ' Reached only when EraseRam succeeded; failures either leave
                                    ' the loop on timeout or continue it.
                                    Exit Do
                                Loop
                            End If
                            ' The link check runs at most once every 5 minutes. Both model reads
                            ' are attempted, and either one succeeding counts as the link
                            ' answering.
                            If _lastControlD9040.AddMinutes(5) < Now Then
                                _lastControlD9040 = Now
                                Dim modelD As String = ""
                                Dim ok_d9040 As Boolean = False
                                Try
                                    ReadModelD9040(cmd, modelD)
                                    ok_d9040 = True
                                Catch ex7 As Exception

                                End Try
                                Try
                                    ReadModel(cmd, modelD)
                                    ok_d9040 = True
                                Catch ex88 As Exception

                                End Try
                                Dim okAllDevicesWithError As Boolean = True
                                ' A reset is also requested when the link answers but the parent
                                ' reports every polled device in error.
                                If ok_d9040 AndAlso Me.Parent.Parent.AllPolledDevicesInError Then

                                    okAllDevicesWithError = False
                                End If
                                ' The reset runs when neither model read succeeded, or when the
                                ' link answered while every device was in error.
                                If Not ok_d9040 Or Not okAllDevicesWithError Then
                                    Dim ok_d9040_reset As Boolean = False
                                    Try
                                        ResetD9040(cmd)
                                        ok_d9040_reset = True
                                    Catch ex2 As Exception

                                    End Try
                                    If ok_d9040_reset Then
                                        Dim start As DateTime = Now
                                        ' After a reset, the link is probed every 500 ms for up to
                                        ' one minute until ReadModelD9040 succeeds. If ok_d9040
                                        ' was already True (the all-devices-in-error case), the
                                        ' loop exits at once.
                                        Do
                                            If ok_d9040 Then
                                                Exit Do
                                            Else
                                                Try
                                                    Threading.Thread.Sleep(500)
                                                    ReadModelD9040(cmd, modelD)
                                                    ok_d9040 = True
                                                Catch ex91 As Exception

                                                End Try
                                            End If
                                            If start.AddMinutes(1) < Now Then Exit Do
                                        Loop
                                    End If
                                End If
                            End If
                        End If

                        ' The download watchdog records when _downloadInProgress last changed. If
                        ' the value stays the same for more than one minute, it is forced back to
                        ' -1, which re-enables the maintenance branch above on later polls. For
                        ' example, a value of 37 that has not moved for 61 seconds becomes -1.
                        If _downloadInProgress > -1 Then

                            ' Comparing a Date with Nothing tests for the default Date value,
                            ' meaning no timestamp has been recorded yet.
                            If _lastDownloadTimeStamp = Nothing Then
                                _lastDownloadTimeStamp = Now
                            End If

                            'controllo variazione _downloadInProgress
                            If _lastDownloadInProgress <> _downloadInProgress Then
                                _lastDownloadInProgress = _downloadInProgress
                                _lastDownloadTimeStamp = Now
                            Else
                                'controllo tempo di attesa
                                If Now > _lastDownloadTimeStamp.AddMinutes(1) Then
                                    _downloadInProgress = -1
                                End If
                            End If
                        End If

                        Dim fondLifeMessageOk As Boolean = True
                        Dim fondSampleOk As Boolean = True

                        ' _tempoLifeMessage is a period in minutes, and 0 falls back to 5 minutes.
                        ' For example, with 10, a poll more than 10 minutes after the last data
                        ' arrival marks life messages as missing.
                        If _tempoLifeMessage = 0 Then
                            If Now > _lastDataArrival.AddMinutes(5) Then
                                fondLifeMessageOk = False
                            Else
                                fondLifeMessageOk = True
                            End If
                        Else
                            If Now > _lastDataArrival.AddMinutes(_tempoLifeMessage) Then
                                fondLifeMessageOk = False
                            Else
                                fondLifeMessageOk = True
                            End If
                        End If

                        ' Samples are expected within twice the normal transmit trigger period.
                        ' For example, a trigger of 60 s allows 120 s since the last saved data.
                        ' Without cached triggers the allowance is 30 minutes.
                        If Not _status Is Nothing AndAlso Not _status.triggers Is Nothing Then
                            If Now > _lastDataSaved.AddSeconds(_status.triggers.normal_tx_trigger_sec * 2) Then
                                fondSampleOk = False
                            Else
                                fondSampleOk = True
                            End If
                        Else
                            If Now > _lastDataSaved.AddMinutes(30) Then
                                fondSampleOk = False
                            Else
                                fondSampleOk = True
                            End If
                        End If

                        ' 0 is published only on the transition back to OK, so steady healthy
                        ' polls don't republish. A failure clears _statusComOK so the next
                        ' recovery publishes again.
                        If fondLifeMessageOk And fondSampleOk Then
                            If Not _statusComOK Then
                                _statusComOK = True
                                SetVarValueByNetRequestEx(cmd.Var, 0)
                            End If
                        Else
                            _statusComOK = False
                            Throw New CALRAVELException(DevError.ERR_NO_DATA_YET)
                        End If

                    ' Unlike reads and writes, unknown poll variables are not passed to an
                    ' overridable hook.
                    Case Else

                        Throw New CALRAVELException(DevError.ERR_INTERNAL_ERROR, "undefined Var")

                End Select

            Case TASK_ACTION.ACTION_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER

                        ' While simulating, the serial number is neither written nor published.
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub

                        Dim s As String = cmd.Args(0).ToString
                        WriteSerialNumber(cmd, s)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, s)

                    Case VARS_SM1W.VAR_ADDRESS

                        Dim n As Integer = CInt(cmd.Args(0))
                        WriteAddr(cmd, n)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, n)

                    Case VARS_SM1W.VAR_DL_TIME

                        Dim dtime As DateTime = CDate(cmd.Args(0))
                        WriteDLTime(dtime, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, dtime)

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME

                        ' An argument that is not a cTriggers is replaced by a default cTriggers,
                        ' which is then written to the device. _status must already exist, because
                        ' the triggers are stored inside it.
                        Dim ct As cTriggers = TryCast(cmd.Args(0), cTriggers)
                        If ct Is Nothing Then
                            ct = New cTriggers
                        End If
                        _status.triggers = ct
                        WriteDLTriggerTime(_status.triggers, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, ct)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, _status)
                        SaveTriggers()

                    Case VARS_SM1W.VAR_SCHANNEL

                        Dim n As Integer = CInt(cmd.Args(0))
                        WriteSchannel(cmd, n)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SCHANNEL, n)

                    ' Mission start and stop send a command only and publish no value.
                    Case VARS_SM1W.VAR_START_MISSION

                        WriteStartMission(cmd)

                    Case VARS_SM1W.VAR_STOP_MISSION

                        WriteStopMission(cmd)

                    Case VARS_SM1W.VAR_SENSOR_TYPE

                        ' On newer firmware the argument and the variable's current value are both
                        ' expected to be channel-settings arrays. The old array is compared
                        ' position by position with the new one to decide which channels need
                        ' their calibration reset.
                        If _isVersion2_03 Then
                            Dim newSettingsArray As Pritavik_Channel_Settings() = DirectCast(cmd.Args(0), Pritavik_Channel_Settings())
                            Dim oldSettingsArray As Pritavik_Channel_Settings() = DirectCast(cmd.Var.Value, Pritavik_Channel_Settings())
                            Dim sysStatus As New SystemStatus_2
                            ReadStatus_2(cmd, sysStatus)
                            For tmpInt As Integer = 1 To newSettingsArray.Length
                                ' oldTCThere is True when a channel is new or its type changed,
                                ' unless both the old and new types are thermocouples, in which
                                ' case the existing calibration is kept.
                                Dim oldTCThere As Boolean = False
                                If oldSettingsArray.Length >= tmpInt Then
                                    If oldSettingsArray(tmpInt - 1).type <> newSettingsArray(tmpInt - 1).type Then
                                        oldTCThere = True
                                        If oldSettingsArray(tmpInt - 1).Is_TC And newSettingsArray(tmpInt - 1).Is_TC Then
                                            oldTCThere = False
                                        End If
                                    End If
                                Else
                                    oldTCThere = True
                                End If
                                If _isVersion2_10 Then
                                    SetChannelSettings(cmd, CByte(tmpInt - 1), newSettingsArray(tmpInt - 1))
                                Else
                                    SetChannelSettings(cmd, CByte(tmpInt), newSettingsArray(tmpInt - 1))
                                End If

                                ' For flux channels the current calibration is read, only M is
                                ' replaced with CalPar divided by 1000, and the record is written
                                ' back, so its other fields are preserved. For example, CalPar
                                ' 12.5 gives M = 0.0125.
                                If newSettingsArray(tmpInt - 1).type = SENSOR_TYPE_C312.ST_CHF_FLUX Then
                                    Dim calibPar As New C312Calibration2_03
                                    If _isVersion2_10 Then
                                        ReadCalibrationParameters2_03(cmd, CByte(tmpInt - 1), calibPar)
                                        calibPar.M = newSettingsArray(tmpInt - 1).CalPar / 1000.0F
                                        WriteCalibrationParameters2_03(cmd, CByte(tmpInt - 1), calibPar)
                                    Else
                                        ReadCalibrationParameters2_03(cmd, CByte(tmpInt), calibPar)
                                        calibPar.M = newSettingsArray(tmpInt - 1).CalPar / 1000.0F
                                        WriteCalibrationParameters2_03(cmd, CByte(tmpInt), calibPar)
                                    End If
                                ElseIf oldTCThere Then
                                    Dim calibPar As New C312Calibration2_03
                                    If _isVersion2_10 Then
                                        WriteCalibrationParameters2_03(cmd, CByte(tmpInt - 1), calibPar)
                                    Else
                                        WriteCalibrationParameters2_03(cmd, CByte(tmpInt), calibPar)
                                    End If
                                End If

                            Next
                            ' A new, empty settings record is written in the slot right after the
                            ' last configured channel. With four channels that is slot 4 on 2.10
                            ' and slot 5 on older firmware.
                            Dim tmpPRITAVIK As New Pritavik_Channel_Settings
                            If _isVersion2_10 Then
                                SetChannelSettings(cmd, CByte(newSettingsArray.Length), tmpPRITAVIK)
                            Else
                                SetChannelSettings(cmd, CByte(newSettingsArray.Length + 1), tmpPRITAVIK)
                            End If

                            Threading.Thread.Sleep(100)
                            ' The read timeout is raised to 20000 ms before the erase, and short
                            ' pauses separate the erase from the preceding and following device
                            ' requests.
                            cmd.ProtocolConfig.Timeouts.ReadTimeoutMsecs = 20000
                            EraseRam(cmd)
                            Threading.Thread.Sleep(100)
                            If _isVersion2_10 Then
                                Dim chInfo As New ChannelInfo
                                ReadChannelInfo(cmd, chInfo)
                                _channelInfo = chInfo
                                SaveChannelInfo()
                            End If

                            SetVarValueByNetRequestEx(cmd.Var, newSettingsArray)
                        Else
                            ' Older firmware takes a single sensor-type byte instead of a settings
                            ' array.
                            Dim t As Byte = CByte(cmd.Args(0))
                            WriteSensorType(cmd, t)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SENSOR_TYPE, t)
                        End If

                    Case VARS_SM1W.VAR_ALARMS

                        If _isVersion2_03 Then

                            Dim list() As Pritavik_Alarm_Data_Inout_New = DirectCast(cmd.Args(0), Pritavik_Alarm_Data_Inout_New())
                            SetAlarms_New(cmd, list)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_ALARMS, list)

                        Else

                            Dim list() As Pritavik_Alarm_Data_Inout = DirectCast(cmd.Args(0), Pritavik_Alarm_Data_Inout())
                            SetAlarms(cmd, list)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_ALARMS, list)

                        End If

                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS

                        If _isVersion2_03 Then

                            Dim calPar As C312Calibration2_03 = DirectCast(cmd.Args(0), C312Calibration2_03)

                            ' The channel comes from the record's Canale field and is shifted down
                            ' by one on 2.10. This differs from the read path, where an explicit
                            ' channel argument is used unshifted.
                            Dim tmpc As Integer = calPar.Canale
                            If _isVersion2_10 Then
                                tmpc = tmpc - 1
                            End If
                            WriteCalibrationParameters2_03(cmd, tmpc, calPar)
                            SetVarValueByNetRequestEx(cmd.Var, calPar)

                        Else

                            Dim calPar As C312Calibration = DirectCast(cmd.Args(0), C312Calibration)

                            WriteCalibrationParameters(cmd, calPar)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, calPar)

                        End If

                    Case VARS_SM1W.VAR_LIFEMESSAGE_TIME

                        Dim o As UInt16 = CUShort(cmd.Args(0))
                        WriteLifeMessageTime(cmd, o)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_LIFEMESSAGE_TIME, o)

                    Case VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE

                        Dim o As Byte = CByte(cmd.Args(0))
                        WriteRecTimeAfterLifeMessage(cmd, o)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, o)

                    Case VARS_SM1W.VAR_ACK_REC_TIMEOUT

                        Dim o As UInt32 = CUInt(cmd.Args(0))
                        WriteAckRecTimeout(cmd, o)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ACK_REC_TIMEOUT, o)

                    Case VARS_SM1W.VAR_AVVIO

                        Dim o As Boolean = CBool(cmd.Args(0))
                        WriteAvvio(cmd, o)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, o)

                    Case VARS_SM1W.VAR_MISSION_AUTO_PARAMS

                        Dim o() As Byte = DirectCast(cmd.Args(0), Byte())
                        WriteMissionAutoParams(cmd, o)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_AUTO_PARAMS, o)

                    Case VARS_SM1W.VAR_BATTERY_STATUS

                        Dim res() As Byte = DirectCast(cmd.Args(0), Byte())
                        ' The battery status bytes are written, but no value is published back.
                        WriteBatteryStatus(cmd, res)

                    Case VARS_SM1W.VAR_PRINTER_SETTINGS

                        Dim ps As PrinterSettingsC312 = DirectCast(cmd.Args(0), PrinterSettingsC312)
                        WritePrinterSettings(cmd, ps)
                        SetVarValueByNetRequestEx(cmd.Var, ps)

                    Case VARS_SM1W.VAR_PASSWORD

                        Dim ps As C312_PwdStruct = DirectCast(cmd.Args(0), C312_PwdStruct)

                        ' A tipo of 0 only verifies the old password; any other value sets a new
                        ' one. The 1 below is published only if the called routine returns without
                        ' throwing.
                        If CInt(ps.tipo) = 0 Then
                            CheckPassword(cmd, ps.lev, ps.oldpwd)
                        Else
                            SetPassword(cmd, ps.lev, ps.oldpwd, ps.newpwd)
                        End If

                        SetVarValueByNetRequestEx(cmd.Var, 1)

                    Case VARS_SM1W.VAR_DISPLAY_OPTIONS

                        Dim o As C312_DisplayOptions = DirectCast(cmd.Args(0), C312_DisplayOptions)
                        WriteDisplayOptions(cmd, o)
                        SetVarValueByNetRequestEx(cmd.Var, o)

                    Case VARS_SM1W.VAR_SIGNAL

                        Dim o As Byte = CByte(cmd.Args(0))
                        WriteSignal(cmd, o)
                        SetVarValueByNetRequestEx(cmd.Var, o)

                    ' Derived classes can handle further write variables by overriding
                    ' NetRequestSetVarElse.
                    Case Else

                        NetRequestSetVarElse(args)

                End Select

            ' Any action other than read, scan, poll, health check or write is an internal error.
            Case Else
                Throw New CALRAVELException(DevError.ERR_INTERNAL_ERROR, "undefined Action")

        End Select

    End Sub

    ''' <summary>
    ''' This default implementation rejects every read variable not handled in NetRequest; an
    ''' override replaces the rejection.
    ''' </summary>
    Protected Overridable Sub NetRequestGetVarElse(ByVal args As TaskCommandEventArgs)
        Throw New CALRAVELException(DevError.ERR_INTERNAL_ERROR, "undefined Var")
    End Sub
    ''' <summary>
    ''' This default implementation rejects every write variable not handled in NetRequest, with its
    ''' own message text.
    ''' </summary>
    Protected Overridable Sub NetRequestSetVarElse(ByVal args As TaskCommandEventArgs)
        Throw New CALRAVELException(DevError.ERR_INTERNAL_ERROR, "Net Request undefined Var")
    End Sub

    ''' <summary>
    ''' SimpleReadRequest leaves the reply in cmd.RtnArgs(0) as a byte array holding year offset,
    ''' month, day, hour, minute and second in that order. The year is 2000 plus the first byte, so
    ''' it can only fall between 2000 and 2255. A field out of range for the Date constructor throws
    ''' ArgumentOutOfRangeException, and a reply shorter than six bytes throws an index error.
    ''' </summary>
    Protected Overrides Sub ReadDLTime(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef theDateTime As Date)

        SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)

        Dim buff() As Byte = CType(cmd.RtnArgs.Item(0), Byte())

        theDateTime = New Date(CInt(2000 + buff(0)), CInt(buff(1)), CInt(buff(2)), CInt(buff(3)), CInt(buff(4)), CInt(buff(5)))

    End Sub

End Class
