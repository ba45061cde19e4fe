' Drives a wired environmental device that reports temperature, relative humidity, dew point and a
' heater flag, and downloads its EEPROM datalogger into per-var data blocks. Init fixes the serial
' port settings before base initialization, and CreateVars registers the device vars, either as
' real vars or as simulated ones. ReadVar queues READ tasks, and when a task runs NetRequest
' dispatches on its action and var: a read of any measured var triggers one combined device read
' that refreshes all four measured vars, while DATALOGGER actions go to ReadDatalogger.
' ReadDatalogger resumes from the EEPROM index stored on the temperature var, downloads samples in
' capped batches, and saves them through DataloggerData. Afterwards it may reset the device's
' clock and interval.
#Region " Option "

Option Explicit On
Option Strict On
Option Infer Off

#End Region

#Region " Imports "

Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Vars
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes.Drivers

#End Region

''' ------------------------------------------------------------------------------------------------
''' <summary> 
''' Device Smart1 Wired URT Datalogger   
''' </summary>
''' ------------------------------------------------------------------------------------------------
Public Class DeviceSM1WURTDL
    Inherits DeviceSM1WURT

#Region " Private consts "

    ''' <summary>
    ''' Upper limit on how far one EEPROM read may advance the index. It is copied into each
    ''' datalogged var's SamplesToDownloadByNetRequest in CreateVars. ReadDatalogger applies it to
    ''' the difference between EEPROM indexes. The code treats that difference as 4 units per
    ''' record, so 240 covers 60 records per batch.
    ''' </summary>
    Private Const _DEF_DataloggerSamplesToDownloadByNetRequest As Integer = 240

#End Region

#Region " Private classes "

    ''' <summary>
    ''' Groups the datalogger blocks of temperature, relative humidity and dew point under their
    ''' VARS_SM1W keys, so one call builds or saves all three together. The required order is
    ''' BuildBlocks, then AddEntry for each sample, then SaveBlocks.
    ''' </summary>
    Private Class DataloggerData
        Inherits CALRAVEL.Vars.Datalogger.DLMultiBlocks(Of VARS_SM1W)

        Public Overrides Sub BuildBlocks(startDateTime As Date, interval As Double)
            ' Clearing first lets ReadDatalogger call BuildBlocks again after every SaveBlocks.
            ' Each batch then starts with three fresh blocks whose start time is the timestamp
            ' that follows the last saved record.
            _kpBl.Clear()
            _kpBl.Add(VARS_SM1W.VAR_URT_TEMPERATURE, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_URT_DEWPOINT, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
        End Sub

        Public Overrides Sub SaveBlocks()
            ' Each block is handed to its own var through the iVarToDriver interface. The
            ' interface map is filled in the constructor.
            _kpVarITD.Item(VARS_SM1W.VAR_URT_TEMPERATURE).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_URT_TEMPERATURE))
            _kpVarITD.Item(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY))
            _kpVarITD.Item(VARS_SM1W.VAR_URT_DEWPOINT).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_URT_DEWPOINT))
        End Sub

        Sub New(vars As CALRAVEL.Vars.Vars)
            MyBase.New(vars)

            ' Each var is stored twice: once as the plain Var and once cast to iVarToDriver. The
            ' cast throws if the var does not implement that interface.
            _kpVar.Add(VARS_SM1W.VAR_URT_TEMPERATURE, vars.ItemFromID(VARS_SM1W.VAR_URT_TEMPERATURE))
            _kpVarITD.Add(VARS_SM1W.VAR_URT_TEMPERATURE, CType(_kpVar.Item(VARS_SM1W.VAR_URT_TEMPERATURE), CALRAVEL.Vars.Internal.iVarToDriver))

            _kpVar.Add(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, vars.ItemFromID(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY))
            _kpVarITD.Add(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, CType(_kpVar.Item(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY), CALRAVEL.Vars.Internal.iVarToDriver))

            _kpVar.Add(VARS_SM1W.VAR_URT_DEWPOINT, vars.ItemFromID(VARS_SM1W.VAR_URT_DEWPOINT))
            _kpVarITD.Add(VARS_SM1W.VAR_URT_DEWPOINT, CType(_kpVar.Item(VARS_SM1W.VAR_URT_DEWPOINT), CALRAVEL.Vars.Internal.iVarToDriver))
        End Sub

    End Class

