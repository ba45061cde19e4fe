Imports CALRAVEL.Smart1.Wired.WrapperLib.CommonSM1W
Imports System.Threading
Imports System.IO.Ports
Imports CALRAVEL.Smart1.Wired.WrapperLib.CommonSM1W.Value
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Aprovizionare
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports StruttureDati
Imports StruttureDati.Datalogger
Imports CALRAVEL.Nodes.Devices

Public Class DeviceSM1WPT100DL
    Inherits DeviceSM1W

    ''' <summary>
    ''' Default upper limit on how far the EEPROM index may advance per ReadEEPROM call during a
    ''' datalogger download; CreateVars copies it into the temperature variable's Datalogger
    ''' settings, and ReadDataloggerTemp reads it back from there.
    ''' </summary>
    Private Const _DEF_DataloggerSamplesToDownloadByNetRequest As Integer = 240

#Region "Task and NET Var Handler"

    ''' <summary>
    ''' Two queued read or polling tasks count as linked when they target the same variable. The
    ''' last-address and rollover-count variables also count as linked to each other, because one
    ''' device read (see NetRequest) fills both. Writes and bulk actions are never linked.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Dim var1 As VARS_SM1W
        Dim var2 As VARS_SM1W
        Select Case task1.Command.Action
            Case TASK_ACTION.TASK_READ, TASK_ACTION.TASK_POLLING
                Select Case task2.Command.Action
                    Case TASK_ACTION.TASK_READ, TASK_ACTION.TASK_POLLING
                        var1 = task1.Command.Var.Address.EnumID
                        var2 = task2.Command.Var.Address.EnumID
                        If var1 = var2 Then Return True
                        Select Case var1
                            ' Either order of the pair matches, because var2 is checked against
                            ' the same two values.
                            Case VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_DL_ROLLOVERCOUNT
                                Select Case var2
                                    Case VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_DL_ROLLOVERCOUNT
                                        Return True
                                End Select
                        End Select
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Queues a read task at normal device priority and returns its async handle; the device is
    ''' contacted later, when NetRequest runs. Variables not in the list, such as the calibration
    ''' parameters, throw an internal error instead of being queued.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                  VARS_SM1W.VAR_FIRMWARE_VERSION, _
                  VARS_SM1W.VAR_TEMPERATURE, _
                  VARS_SM1W.VAR_DL_TIME, _
                  VARS_SM1W.VAR_DL_TRIGGERTIME, _
                  VARS_SM1W.VAR_DL_ROLLOVERCOUNT, _
                  VARS_SM1W.VAR_DL_EEPROM_LASTADDR, _
                  VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                Dim task = New TaskSM1W(TASK_ACTION.TASK_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, TASK_PRIORITY.TP_95_NORMALDEVICE)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Same queueing as ReadVar, but with TASK_WRITE; the temperature variable is missing from the
    ''' list, so writing it throws.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                VARS_SM1W.VAR_FIRMWARE_VERSION, _
                VARS_SM1W.VAR_DL_TIME, _
                VARS_SM1W.VAR_DL_TRIGGERTIME, _
                VARS_SM1W.VAR_DL_ROLLOVERCOUNT, _
                VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                Dim task = New TaskSM1W(TASK_ACTION.TASK_WRITE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, TASK_PRIORITY.TP_95_NORMALDEVICE)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "WriteVar - invalid variable")
        End Select
    End Function

    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)
    End Sub

#End Region