#End Region

#Region " Request / Read / Write / Help "

    ''' <summary>
    ''' Decides whether two read tasks can be served together. Both must be READ or WRITE actions,
    ''' and then they must either target the same var or both target temperature or relative
    ''' humidity. For example, a temperature task and a humidity task are linked. A temperature task
    ''' and a dew point task are not, and neither is any pair in which task1 has another action.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READ, TASK_ACTION.WRITE
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ, TASK_ACTION.WRITE
                        ' Nothing yet
                    Case Else
                        Return False
                End Select
                ' Both tasks are READ or WRITE at this point, so the comparison works on the var's
                ' enum ID.
                Dim e1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                Dim e2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                If e1 = e2 Then Return True
                Select Case e1
                    Case VARS_SM1W.VAR_URT_TEMPERATURE,
                            VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
                        Select Case e2
                            Case VARS_SM1W.VAR_URT_TEMPERATURE,
                                    VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
                                Return True
                        End Select
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Queues a READ task at normal priority for the six vars the device can answer. The caller
    ''' receives the async result that TaskAdd returns. Any other var throws a net-request
    ''' exception.
    ''' </summary>
    Protected Overrides Function ReadVar(var As Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_FIRMWARE_VERSION,
                    VARS_SM1W.VAR_SERIAL_NUMBER,
                    VARS_SM1W.VAR_URT_TEMPERATURE,
                    VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY,
                    VARS_SM1W.VAR_URT_DEWPOINT,
                    VARS_SM1W.VAR_URT_HEATHER_STATUS
                Dim t As New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(t, ZabutLegacy.Calcara.TASK_PRIORITY.TASK_NORMAL)

            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_NETREQUEST, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Queues nothing and returns Nothing, so writes addressed to this device produce no task.
    ''' </summary>
    Protected Overrides Function WriteVar(var As Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs an executed command. READ and WRITE are dispatched by var, and both DATALOGGER actions
    ''' share one download path. Commands with any other action fall through to the base class's
    ''' NetRequest.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = CType(args.Command, TaskCommand)
        Select Case cmd.Action
            Case TASK_ACTION.READ, TASK_ACTION.WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        ' Firmware version and serial number each need their own device read. The
                        ' result is passed to the var as a string.
                        Dim firmwareVersion As String = String.Empty
                        ReadFirmware(cmd, firmwareVersion)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, firmwareVersion)
                        Exit Sub
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim serialNumber As String = String.Empty
                        ReadSerialNumber(cmd, serialNumber)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, serialNumber)
                        Exit Sub

                    Case VARS_SM1W.VAR_URT_TEMPERATURE,
                            VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY,
                            VARS_SM1W.VAR_URT_DEWPOINT,
                            VARS_SM1W.VAR_URT_HEATHER_STATUS
                        ' One device response carries all four measured values. Whichever of them
                        ' was requested, all four vars are updated from that single read.
                        Dim temperature As Single
                        Dim relativeHumidity As Single
                        Dim dewPoint As Single
                        Dim heatherStatus As Boolean
                        ReadOgniC(cmd, temperature, relativeHumidity, dewPoint, heatherStatus)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, temperature)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, relativeHumidity)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_DEWPOINT, dewPoint)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_HEATHER_STATUS, heatherStatus)
                        Exit Sub

                    Case Else
                        ' A READ or WRITE on a var this device does not handle ends here with an
                        ' exception and never reaches the base NetRequest.
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_NETREQUEST,
                                                                    "undefined Var")
                End Select
            Case TASK_ACTION.DATALOGGER, TASK_ACTION.DATALOGGER_RESET
                ReadDatalogger(cmd)
                Exit Sub 'this don't require any value to update, because data will be retrieved by PC using EEPROM notifications
        End Select

        MyBase.NetRequest(args)

    End Sub

    ''' <summary>
    ''' Sends the temperature read request and decodes the reply in cmd.RtnArgs(0). Bytes 0 to 3
    ''' hold temperature and bytes 4 to 7 hold relative humidity, each converted by PicFloattoPC.
    ''' Byte 8 is the heater flag, and any non-zero value yields True. The reply must have at least
    ''' 9 bytes, otherwise indexing fails.
    ''' </summary>
    Private Sub ReadOgniC(cmd As TaskCommand,
                          ByRef temperature As Single, ByRef relativeHumidity As Single, ByRef dewPoint As Single, ByRef heatherStatus As Boolean)
        Dim bytesTe(3) As Byte
        Dim bytesUm(3) As Byte
        SimpleReadRequest(VARS_SM1W.VAR_URT_TEMPERATURE, cmd)
        Dim bytes() As Byte = CType(cmd.RtnArgs(0), Byte())
        For i As Integer = 0 To 3
            bytesTe(i) = bytes(i)
            bytesUm(i) = bytes(i + 4)
        Next

        With CommonSM1W.Value
            temperature = .PicFloattoPC(bytesTe)
            relativeHumidity = .PicFloattoPC(bytesUm)
            ' Dew point is not read from the device. It is calculated from the humidity and
            ' temperature just decoded, so those two must be converted first.
            .DewPointOf(relativeHumidity, temperature, dewPoint)
        End With

        heatherStatus = bytes(8) <> 0
    End Sub

    ''' <summary>
    ''' Downloads new datalogger samples. The steps run in this order: read the device clock, read
    ''' the trigger interval, read the current EEPROM index, and read the logging start date. Then
    ''' it downloads every record between the stored index and the current one, and finally decides
    ''' whether the device must be reset and synchronized. After every device exchange the cancel
    ''' handle is polled without waiting, and a pending cancel aborts with
    ''' CALRAVEL_ERR_ASYNC_BANKCANCEL.
    ''' </summary>
    Private Sub ReadDatalogger(cmd As TaskCommand)
        Dim buffer As Byte() = Nothing

        Dim samplesToDownloadByNetRequest As Integer
        Dim dlLastNextEventTime As String

        Dim logMessage As String = cmd.ToString

        Dim lastEEPROMIndex As Integer
        Dim startDateTime As Date
        Dim currentEEPROMIndex As Integer
        Dim eepromMemoryThresholdToResetDevice As Integer

        Dim deviceDateTime As Date
        Dim currentNextEventTime As String = ""
        Dim dlStartLoggingDateTime As Date
        Dim triggerTime As Double
        Dim startLoggingDate As Date

        Dim dlRollover As Boolean = False
        Dim dlRolloverCount As Short

        Dim dlResetRequest As Boolean = False

        ' A new DataloggerData is built for each download. The persisted download state is kept
        ' only on the temperature var's driver interface.
        Dim dld As New DataloggerData(_vars)

        'Carica dati pregressi
        ReadDLTime(cmd, deviceDateTime, currentNextEventTime)
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_ASYNC_BANKCANCEL)
        End If

        ' The stored start date and index from the previous download are kept in locals. The new
        ' next-event time is written to the var straight away, before anything else has been read.
        With dld.VarITD(VARS_SM1W.VAR_URT_TEMPERATURE)
            dlStartLoggingDateTime = .DLLastStartLoggingDateTime
            lastEEPROMIndex = .DLLastEEPROMIndex

            dlLastNextEventTime = .DLLastNextEventTime
            .DLLastNextEventTime = currentNextEventTime
        End With

        With dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE).Datalogger
            samplesToDownloadByNetRequest = .SamplesToDownloadByNetRequest
            eepromMemoryThresholdToResetDevice = .EepromMemoryThresholdToResetDevice
        End With


        ReadDLTriggerTime(cmd, triggerTime)
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_ASYNC_BANKCANCEL)
        End If

        ' A device interval different from the configured var interval marks the device for reset.
        ' For example, a device logging every 600 s while the var is set to 300 s gives True.
        If Not dlResetRequest Then
            dlResetRequest = triggerTime <> dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE).Interval
        End If

        ReadEEPROMLastAddress(cmd, currentEEPROMIndex, dlRolloverCount)
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_ASYNC_BANKCANCEL)
        End If
        ReadDLStartLoggingDate(cmd, startLoggingDate)
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_ASYNC_BANKCANCEL)
        End If

        'manage device reset
        If Date.Compare(startLoggingDate, dlStartLoggingDateTime) = 0 Then
            ' Here the start date is unchanged. An index of 0 or less means nothing has been
            ' downloaded yet, or the index was zeroed by a previous reset. A current index below
            ' the stored one means the device restarted its memory. In both cases reading restarts
            ' at 6, which is the index whose time offset (index - 6) / 4 is zero.
            If lastEEPROMIndex <= 0 Then
                lastEEPROMIndex = 6
            ElseIf currentEEPROMIndex < lastEEPROMIndex Then
                'reset occurs
                lastEEPROMIndex = 6
            End If
        Else
            ' A different start date means a new logging session. The new date and the starting
            ' index are written to the var at once, before any sample has been downloaded.
            dlStartLoggingDateTime = startLoggingDate
            lastEEPROMIndex = 6
            dld.VarITD(VARS_SM1W.VAR_URT_TEMPERATURE).DLLastStartLoggingDateTime = dlStartLoggingDateTime
            dld.VarITD(VARS_SM1W.VAR_URT_TEMPERATURE).DLLastEEPROMIndex = lastEEPROMIndex
        End If

        ' If this is zero or negative, nothing new was logged and the whole download loop is
        ' skipped.
        Dim samplesToDownload As Integer = currentEEPROMIndex - lastEEPROMIndex
        If samplesToDownload > 0 Then
            If samplesToDownload > samplesToDownloadByNetRequest Then samplesToDownload = samplesToDownloadByNetRequest
            ' The timestamp of the first record comes from its position in memory. For example,
            ' with index 46 and interval 300 s there are (46 - 6) / 4 = 10 earlier records, so the
            ' first new sample is 3000 s after the start date.
            Dim currentDateTime As Date = startLoggingDate.AddSeconds(triggerTime * ((lastEEPROMIndex - 6) / 4))
            dld.BuildBlocks(currentDateTime, triggerTime)
            ' The current index is read again on every pass because the device keeps logging. The
            ' loop ends only when the stored index catches up with the device. A cancel exits
            ' before the batch is parsed or saved, so the stored index still points at the unsaved
            ' data.
            Do Until currentEEPROMIndex = lastEEPROMIndex
                ReadEEPROMLastAddress(cmd, currentEEPROMIndex, dlRolloverCount)
                If cmd.Cancel.WaitOne(0, False) Then Exit Do
                samplesToDownload = currentEEPROMIndex - lastEEPROMIndex
                If samplesToDownload > samplesToDownloadByNetRequest Then samplesToDownload = samplesToDownloadByNetRequest
                ReadEEPROM(cmd, lastEEPROMIndex, samplesToDownload, buffer)
                If cmd.Cancel.WaitOne(0, False) Then Exit Do

                ' Records are 4 bytes long: temperature low and high byte, then humidity low and
                ' high byte. This value is the last offset at which a whole record starts. A
                ' buffer shorter than 4 bytes makes it negative, so nothing is parsed and nothing
                ' is saved.
                Dim lessOneSample As Integer = buffer.Length - 4
                Dim i As Integer = 0
                Do Until i > lessOneSample
                    ' Each field is an unsigned 16-bit little-endian value, offset by 32768, in
                    ' tenths. For example, bytes 250 and 128 give 128*256 + 250 = 33018, then
                    ' 33018 - 32768 = 250, which is 25.0.
                    Dim temperature As Single = CSng((CSng(CShort(buffer(i + 1)) * 256 + CShort(buffer(i))) - 32768.0) / 10)
                    dld.AddEntry(VARS_SM1W.VAR_URT_TEMPERATURE, currentDateTime, temperature)
                    Dim relativeHumidity As Single = CSng((CSng(CShort(buffer(i + 3)) * 256 + CShort(buffer(i + 2))) - 32768.0) / 10)
                    dld.AddEntry(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, currentDateTime, relativeHumidity)
                    Dim dewPoint As Single = 0
                    CommonSM1W.Value.DewPointOf(relativeHumidity, temperature, dewPoint)
                    dld.AddEntry(VARS_SM1W.VAR_URT_DEWPOINT, currentDateTime, dewPoint)
                    ' Each record is one trigger interval after the previous one. The timestamps
                    ' therefore assume no gaps in logging.
                    currentDateTime = currentDateTime.AddSeconds(triggerTime)
                    i += 4
                Loop

                ' The index advances by the amount requested, not by the number of bytes actually
                ' returned.
                lastEEPROMIndex += samplesToDownload

                ' The blocks are saved and the new index is persisted after every batch, so an
                ' interrupted download resumes from the last saved batch. New blocks then start at
                ' the timestamp that follows the last record.
                If lessOneSample >= 0 Then
                    With dld
                        .SaveBlocks()
                        .VarITD(VARS_SM1W.VAR_URT_TEMPERATURE).DLLastEEPROMIndex = lastEEPROMIndex
                        .BuildBlocks(currentDateTime, triggerTime)
                    End With
                End If

                If cmd.Cancel.WaitOne(0, False) Then Exit Do
            Loop
        End If

        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_ASYNC_BANKCANCEL)
        End If
        ' Re-applies the temperature var's current value through the net-request path. This
        ' happens even when no sample was downloaded.
        MyBase.SetVarValueByNetRequestEx(dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE),
                                         dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE).Value)

        'Managing DL Reset

        'reset dovuto al fatto che eeprom dl e' piena
        If Not dlResetRequest Then
            ' An index at or beyond the threshold read from settings in CreateVars also marks the
            ' device for reset.
            dlResetRequest = (currentEEPROMIndex >= eepromMemoryThresholdToResetDevice)
        End If

        'manageing case reset = false: no reset occurs during comm, but we have to check for device time position
        Dim startInterval As Double
        ' With no reset pending yet, the device clock is read again and checked against the PC
        ' clock with a tolerance of one minute either way. For example, with the PC at 10:00:00, a
        ' device showing 10:01:30 is later than 10:01:00, so a reset is requested.
        If Not dlResetRequest Then
            ReadDLTime(cmd, _
               deviceDateTime, _
               startInterval)

            Dim pcNow As Date = Date.Now
            Dim minus1Min As Date = (pcNow).Subtract(New TimeSpan(0, 1, 0))
            Dim plus1Min As Date = (pcNow).Add(New TimeSpan(0, 1, 0))

            If Date.Compare(deviceDateTime, minus1Min) < 0 _
            Or
               Date.Compare(deviceDateTime, plus1Min) > 0 Then
                dlResetRequest = True
            End If

            If Not dlResetRequest Then
                ' Checks whether the device clock matches the number of records stored. The
                ' elapsed time since the start date must lie within two intervals of the expected
                ' time for the stored index. For example, with an interval of 300 s and index 46
                ' the expected time is 3000 s; a device clock 3700 s after the start differs by
                ' 700 s, which is more than 600 s, so a reset is requested.
                If Math.Abs(Math.Abs((deviceDateTime - dlStartLoggingDateTime).TotalSeconds) - _
                            (triggerTime * ((lastEEPROMIndex - 6) / 4))) > triggerTime * 2 Then
                    dlResetRequest = True
                End If
            End If
        End If

        ' A reset is carried out only when the var's SyncDeviceWithPCAfterDownload is set;
        ' otherwise the request is dropped without writing anything. Rollover is written as False,
        ' because dlRollover never changes in this method. The device clock is set to the PC time
        ' and the configured interval is written. The stored index is set to 0, so the next
        ' download starts again at 6.
        If dlResetRequest Then
            If dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE).Datalogger.SyncDeviceWithPCAfterDownload Then
                WriteDLRollover(dlRollover, cmd)
                WriteDLTime(Date.Now, cmd)
                Dim newInterval As Double = dld.Var(VARS_SM1W.VAR_URT_TEMPERATURE).Interval
                WriteDLTriggerTime(newInterval, cmd)
                lastEEPROMIndex = 0
                dld.VarITD(VARS_SM1W.VAR_URT_TEMPERATURE).DLLastEEPROMIndex = lastEEPROMIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' Sends a new logging interval. It must be a non-zero whole number of minutes, otherwise an
    ''' exception is thrown before anything is sent. Only the hours, minutes and seconds parts are
    ''' placed in the payload, and the days part is not sent. For example, a span of 5400 s is 1 h
    ''' 30 min 0 s, which gives the bytes {0, 30, 1}.
    ''' </summary>
    Protected Overrides Sub WriteDLTriggerTime(secs As Double, cmd As CALRAVEL.Tasks.TaskCommand)
        Dim TheCmd As New ZabutLegacy.Calcara.TaskCommandEventArgs(CType(cmd, ZabutLegacy.Calcara.TaskCommand))

        Dim cmdBytes() As Byte = WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)
        'parameters for command, please note that bytes builder is a last to first operation...
        If (secs Mod 60 > 0) OrElse (secs = 0) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_NETREQUEST, "Interval")
        End If

        Dim ts As New ZabutLegacy.Adranon.TimeSpanEx(secs)

        Dim days As Long = ts.TimeSpan.Days
        Dim hours As Integer = ts.TimeSpan.Hours
        Dim minutes As Integer = ts.TimeSpan.Minutes
        Dim seconds As Integer = ts.TimeSpan.Seconds
        Dim qP() As Byte = {CType(seconds, Byte), CType(minutes, Byte), CType(hours, Byte)}

        ' The command's arguments are replaced by the command bytes followed by the parameter
        ' bytes, and the request is then sent through TheCmd.
        With cmd.Args
            .Clear()
            .Add(cmdBytes)
            .Add(qP)
        End With

        cmd.DriverRequest(TheCmd)
    End Sub

#End Region

#Region " Create Device (view) "

    ''' <summary>
    ''' This device offers no client listener and no device window; both members return Nothing.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) _
        As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " Init / Terminate "

    ''' <summary>
    ''' The log-var and var-property accessors and the ExecuteVarRead/ExecuteVarWrite entry points
    ''' do nothing or return Nothing for this device.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(Name As String, Value As Object)
    End Sub

    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)

    End Sub

    Public Overrides Function ExecuteVarRead(VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

    ''' <summary>
    ''' Registers the device vars. Status and EEPROM-control vars are created with datalogging off.
    ''' The measured vars are created after the flag is set to True. The same VarAddress instance is
    ''' reused, and its ID and EnumID are changed before each var is created. Short-operation
    ''' protocol settings apply to the small status vars, and long-operation settings to the EEPROM
    ''' block and the measured vars.
    ''' </summary>
    Protected Overrides Sub CreateVars(theVarAddress As CALRAVEL.Vars.VarAddress)
        If Not theVarAddress.NetConfig.Simulating Then

            Dim var As Var
            Dim cfg As New VarConfig

            With MyBase.Parent.Parent.Driver
                Dim configShort As ProtocolConfig = .DefaultShortOperation
                Dim configLong As ProtocolConfig = .DefaultLongOperation

                cfg.DataloggerSupported = False

                theVarAddress.VarConfig = cfg
                theVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)

                theVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)

                theVarAddress.ID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_DEVICE)

                theVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_DEVICE)

                theVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)

                theVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                ' The rollover var starts as False.
                MyBase.SetVarValueByNetRequestEx(var, False)

                theVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)

                theVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)

                theVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)

                cfg.DataloggerSupported = True

                theVarAddress.VarConfig = cfg
                theVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_OPERATOR_PROT_REQ)

                Dim varname As String = "RW/eepromMemoryThresholdToResetDevice"
                ' Reads the reset threshold from settings, using _DEF_DL_EEPROM_MEMORY_THRESHOLD
                ' when it is absent. It then writes the value back, so the key is present in
                ' settings afterwards. The one value is applied to all three datalogged vars.
                Dim pmsEepromMemoryThresholdToResetDevice As Integer =
                    CInt(_parent.Parent.Settings.GetVal(var.Address.FullFriendlyAddress,
                                                        varname,
                                                        _DEF_DL_EEPROM_MEMORY_THRESHOLD))
                _parent.Parent.Settings.SetVal(var.Address.FullFriendlyAddress,
                                               varname,
                                               pmsEepromMemoryThresholdToResetDevice)

                With var.Datalogger
                    .SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
                    .EepromMemoryThresholdToResetDevice = pmsEepromMemoryThresholdToResetDevice
                End With

                theVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_OPERATOR_PROT_REQ)

                With var.Datalogger
                    .SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
                    .EepromMemoryThresholdToResetDevice = pmsEepromMemoryThresholdToResetDevice
                End With

                theVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
                var = _vars.Add(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_OPERATOR_PROT_REQ)

                With var.Datalogger
                    .SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
                    .EepromMemoryThresholdToResetDevice = pmsEepromMemoryThresholdToResetDevice
                End With

            End With
        Else

            ' In simulated mode each var is a SimVarAnalog added directly to the collection. Among
            ' the measured vars only temperature is created here, and no value behaviour is set on
            ' it. Its threshold is kept under a separate settings key with a "Simulate/" prefix.
            Dim var As Var
            Dim cfg As New VarConfig

            With MyBase.Parent.Parent.Driver
                Dim configShort As ProtocolConfig = .DefaultShortOperation
                Dim configLong As ProtocolConfig = .DefaultLongOperation

                cfg.DataloggerSupported = False

                theVarAddress.VarConfig = cfg
                theVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)

                theVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)

                theVarAddress.ID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_DEVICE)

                theVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)
                CType(var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_UPDATED_BY_DEVICE)

                theVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)

                theVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)
                MyBase.SetVarValueByNetRequestEx(var, False)

                theVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)

                theVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configShort)
                _vars.Add(var)

                theVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)
                _vars.Add(var)

                cfg.DataloggerSupported = True

                theVarAddress.VarConfig = cfg
                theVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
                theVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
                var = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, theVarAddress)
                var.ProtocolConfig.GetValuesFrom(configLong)
                _vars.Add(var)

                Dim name As String = "Simulate/RW/eepromMemoryThresholdToResetDevice"
                Dim pmsEepromMemoryThresholdToResetDevice As Integer =
                    CInt(_parent.Parent.Settings.GetVal(var.Address.FullFriendlyAddress,
                                                        name,
                                                        _DEF_DL_EEPROM_MEMORY_THRESHOLD))
                _parent.Parent.Settings.SetVal(var.Address.FullFriendlyAddress,
                                               name,
                                               pmsEepromMemoryThresholdToResetDevice)

                With var.Datalogger
                    .SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
                    .EepromMemoryThresholdToResetDevice = pmsEepromMemoryThresholdToResetDevice
                End With

            End With
        End If
    End Sub

    ''' <summary>
    ''' Sets the device type, model and origin fields, then forces the port settings to 9600 baud, 8
    ''' data bits, no parity, one stop bit over RS485_USB. These are written back into the address
    ''' before InitBase, so the base initialization receives them. The display name is built after
    ''' InitBase from the address's friendly address.
    ''' </summary>
    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices,
                              theVarAddress As CALRAVEL.Vars.VarAddress)
        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DEVICE_TYPE_ENV
        _deviceModel = DEVICE_MODEL_SM1W.DM_URT_DL.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_URT_DL
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim netConfig As CALRAVEL.Nodes.Drivers.NetConfig = theVarAddress.NetConfig
        netConfig.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
        netConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.RS485_USB
        theVarAddress.NetConfig = netConfig

        MyBase.InitBase(TheParent, theVarAddress)
        MyBase.Name = "Smart1 Wired URT DL " & theVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Nothing is released on termination.
    ''' </summary>
    Protected Overrides Sub Terminate()
    End Sub

#End Region

End Class