#Region "NetRequest Handler"

    ''' <summary>
    ''' Runs one queued command. Read and polling commands query the device and publish the result
    ''' into the variable; bulk commands run the full datalogger download; write commands send the
    ''' value from cmd.Args(0) and then publish it. An unknown action or variable throws an internal
    ''' error.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

        Select Case cmd.Action
            Case TASK_ACTION.TASK_READ, TASK_ACTION.TASK_POLLING
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim res As String = String.Empty
                        ReadFirmware(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim res As String = String.Empty
                        ReadSerialNumber(cmd, res)
                        SetVarValueByNetRequestEx(cmd.Var, res)

                    Case VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                        Dim meanInterval As Single
                        ReadMeanInterval(cmd, meanInterval)
                        SetVarValueByNetRequestEx(cmd.Var, meanInterval)

                    Case VARS_SM1W.VAR_TEMPERATURE
                        Dim Temp As Single
                        ReadTemperature(cmd, Temp)
                        ' A reading above 84 is thrown away and the variable's current value is
                        ' published again. For example, a decoded 90.0 leaves the previous value
                        ' in place, while 25.3 is published.
                        If Temp > 84 Then Temp = CSng(cmd.Var.Value)
                        SetVarValueByNetRequestEx(cmd.Var, Temp)

                    Case VARS_SM1W.VAR_DL_TIME
                        Dim rtnDate As Date
                        Dim ts As Double
                        ' ts is filled but unused here; only the date is published.
                        ReadDLTime(cmd, rtnDate, ts)
                        SetVarValueByNetRequestEx(cmd.Var, rtnDate)

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim trigTM As Double
                        ReadDLTriggerTime(cmd, trigTM)
                        SetVarValueByNetRequestEx(cmd.Var, trigTM)

                    Case VARS_SM1W.VAR_DL_ROLLOVERCOUNT, VARS_SM1W.VAR_DL_EEPROM_LASTADDR
                        Dim EEPROMAddress As Integer
                        Dim EEPROMIndex As Int16
                        ' Both variables are looked up by ID rather than taken from cmd.Var,
                        ' because a single EEPROM-address read returns the last written address
                        ' and the rollover count together. This is why ReadTasksAreLinked pairs
                        ' them.
                        Dim VarEEPROMAddress = _vars.ItemFromID(VARS_SM1W.VAR_DL_EEPROM_LASTADDR)
                        Dim VarEEPROMIndex = _vars.ItemFromID(VARS_SM1W.VAR_DL_ROLLOVERCOUNT)
                        ReadEEPROMLastAddress(cmd, EEPROMAddress, EEPROMIndex)
                        SetVarValueByNetRequestEx(VarEEPROMAddress, EEPROMAddress)
                        SetVarValueByNetRequestEx(VarEEPROMIndex, EEPROMIndex)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "undefined Var")
                End Select

            Case TASK_ACTION.TASK_BULK_READ, TASK_ACTION.TASK_BULK_POLLING
                ReadDataloggerTemp(cmd)

            Case TASK_ACTION.TASK_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                        ' The new value is the first argument the caller queued; it is sent to the
                        ' device before the variable is updated.
                        Dim secs As Double = CDbl(cmd.Args(0))
                        WriteMeanInterval(secs, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, secs)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim dt As Date = CDate(cmd.Args(0))
                        WriteDLTime(dt, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, dt)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim secs As Double = CSng(cmd.Args(0))
                        WriteCalibration(cmd, secs)
                        SetVarValueByNetRequestEx(cmd.Var, secs)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "Net Request undefined Var")
                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Sends a plain read request; the reply payload ends up in cmd.RtnArgs(0). Its first four
    ''' bytes are a PIC-format float, which PicFloattoPC converts to a Single.
    ''' </summary>
    Private Sub ReadMeanInterval(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef meanInterval As Single)

        ' Inviato: 05 R 02
        ' Ricevuto: 05 2 FB 3F 65 DB 06
        SimpleReadRequest(VARS_SM1W.VAR_MEAN_INTERVAL_SECS, cmd)

        Dim rQ = CType(cmd.RtnArgs(0), Byte())
        Dim tmp(3) As Byte
        For i As Short = 0 To 3
            tmp(i) = rQ(i)
        Next i

        meanInterval = PicFloattoPC(tmp)
    End Sub

    ''' <summary>
    ''' Downloads the samples logged since the last saved EEPROM index into DLBlock batches. It
    ''' first reads the clock, interval, last address and logging start date, then fixes the resume
    ''' index. It reads EEPROM in chunks until caught up with the device, and finally decides
    ''' whether to restart the logger from the PC clock. Cancellation is checked after every device
    ''' call and raises ERR_CANCEL.
    ''' </summary>
    Private Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        ' leggo tutto il datalogger a partire dal campionamento precedente l'ultimo scaricato
        ' fino a quello avvenuto alla data corrente
        Dim bRQ As Byte() = Nothing
        ' EEPROM positions are byte addresses: data starts at address 6, and each sample takes 2
        ' bytes, low byte first.
        Dim eepromReadLen As Integer
        Dim DL_Time As Date
        Dim csDate As String = ""
        Dim varTemp = _vars.ItemFromID(VARS_SM1W.VAR_TEMPERATURE)
        Dim varTempInternal As iVarToDriver = varTemp
        Dim pt100CfgStr As String
        Dim ts As Double
        Dim DLStartTime As Date
        Dim DLTriggerTime As Date
        Dim deviceStartLoggingTime As Date
        Dim EEPROMAddress As Integer   ' DOPO! all'init per RW è azzerata
        Dim EEPROMIndex As Integer   ' DOPO! all'init per RW è azzerata
        Dim EEPROMDataToReadCount As Integer
        Dim rollover As Boolean = False
        Dim rolloverCount As Int16
        Dim EEPROMIndexUpLimit As Integer
        Dim firstturn As Boolean = False
        Dim mb As DLBlock = Nothing
        Dim EEPROMDataFromDeviceCount As Integer

        ' se è la prima volta che viene eseguita la task, si legge l'inizio presunto della memorizzazione
        ' ovvero la data dell'ultimo campionamento valido eseguito ed indicato dall'EEPROM MP
        cmd.ToString()
        ' The string overload returns the device time as text; it is saved below as
        ' DLLastNextEventTime after the previous text is kept in pt100CfgStr.
        ReadDLTime(cmd, deviceStartLoggingTime, csDate)
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)
        ' Loads what earlier downloads persisted on the temperature variable: the logging start
        ' date they saw, the next EEPROM index to read, and the per-request chunk limit and reset
        ' threshold.
        With varTempInternal
            DLStartTime = .DLLastStartLoggingDateTime
            EEPROMIndex = .DLLastEEPROMIndex
            pt100CfgStr = .DLLastNextEventTime
            .DLLastNextEventTime = csDate
            With varTemp.Datalogger
                EEPROMDataToReadCount = .SamplesToDownloadByNetRequest
                EEPROMIndexUpLimit = .EepromMemoryThresholdToResetDevice
            End With
        End With

        ReadDLTriggerTime(cmd, ts)
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)

        'verifico se l'intervallo impostato per il campionamento è cambiato
        If Not firstturn Then
            ' A device sampling interval that differs from the configured one forces a resync at
            ' the end.
            firstturn = (ts <> varTemp.Interval)
        End If

        ' indirizzo attuale e indirizzo ultimo EEPROM ------------------------
        ReadEEPROMLastAddress(cmd, EEPROMAddress, rolloverCount)
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)

        ' data inizio logging -------------------------------------------------
        ReadDLStartLoggingDate(cmd, DLTriggerTime)
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)

        'verifico che non sia cambiata la data di start logging o che la data sia lecita
        '(ovvero che l'indirizzo dell'ultima locazione scaricata non sia superiore all'indirizzo dell'ultima locazione raggiunta)
        If DLTriggerTime = DLStartTime Then
            ' With the same logging session, the saved index is kept only if it is positive and
            ' not past the device's last address; otherwise the download restarts at the first
            ' data address, 6. A zero index, written after a previous resync, also lands here.
            If EEPROMIndex <= 0 Then
                EEPROMIndex = 6
            ElseIf EEPROMAddress < EEPROMIndex Then
                EEPROMIndex = 6
            End If
        Else
            ' The logging start date changed, so the device was restarted: the new start is
            ' adopted, reading begins at address 6, and both values are saved at once.
            DLStartTime = DLTriggerTime
            EEPROMIndex = 6
            varTempInternal.DLLastStartLoggingDateTime = DLStartTime
            varTempInternal.DLLastEEPROMIndex = EEPROMIndex
        End If

        ' se devo leggere EEPROM
        eepromReadLen = EEPROMAddress - EEPROMIndex
        If eepromReadLen > 0 Then
            If eepromReadLen > EEPROMDataToReadCount Then eepromReadLen = EEPROMDataToReadCount
            ' Timestamp of the first unread sample: start time plus interval times the samples
            ' already read. For example, index 26 with ts = 60 is (26 - 6) / 2 = 10 samples, so
            ' the start time plus 600 s.
            DL_Time = DLStartTime.AddSeconds(ts * ((EEPROMIndex - 6) / 2))
            mb = New DLBlock(DL_Time, ts)

            ' The last address is read again on each pass because the device may keep logging
            ' during the download, so the loop chases a moving end.
            While (EEPROMAddress <> EEPROMIndex)
                ReadEEPROMLastAddress(cmd, EEPROMAddress, rolloverCount)
                If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)
                eepromReadLen = EEPROMAddress - EEPROMIndex
                If eepromReadLen > EEPROMDataToReadCount Then eepromReadLen = EEPROMDataToReadCount

                ' bRQ receives the raw bytes from EEPROMIndex onward, up to eepromReadLen bytes.
                ReadEEPROM(cmd, EEPROMIndex, eepromReadLen, bRQ)
                If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)

                ' lunghezza dei dati ricevuti
                EEPROMDataFromDeviceCount = bRQ.Length - 2

                For i = 0 To EEPROMDataFromDeviceCount Step 2
                    Dim sample As Double
                    ' Little-endian 16-bit value, offset by 32768 and scaled by tenths. For
                    ' example, high byte 128 and low byte 250 give 33018 - 32768 = 250, which is
                    ' 25.0.
                    sample = CSng(bRQ(i + 1) * 256 + bRQ(i))
                    sample -= 32768
                    sample /= 10
                    mb.Enqueue(New DLEntry(DL_Time, sample))
                    ' Each sample is one interval after the previous one, so the times carry over
                    ' into the next chunk's block.
                    DL_Time = DL_Time.AddSeconds(ts)
                Next i
                ' The index moves by the requested length, not by the number of bytes received.
                EEPROMIndex += eepromReadLen
                ' A block is delivered and the index saved only together, so a cancel resumes
                ' after the last delivered block.
                If EEPROMDataFromDeviceCount >= 0 Then
                    varTempInternal.EnqueueDataLoggerBlock(mb)
                    varTempInternal.DLLastEEPROMIndex = EEPROMIndex
                    mb = New DLBlock(DL_Time, ts)
                End If
                If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)
            End While
        End If

        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANCEL)

        ' invio i riferimenti robustezza del dato
        SetVarValueByNetRequestEx(varTemp, varTemp.Value)

        ' se il datalogger non è andato in rollover nè è andato in set della data corrente ma
        ' è stato semplicemente aggiornato fino all'ultimo campionamento eseguito,
        ' sincronizzo la macchina
        If Not firstturn Then firstturn = (EEPROMAddress >= EEPROMIndexUpLimit)
        Dim nextEventSecs As Double
        If Not firstturn Then
            ' verifico se la data di scarico posseduta nel DB del driver corrisponde alla data di campionamento
            ' stimata dall'indirizzo attuale nell'EEPROM
            ReadDLTime(cmd, deviceStartLoggingTime, nextEventSecs)

            DL_Time = DateTime.Now
            Dim dltimespan = New TimeSpan(0, 1, 0) ' un minuto
            Dim dltimemin = DL_Time.Subtract(dltimespan)
            Dim dltimemax = DL_Time.Add(dltimespan)

            ' se non è tra le date elastiche
            If deviceStartLoggingTime < dltimemin Or deviceStartLoggingTime > dltimemax Then
                firstturn = True
            End If

            ' se è tra le date elastiche
            If Not firstturn Then

                ' Compares the time elapsed on the device since logging started with the time
                ' implied by the samples read. For example, ts = 60 and index 126 imply 60
                ' samples, or 3600 s. A device elapsed time of 3700 s (difference 100 ≤ 120) keeps
                ' the device as it is, while 3800 s (difference 200) forces a resync.
                Dim stimaAttiva = Math.Abs((deviceStartLoggingTime - DLStartTime).TotalSeconds)
                ' dovrebbe essere (eepromIndex-start di memoria)*numerobytesXcamp*scadenzatempo
                Dim stimaPassiva = ts * ((EEPROMIndex - 6) / 2)
                If Math.Abs(stimaAttiva - stimaPassiva) > ts * 2 Then firstturn = True
            End If
        End If

        ' A resync happens only if the datalogger settings allow it. It writes the rollover flag
        ' (still False here), sets the device clock to now, and sets the interval to the
        ' configured one. It saves index 0, so the next download starts again from address 6.
        If firstturn Then
            If varTemp.Datalogger.SyncDeviceWithPCAfterDownload Then
                WriteDLRollover(rollover, cmd)
                WriteDLTime(Date.Now, cmd)
                ts = varTemp.Interval
                ' Throws if the configured interval is not a positive whole number of minutes; see
                ' WriteDLTriggerTime.
                WriteDLTriggerTime(ts, cmd)

                'ri-setto l'indice dell'eeprom da cui ricominciare
                EEPROMIndex = 0
                varTempInternal.DLLastEEPROMIndex = EEPROMIndex
            End If
        End If

    End Sub

    ''' <summary>
    ''' The reply holds two PIC-format floats of four bytes each; only the first, bytes 0 to 3,
    ''' becomes the temperature. Bytes 4 to 7 are converted into ratio.
    ''' </summary>
    Private Sub ReadTemperature(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Temp As Single)

        ' 1 2 3 4    6 7  '
        ' Invio 05 R 12   '
        ' Rx    05 3 f2 ff   01 06

        SimpleReadRequest(VARS_SM1W.VAR_TEMPERATURE, cmd)

        Dim rQ As Byte() = CType(cmd.RtnArgs(0), Byte())
        Dim curValArray(3) As Byte
        Dim curRatioValArray(3) As Byte
        For i As Short = 0 To 3
            curValArray(i) = rQ(i)
            curRatioValArray(i) = rQ(i + 4)
        Next i
        Temp = PicFloattoPC(curValArray)
        Dim ratio As Single = PicFloattoPC(curRatioValArray)

    End Sub

    Private Sub WriteCalibration(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal secs As Double)
        ' set parametro misura termocoppia

    End Sub

    ''' <summary>
    ''' Sends the mean interval as a 4-byte PIC float. cmd.Args is replaced by two items, the write
    ''' command code and the payload, which is the layout the driver request reads.
    ''' </summary>
    Private Sub WriteMeanInterval(ByVal secs As Double, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim trcea As TaskCommandEventArgs = New TaskCommandEventArgs(cmd)
        Dim cc As Byte() = WriteCommands(VARS_SM1W.VAR_MEAN_INTERVAL_SECS)
        Dim b(3) As Byte ' Data
        SinglePCtoPicFloat(CSng(secs), b)
        With cmd.Args
            .Clear()
            .Add(cc)
            .Add(b)
        End With
        cmd.DriverRequest(trcea)
    End Sub

    ''' <summary>
    ''' Sets the device sampling interval. The value must be a positive multiple of 60 seconds,
    ''' otherwise an internal error is thrown before anything is sent.
    ''' </summary>
    Protected Overrides Sub WriteDLTriggerTime(ByVal secs As Double, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim trcea As TaskCommandEventArgs = New TaskCommandEventArgs(cmd)
        Dim cc As Byte() = WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)

        If (secs Mod CDbl(60.0) > 0) OrElse (secs = 0) Then
            Throw New CALRAVELException(CALRAVEL_ERR.ERR_INTERNAL, "Interval")
        End If

        Dim ts As New TimeSpanEx(secs)
        Dim d As Long = CLng(ts.TimeSpan.Days)
        Dim h As Integer = CInt(ts.TimeSpan.Hours)
        Dim m As Integer = CInt(ts.TimeSpan.Minutes)
        Dim s As Integer = ts.TimeSpan.Seconds
        ' The payload is three single bytes in seconds, minutes, hours order, each taken from the
        ' TimeSpan components.
        Dim b As Byte() = {CByte(s), CByte(m), CByte(h)}
        With cmd.Args
            .Clear()
            .Add(cc)
            .Add(b)
        End With
        cmd.DriverRequest(trcea)
    End Sub

#Region "PoskupSimManager"

    Private Sub SimAnalizeDataResult(ByVal Var As Var, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
    End Sub

#End Region ' Poskupsimanager

#End Region ' NetRequest Handler

#Region "DeviceWindows"

    ''' <summary>
    ''' Returning Nothing means no client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Each read of this property loads the window class from the UI assembly by name and
    ''' initialises it with this device.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim ret = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WPT100DL")
            ret.Init("", Me, Me)
            Return ret
        End Get
    End Property

#End Region ' Device windows

#Region "PoskupSimManager"

    ''' <summary>
    ''' Answers only the "DeviceModel" and "AddressDriver" names; any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WPT100DL"
            Case "AddressDriver"
                Return MyBase.Address
        End Select
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
    End Sub

    ''' <summary>
    ''' Exposes a few properties only for temperature, logger time and mean interval. Other
    ''' variables or property names return Nothing, and so does any exception, such as a failed
    ''' lookup or cast.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim var = Me.Vars.ItemFromID(VarName)
            Select Case CType(var.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_TEMPERATURE, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                    Select Case PropName
                        Case "VarMon"
                            Return CShort(var.VarMon)
                        Case "Value"
                            Return var.Value
                        Case "PolledValueAcquired"
                            Return var.PolledValueAcquired
                        Case "Interval"
                            Return var.Interval
                        Case Else
                            Return Nothing
                    End Select
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Only logger time and mean interval accept VarMon or Interval changes; other combinations are
    ''' ignored and every exception is swallowed.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try
            Dim var = Me.Vars.ItemFromID(VarName)
            Select Case CType(var.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                    Select Case PropName
                        Case "VarMon"
                            var.VarMon = CType(CShort(Value), VAR_MON)
                        Case "Interval"
                            var.Interval = CDbl(Value)
                    End Select
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only firmware, serial number, temperature and mean interval can be read here. Others return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Dim var = Me.Vars.ItemFromID(VarName)
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_TEMPERATURE, VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                ' Reads through the variable itself with an empty argument list.
                Return var.Read(New ArrayList)
        End Select
        Return Nothing
    End Function

    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim var = Me.Vars.ItemFromID(VarName)
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_MEAN_INTERVAL_SECS
                Dim args As ArrayList = New ArrayList
                ' A single-element list, matching the cmd.Args(0) that NetRequest's write branch
                ' reads.
                args.Add(Value)
                Return var.Write(args)
        End Select
        Return Nothing
    End Function

#End Region

#Region "InitTerm"

    ''' <summary>
    ''' Builds the device variables, either real ones added by address or simulated SimVarAnalog
    ''' ones. One VarAddress is reused, with its ID and EnumID changed before each add.
    ''' DataloggerSupported stays False until just before the temperature variable, so only that
    ''' variable is created with datalogger support.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim varConfig = CType(Nothing, VarConfig)
        Dim d = Parent.Parent.Driver
        ' pc is the driver's short-operation protocol config, used for most variables; lpc, the
        ' long one, goes to the EEPROM buffer and to the real temperature variable.
        Dim pc = d.DefaultShortOperation
        Dim lpc = d.DefaultLongOperation
        Dim newVar As Var

        If Not TheVarAddress.NetConfig.Simulating Then

            ' variabili stringa firmware produttore (non responsive) -------------------------------------------------
            varConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(pc)
            End With

            ' variabili stringa firmware produttore (non responsive) -------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(pc)
            End With

            ' Parametri misura termocoppia  ---------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            newVar = _vars.Add(Me, TheVarAddress)
            With newVar
                .ProtocolConfig.GetValuesFrom(pc)
                Dim varMngr = CType(newVar, iVarToDriver)
                ' Calibration parameters can be written but not set by a net request.
                varMngr.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_SETTABLE_BY_NET)
            End With

            ' Parametri mean interval  --------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS
            newVar = _vars.Add(Me, TheVarAddress)
            With newVar
                .ProtocolConfig.GetValuesFrom(pc)
                Dim varMngr = CType(newVar, iVarToDriver)
                varMngr.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_REFRESHABLE)
            End With

            'variabili temperatura o generale -------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            newVar = _vars.Add(Me, TheVarAddress)
            With newVar
                .ProtocolConfig.GetValuesFrom(pc)
                Dim varMngr = CType(newVar, iVarToDriver)
                varMngr.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_REFRESHABLE)
            End With

            ' variabili temperatura o generale
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(pc)
            End With

            ' variabili di controllo ------------------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
            newVar = _vars.Add(Me, TheVarAddress)
            With newVar
                .ProtocolConfig.GetValuesFrom(pc)
                ' The rollover flag starts as False.
                SetVarValueByNetRequestEx(newVar, False)
            End With

            ' rollover count
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(pc)
            End With

            ' indirizzo ultimo EEPROM scritto
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(pc)
            End With

            ' Lettura EEPROM buffer ----------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(lpc)
            End With

            'variabili temperatura o generale -------------------------------------------------------------------------------
            varConfig.DataloggerSupported = True
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1W.VAR_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_TEMPERATURE
            newVar = _vars.Add(Me, TheVarAddress)
            With newVar
                .ProtocolConfig.GetValuesFrom(lpc)
                Dim varMngr = CType(newVar, iVarToDriver)
                ' The temperature variable is neither refreshable nor settable by a net request;
                ' its data arrives through datalogger blocks.
                varMngr.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_REFRESHABLE Or VAR_VALUE_BEHAVIOUR.VALUE_NOT_SETTABLE_BY_NET)

                Dim key = "RW/eepromMemoryThresholdToResetDevice"
                Dim settingsBase = _parent.Parent.Settings
                ' The reset threshold is read from settings under this variable's address, with a
                ' default value if absent. It is then written back so the key exists afterwards,
                ' and copied into the datalogger settings used by ReadDataloggerTemp.
                Dim threshold As Integer = DirectCast(settingsBase.GetVal(.Address.FullFriendlyAddress, key, _DEF_DL_EEPROM_MEMORY_THRESHOLD), Integer)
                settingsBase.SetVal(.Address.FullFriendlyAddress, key, threshold)

                ' parametri datalogger
                Dim dls = .Datalogger
                dls.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
                dls.EepromMemoryThresholdToResetDevice = threshold
            End With

        Else

            ' variabili stringa firmware produttore (non responsive) -------------------------------------------------
            varConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' variabili stringa firmware produttore (non responsive) -------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' Parametri mean interval  --------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_MEAN_INTERVAL_SECS
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)
            CType(sv, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_REFRESHABLE)

            'variabili temperatura o generale -------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)
            CType(sv, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_NOT_REFRESHABLE)

            ' variabili temperatura o generale
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' variabili di controllo ------------------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)
            SetVarValueByNetRequestEx(sv, False)

            ' rollover count
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' indirizzo ultimo EEPROM scritto
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' Lettura EEPROM buffer ----------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(lpc)
            _vars.Add(sv)

            'variabili temperatura o generale -------------------------------------------------------------------------------
            varConfig.DataloggerSupported = True
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1W.VAR_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_TEMPERATURE
            sv = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            sv.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(sv)

            ' Simulation keeps its threshold under a separate "Simulate/" key, so it does not
            ' share the real device's setting.
            Dim key = "Simulate/RW/eepromMemoryThresholdToResetDevice"
            Dim settingsBase = _parent.Parent.Settings
            Dim threshold As Integer = DirectCast(settingsBase.GetVal(sv.Address.FullFriendlyAddress, key, _DEF_DL_EEPROM_MEMORY_THRESHOLD), Integer)
            settingsBase.SetVal(sv.Address.FullFriendlyAddress, key, threshold)

            ' parametri datalogger
            Dim dls = sv.Datalogger
            dls.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            dls.EepromMemoryThresholdToResetDevice = threshold
        End If
    End Sub

    ''' <summary>
    ''' Forces 9600 baud, 8N1, overwriting any configured port settings; the port type stays the
    ''' one the device is added on. This is done before InitBase so the base initialisation sees it.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        ' Type, model and origin are set before InitBase is called.
        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_DATALOGGER
        _deviceModel = DEVICE_MODEL_SM1W.DM_PT100DL.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_PT100DL
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        ' configurazione di rete  -----------------------------------------------------------------------------------------------------------
        Dim NetCfg As NetConfig = TheVarAddress.NetConfig
        Dim cs As COMMSettings = New COMMSettings(BaudRate.Baud9600, DataBits.Eight, Parity.None, StopBits.One)
        NetCfg.Port.Settings = cs.ToString
        TheVarAddress.NetConfig = NetCfg

        MyBase.InitBase(TheParent, TheVarAddress)
        ' The display name adds the device's full address, so it is only set after the base
        ' initialisation.
        Name = "Smart1 Wired PT100 Datalogger " & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()
    End Sub

#End Region

End Class
