' Device node for an Ethernet temperature/humidity probe that talks over Smart1 TCP. It creates
' the device's variables and turns read, write and poll requests into queued tasks. When the
' driver later runs a task through NetRequest, the matching branch talks to the device and then
' publishes the result to one or more variables. A realtime read decodes a single reply frame into
' up to three measurements. A polled datalogger channel starts ReadDataloggerTemp, which rebuilds
' timed sample blocks from EEPROM chunks and queues them on the channel variables. The fields
' _FirstDowload, _FirstTime and VarIDDL persist across polls, so the first poll only republishes
' values and only one channel variable drives each download.
Imports ZabutLegacy
Imports CALRAVEL
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Simulate.Vars
Imports StruttureDati
Imports StruttureDati.Datalogger

Namespace Nodes.Devices

    ''' <summary>
    ''' Each variable's Address.EnumID, cast to VARS_SM1TCP, picks the branch taken in ReadVar,
    ''' WriteVar, NetRequest, GetVarProp and the Execute methods.
    ''' </summary>
    Public Class DeviceSM1TCPPROBEETH

        Inherits CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices.DeviceSM1TCP


        ''' <summary>
        ''' Matches header byte 6 of a datalogger block. PT_SHT records are 8 bytes (two 4-byte
        ''' values, channels 1 and 2), and PT_DS18B20 records are 4 bytes (channel 1 only).
        ''' </summary>
        Enum PROBE_TYPE
            PT_SHT = 1
            PT_DS18B20 = 2
        End Enum

        ''' <summary>
        ''' Stays True until the first datalogger download attempt. That first call only republishes
        ''' the current channel values and reads no EEPROM.
        ''' </summary>
        Protected _FirstDowload As Boolean = True
        ''' <summary>
        ''' Together with VarIDDL, this latches the first polled channel variable. Only that
        ''' variable triggers downloads, because one download fills every channel.
        ''' </summary>
        Protected _FirstTime As Boolean = True


        ''' <summary>
        ''' Stays VAR_NONE until the first polled datalogger request sets it.
        ''' </summary>
        Protected VarIDDL As VARS_SM1TCP = VARS_SM1TCP.VAR_NONE

        Public Sub New()
            MyBase.New()
        End Sub

#Region "Vars"

        ''' <summary>
        ''' Milliseconds to sleep (20 s) after the device answers &amp;HFF, before asking for the
        ''' datalogger data again.
        ''' </summary>
        Protected Const WAITING_TIME As Integer = 20000
        ''' <summary>
        ''' Two tasks are linked only when both are reads (READ or FORCE_READ) or both are polls
        ''' (POLLED or FORCE_POLLED), and they target the same variable or channels 1 and 2 in
        ''' either order. For example, READ CH1 with FORCE_READ CH2 gives True, but READ CH1 with
        ''' POLLED CH1 gives False. Write tasks and any other action always give False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
            Dim ActionTask1 As CALRAVEL.Tasks.TASK_ACTION = task1.Command.Action, ActionTask2 As CALRAVEL.Tasks.TASK_ACTION
            Dim Var1Address, Var2Address As VarAddress
            Dim VarIDTask1, VarIDTask2 As VARS_SM1TCP

            Select Case ActionTask1
                Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.FORCE_READ
                    ActionTask2 = task2.Command.Action
                    ' A read task is never linked to a poll or write task, even for the same
                    ' variable.
                    If ActionTask2 <> CALRAVEL.Tasks.TASK_ACTION.READ And ActionTask2 <> CALRAVEL.Tasks.TASK_ACTION.FORCE_READ Then Return False

                    Var1Address = task1.Command.Var.Address : VarIDTask1 = Var1Address.EnumID
                    Var2Address = task2.Command.Var.Address : VarIDTask2 = Var2Address.EnumID

                    If VarIDTask1 = VarIDTask2 Then Return True
                    ' Channels 1 and 2 come from the same realtime frame and the same SHT block,
                    ' so these two requests count as one. Channels 3 and 4 link only with
                    ' themselves.
                    If (VarIDTask1 = VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarIDTask2 = VARS_SM1TCP.VAR_DL_CHANNEL2) OrElse (VarIDTask2 = VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarIDTask1 = VARS_SM1TCP.VAR_DL_CHANNEL2) Then Return True
                    Return False
                Case CALRAVEL.Tasks.TASK_ACTION.POLLED, CALRAVEL.Tasks.TASK_ACTION.FORCE_POLLED
                    ActionTask2 = task2.Command.Action
                    If ActionTask2 <> CALRAVEL.Tasks.TASK_ACTION.POLLED And ActionTask2 <> CALRAVEL.Tasks.TASK_ACTION.FORCE_POLLED Then Return False

                    Var1Address = task1.Command.Var.Address : VarIDTask1 = Var1Address.EnumID
                    Var2Address = task2.Command.Var.Address : VarIDTask2 = Var2Address.EnumID

                    If VarIDTask1 = VarIDTask2 Then Return True
                    ' Same channel 1/2 pairing as the read case, written as two one-way tests.
                    If VarIDTask1 = VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarIDTask2 = VARS_SM1TCP.VAR_DL_CHANNEL2 Then Return True
                    If VarIDTask2 = VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarIDTask1 = VARS_SM1TCP.VAR_DL_CHANNEL2 Then Return True
                    Return False
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Only the listed IDs can be read. Each one becomes a READ task at NORMAL priority on the
        ''' driver two levels up, and the caller gets the task's async result. Any other ID throws
        ''' before a task is queued.
        ''' </summary>
        Protected Overrides Function ReadVar(ByVal [var] As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim VarAsyncResult As ZabutLegacy.Calcara.TaskAsyncResult
            Dim task As Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP

            Select Case CType([var].Address.EnumID, VARS_SM1TCP)

                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION,
                    VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME,
                    VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3, VARS_SM1TCP.VAR_DL_CHANNEL4

                    task = New Tasks.TaskSM1TCP(CALRAVEL.Tasks.TASK_ACTION.READ, _parent.Parent.Driver, Me, [var], args)
                    VarAsyncResult = TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)

                Case Else

                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "ReadVar undefined Var")

            End Select

            Return VarAsyncResult
        End Function
        ''' <summary>
        ''' Writable IDs are queued as WRITE tasks in the same way. VAR_AVVIO is writable here but
        ''' not readable through ReadVar.
        ''' </summary>
        Protected Overrides Function WriteVar(ByVal [var] As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim VarAsyncResult As ZabutLegacy.Calcara.TaskAsyncResult
            Dim task As Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP

            Select Case CType([var].Address.EnumID, VARS_SM1TCP)

                Case VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME,
                    VARS_SM1TCP.VAR_AVVIO, VARS_SM1TCP.VAR_SERIAL_NUMBER

                    task = New Tasks.TaskSM1TCP(CALRAVEL.Tasks.TASK_ACTION.WRITE, _parent.Parent.Driver, Me, [var], args)
                    VarAsyncResult = TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)

                Case Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "WriteVar - invalid variable")

            End Select

            Return VarAsyncResult
        End Function
        ''' <summary>
        ''' Deliberately empty: a change of variable value causes no device traffic.
        ''' </summary>
        Protected Overrides Sub VarIsChanged(ByVal var As Vars.Var, ByVal reason As Vars.VAR_CHANGED_REASON)
        End Sub
#End Region


        ''' <summary>
        ''' Runs a queued command on the driver side. It dispatches first on the action, then on the
        ''' variable. Each branch does its device I/O through a helper and then publishes the value
        ''' with SetVarValueByNetRequestEx. Unknown actions or variables throw a DriverErr
        ''' exception.
        ''' </summary>
        Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
            Dim TheCmd As CALRAVEL.Tasks.TaskCommand = args.Command

            Select Case TheCmd.Action
                Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.FORCE_READ

                    Select Case CType(TheCmd.Var.Address.EnumID, VARS_SM1TCP)

                        Case VARS_SM1TCP.VAR_MODEL
                            Dim value As String = String.Empty
                            ReadModel(TheCmd, value)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                            Dim value As String = String.Empty
                            ReadFirmware(TheCmd, value)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            Dim value As String = String.Empty
                            ReadSerialNumber(TheCmd, value)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case VARS_SM1TCP.VAR_DL_TIME
                            Dim value As Date
                            ReadDLTime(TheCmd, value)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
                            Dim value As Double
                            ReadDLTriggerTime(TheCmd, value)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        ' A request for any of these IDs does one realtime read and updates all
                        ' four variables at once. So reading channel 2 also refreshes the
                        ' parameters, channel 1 and channel 3. When simulating, nothing is read or
                        ' published. VAR_DL_CHANNEL4 is not listed, so a read of it reaches Case
                        ' Else.
                        Case VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3

                            If Not TheCmd.Var.Address.NetConfig.Simulating Then
                                Dim rt As New RealTimeEP
                                ReadRealTimeEP(TheCmd, rt)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_REALTIME_PARAMS, rt)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL1, rt.Temperature)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL2, rt.Humidity)
                                ' Temperature2 is filled only when the frame reports more than two
                                ' sensors. Otherwise channel 3 receives whatever value the fresh
                                ' RealTimeEP holds.
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL3, rt.Temperature2)
                            End If

                        Case Else

                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "undefined Var")

                    End Select

                ' Polled requests come only for the datalogger channels and start a datalogger
                ' download.
                Case CALRAVEL.Tasks.TASK_ACTION.FORCE_POLLED, CALRAVEL.Tasks.TASK_ACTION.POLLED

                    Select Case CType(TheCmd.Var.Address.EnumID, VARS_SM1TCP)
                        Case VARS_SM1TCP.VAR_DL_CHANNEL1, _
                            VARS_SM1TCP.VAR_DL_CHANNEL2, _
                            VARS_SM1TCP.VAR_DL_CHANNEL3, _
                            VARS_SM1TCP.VAR_DL_CHANNEL4
                            ' The first polled channel to arrive is stored in VarIDDL. From then
                            ' on, polls of any other channel return without work, so one device
                            ' download runs per polling round instead of one per channel.
                            If _FirstTime Then
                                _FirstTime = False
                                VarIDDL = CType(TheCmd.Var.Address.EnumID, VARS_SM1TCP)
                            Else
                                If VarIDDL <> TheCmd.Var.Address.EnumID Then Exit Sub
                            End If
                            ReadDataloggerTemp(TheCmd)
                        Case Else
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "undefined Var")
                    End Select

                ' Each write takes its new value from Args(0), as placed by ExecuteVarWrite, and
                ' then publishes it.
                Case CALRAVEL.Tasks.TASK_ACTION.WRITE

                    Select Case CType(TheCmd.Var.Address.EnumID, VARS_SM1TCP)

                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER

                            ' When simulating, the serial number is neither sent nor published.
                            If Not TheCmd.Var.Address.NetConfig.Simulating Then
                                Dim value As String = TheCmd.Args(0).ToString
                                WriteSerialNumber(TheCmd, value)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, value)
                            End If

                        Case VARS_SM1TCP.VAR_DL_TIME

                            ' DL_TIME and DL_TRIGGERTIME have no Simulating check, so they are
                            ' always sent to the device.
                            Dim value As Date = TheCmd.Args(0)
                            WriteDLTime(value, TheCmd)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case VARS_SM1TCP.VAR_AVVIO

                            If Not TheCmd.Var.Address.NetConfig.Simulating Then
                                ' Args(0) is copied into a local before WriteAvvio clears
                                ' cmd.Args, so the published value is the one requested.
                                Dim value As Boolean = TheCmd.Args(0)
                                WriteAvvio(TheCmd, value)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_AVVIO, value)
                            End If

                        Case VARS_SM1TCP.VAR_DL_TRIGGERTIME

                            Dim value As Double = TheCmd.Args(0)
                            WriteDLTriggerTime(value, TheCmd)
                            SetVarValueByNetRequestEx(TheCmd.Var, value)

                        Case Else

                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "Net Request undefined Var")

                    End Select

                Case Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "undefined Action")

            End Select
        End Sub

        ''' <summary>
        ''' Reply layout: bytes 0-3 are temperature, 4-7 humidity, 8 First, 9 Sensornum, and 10-13 a
        ''' second temperature. The second temperature is decoded only when Sensornum &gt; 2. For
        ''' example, Sensornum = 3 fills Temperature2 from bytes 10-13, while Sensornum = 2 leaves
        ''' it untouched. Each 4-byte group is converted by CommonSM1TCP.Value.PicFloattoPC.
        ''' </summary>
        Protected Overridable Sub ReadRealTimeEP(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef rt As RealTimeEP)
            ' The device reply is then taken from cmd.RtnArgs(0) as a byte array.
            SimpleReadRequest(VARS_SM1TCP.VAR_REALTIME_PARAMS, cmd)


            Dim c() As Byte = CType(cmd.RtnArgs(0), Byte())
            Dim b1(3), b2(3), b3(3) As Byte

            For i As Integer = 0 To 3
                b1(i) = c(i)
                b2(i) = c(4 + i)
            Next

            With rt
                .Temperature = CommonSM1TCP.Value.PicFloattoPC(b1)
                .Humidity = CommonSM1TCP.Value.PicFloattoPC(b2)
                .First = c(8)
                .Sensornum = c(9)

                If rt.Sensornum > 2 Then
                    For i As Integer = 0 To 3
                        b3(i) = c(10 + i)
                    Next
                    rt.Temperature2 = CommonSM1TCP.Value.PicFloattoPC(b3)
                End If
            End With
        End Sub

        ''' <summary>
        ''' Sends a one-byte start command: 1 for True, 0 for False. The command bytes come from
        ''' WriteCommands(VAR_AVVIO), and the protocol settings come from the VAR_AVVIO variable.
        ''' </summary>
        Protected Sub WriteAvvio(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal avvio As Boolean)
            Dim varid As VARS_SM1TCP = VARS_SM1TCP.VAR_AVVIO
            Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

            Dim Buf(0) As Byte
            If avvio Then
                Buf(0) = 1
            Else
                Buf(0) = 0
            End If

            With cmd
                Dim WRCommand() As Byte = WriteCommands(VARS_SM1TCP.VAR_AVVIO)
                With cmd.Args
                    ' cmd.Args is replaced so it holds exactly [command bytes, data byte] when
                    ' passed to DriverRequest.
                    .Clear()
                    .Add(WRCommand)
                    .Add(Buf)
                End With
                .ProtocolConfig = _vars.ItemFromID(varid).ProtocolConfig
                .DriverRequest(args)
            End With
        End Sub

        ''' <summary>
        ''' Pulls the datalogger memory in chunks. Each chunk longer than 3 bytes is part of a
        ''' block: an 8-byte header, then max data bytes. Completed blocks are decoded into timed
        ''' DLBlocks and queued on the channel variables. A 1-byte chunk is a status code: &amp;HC9
        ''' resets the device clock, &amp;HCA ends and publishes, and &amp;HFF waits and retries.
        ''' Any other short chunk ends the download.
        ''' </summary>
        Protected Overridable Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

            Dim bytes() As Byte = Nothing
            Dim k, i As Integer
            Dim DataBytes(300) As Byte
            Dim timestamp, delaytime As Date
            Dim j As Byte
            Dim interval As Double
            Dim dlblocP1L0 As StruttureDati.Datalogger.DLBlock = Nothing, dlblocP2L0 As StruttureDati.Datalogger.DLBlock = Nothing
            Dim readmore As Boolean = True, firsttime As Boolean = True
            Dim probetype As PROBE_TYPE
            Dim max As Byte
            Dim blocknumber As Integer = 0
            Dim datatochange As Boolean = False
            Dim exitloop As Boolean


            cmd.ToString()

            'controllo se il download è il primo
            If _FirstDowload Then
                _FirstDowload = False
                SetVarValuesDL(blocknumber, 2)
                Exit Sub
            End If

            Do
                If Not datatochange Then
                    ' readmore is True on the first pass and after an &HFF wait. Inner-loop reads
                    ' pass False. WaitOne(0) only tests cancellation without blocking.
                    ReadEEPROM(cmd, readmore, bytes)
                    If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverStopped)
                End If

                ' Chunks of 3 bytes or fewer end block assembly and are handled as status codes
                ' below.
                Do While bytes.Length > 3

                    If firsttime Then

                        ' A header chunk must hold the 8 header bytes. Its payload must also fit
                        ' in DataBytes (301 bytes) and in the Byte counter j (at most 255).
                        If bytes.Length < 8 OrElse bytes.Length - 8 > DataBytes.Length OrElse bytes.Length - 8 > Byte.MaxValue Then
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "Invalid datalogger data")
                        End If

                        Dim [date] As String
                        ' The header carries no year, so the current two-digit year is used. If
                        ' the header month is 12 and the current month is not, the block is dated
                        ' to the previous year; for example, a download in March of a December
                        ' block takes last year.
                        [date] = Now.ToString("yy")
                        If bytes(1) <> Now.Month AndAlso bytes(1) = 12 Then
                            [date] = Now.AddYears(-1).ToString("yy")
                        End If

                        ' Header: byte 0 day, 1 month, 2 hour, 3 minute, 4 second. The two-digit
                        ' year is prefixed with "20". Out-of-range fields make the DateTime
                        ' constructor throw.
                        timestamp = New DateTime(CInt("20" & [date]), bytes(1), bytes(0), bytes(2), bytes(3), bytes(4))
                        ' Byte 5 is the sampling interval in minutes, and 0 means 30 seconds. For
                        ' example, byte 5 = 5 gives 300 s between samples.
                        interval = bytes(5)
                        'controllo che l'intervallo di tempo non sia nullo
                        If interval = 0 Then
                            interval = 30 '30 Secondi
                        Else
                            interval = interval * 60
                        End If
                        probetype = bytes(6)
                        ' Byte 7 (max) is the number of data bytes that complete this block, not
                        ' counting the header.
                        max = bytes(7)
                        firsttime = False
                        j = 0
                        For i = 0 To bytes.Length - 8 - 1
                            DataBytes(i) = bytes(8 + i)
                        Next
                        ' j counts the data bytes collected so far for the current block, and is
                        ' also the write offset for the next chunk.
                        j = CByte(j + bytes.Length - 8)
                    Else
                        ' A continuation chunk is appended at offset j. The same bounds apply to
                        ' the running total so the copy and the Byte cast cannot overflow.
                        If CInt(j) + bytes.Length > DataBytes.Length OrElse CInt(j) + bytes.Length > Byte.MaxValue Then
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverErr, "Invalid datalogger data")
                        End If
                        For i = 0 To bytes.Length - 1
                            DataBytes(i + j) = bytes(i)
                        Next
                        j = CByte(j + bytes.Length)
                    End If

                    ' The block is complete once j reaches max. Resetting j and firsttime makes
                    ' the next chunk be read as a new header.
                    If (j >= max) Then
                        Dim blocksize As Integer

                        j = 0
                        firsttime = True
                        ' Sample times start at the header timestamp and advance by interval for
                        ' each record.
                        delaytime = timestamp

                        Select Case probetype

                            Case PROBE_TYPE.PT_SHT

                                ' SHT records are 8 bytes: a channel-1 value in bytes 0-3 and a
                                ' channel-2 value in bytes 4-7. For example, max = 24 gives k = 0,
                                ' 8, 16, which is three samples at t, t+interval and t+2*interval.
                                blocksize = max - 8
                                dlblocP1L0 = New DLBlock(timestamp, interval)
                                dlblocP2L0 = New DLBlock(timestamp, interval)


                                For k = 0 To blocksize Step 8
                                    Dim b1(3), b2(3) As Byte

                                    For i = 0 To 3
                                        b1(i) = DataBytes(k + i)
                                    Next

                                    For i = 0 To 3
                                        b2(i) = DataBytes(k + i + 4)
                                    Next

                                    Dim tmp1 As Single = CommonSM1TCP.Value.PicFloattoPC(b1)
                                    Dim tmp2 As Single = CommonSM1TCP.Value.PicFloattoPC(b2)

                                    dlblocP1L0.Enqueue(New DLEntry(delaytime, CType(tmp1, Object)))
                                    dlblocP2L0.Enqueue(New DLEntry(delaytime, CType(tmp2, Object)))

                                    delaytime = delaytime.AddSeconds(interval)
                                Next

                                ' When max < 8, the For loop above does not run and no block is
                                ' queued.
                                If blocksize > -1 Then

                                    CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(dlblocP1L0)
                                    ' Fresh empty blocks replace the queued ones, so later code
                                    ' never adds to a block already handed to a variable.
                                    dlblocP1L0 = New DLBlock(timestamp, interval)
                                    CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL2), iVarToDriver).EnqueueDataLoggerBlock(dlblocP2L0)
                                    dlblocP2L0 = New DLBlock(timestamp, interval)
                                End If

                            Case PROBE_TYPE.PT_DS18B20

                                ' DS18B20 records are 4 bytes, for channel 1 only. For example,
                                ' max = 12 gives k = 0, 4, 8, which is three samples.
                                blocksize = max - 4
                                dlblocP1L0 = New DLBlock(timestamp, interval)
                                For k = 0 To blocksize Step 4
                                    Dim b(3) As Byte

                                    For i = 0 To 3
                                        b(i) = DataBytes(k + i)
                                    Next

                                    Dim tmp As Single = CommonSM1TCP.Value.PicFloattoPC(b)

                                    dlblocP1L0.Enqueue(New DLEntry(delaytime, CType(tmp, Object)))

                                    delaytime = delaytime.AddSeconds(interval)
                                Next

                                If blocksize > -1 Then

                                    CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(dlblocP1L0)
                                    dlblocP1L0 = New DLBlock(timestamp, interval)
                                End If

                        End Select


                    End If

                    ' Next chunk in the same download, read with readmore False.
                    ReadEEPROM(cmd, False, bytes)
                    If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverStopped)

                Loop

                exitloop = True

                ' Only a single-byte reply is a status code. An empty or 2-3 byte reply leaves
                ' exitloop True and ends the download.
                If bytes.Length = 1 Then

                    Dim cmdend As Byte = bytes(0)

                    Select Case (cmdend)

                        Case &HC9

                            ' The device clock is set to now. With datatochange set, the next
                            ' outer pass skips ReadEEPROM and feeds whatever bytes now holds into
                            ' the inner loop.
                            WriteDLTime(Date.Now, cmd, bytes)

                            exitloop = False
                            datatochange = True


                        Case &HCA

                            exitloop = True

                            ' Publishes two channels for SHT and one for DS18B20. If no header was
                            ' ever read, probetype is 0 and nothing is published.
                            Select Case probetype

                                Case PROBE_TYPE.PT_SHT

                                    SetVarValuesDL(blocknumber, 2)

                                Case PROBE_TYPE.PT_DS18B20

                                    SetVarValuesDL(blocknumber, 1)

                            End Select


                        Case &HFF

                            ' Each &HFF counts one wait. The 31st wait throws, which bounds the
                            ' total wait at about 30 × 20 s.
                            blocknumber += 1
                            If blocknumber > 30 Then Throw New Exception("Too Many Polling Interrupts")
                            ' After a clock reset, &HFF ends the download instead of waiting.
                            If datatochange Then
                                Dim dlVar As Var = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1)
                                exitloop = True
                            Else
                                readmore = True
                                exitloop = False
                                ' The wait restarts block assembly from a header and asks
                                ' ReadEEPROM to read more.
                                firsttime = True
                                System.Threading.Thread.Sleep(WAITING_TIME)
                            End If
                    End Select

                End If

            Loop While Not exitloop

            ' Final cancellation check, so a stop request during the last read is still reported.
            If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVELExceptions.DriverStopped)

        End Sub

        ''' <summary>
        ''' Republishes the current Value of the first Channels channel variables. Their IDs are
        ''' consecutive from VAR_DL_CHANNEL1, so Channels = 2 covers channels 1 and 2. When the
        ''' counter is exactly 1, the delayed setter is used with 7. Otherwise, including 0 on the
        ''' first download, the value is set at once.
        ''' </summary>
        Protected Overridable Sub SetVarValuesDL(ByVal iPollingCounter As Integer, ByVal Channels As Integer)
            Dim i As Integer
            Dim theVar As Var

            For i = 0 To Channels - 1 'VAR_DL_CHANNEL1 a VAR_DL_CHANNEL4  "62 to 65 "
                theVar = _vars.ItemFromID(CShort(i + VARS_SM1TCP.VAR_DL_CHANNEL1))
                If iPollingCounter = 1 Then 'solo nel caso di polling
                    SetVarValueWithDelayByNetRequestEx(theVar, theVar.Value, 7)
                Else
                    SetVarValueByNetRequestEx(theVar, theVar.Value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only "DeviceModel" is answered; every other name gives Nothing.
        ''' </summary>
        Public Overrides Function GetLogVar(ByVal Name As String) As Object

            Select Case Name
                Case "DeviceModel"
                    Return "SM1TCPPROBEETH"
                Case Else

                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Deliberately empty: no log variable can be set on this device.
        ''' </summary>
        Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

        End Sub

        ''' <summary>
        ''' Exposes selected properties of the info, command and realtime variables by name. Channel
        ''' variables and unknown property names give Nothing. Any exception, such as an unknown
        ''' variable name, is swallowed and also returns Nothing.
        ''' </summary>
        Public Overrides Function GetVarProp(ByVal [VarName] As String, ByVal PropName As String) As Object
            Dim theVar As Var

            Try
                theVar = Vars.ItemFromID([VarName])

                Select Case CType(theVar.Address.EnumID, VARS_SM1TCP)

                    Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION,
                        VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME,
                        VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_AVVIO
                        Select Case PropName
                            Case "VarMon"
                                Return CType(theVar.VarMon, Short)
                            Case "Value"
                                If CType(theVar.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_REALTIME_PARAMS Then
                                    ' The realtime value is a RealTimeEP, so it is returned as a
                                    ' byte array from Adranon.BinSerializeEx.ObjectToBytes instead
                                    ' of the object itself.
                                    Return Adranon.BinSerializeEx.ObjectToBytes(theVar.Value)
                                End If
                                Return theVar.Value
                            Case "PolledValueAcquired"
                                Return CType(theVar.PolledValueAcquired, Boolean)
                            Case "Interval"
                                Return CType(theVar.Interval, Integer)
                            Case "ValueIsValid"
                                Return CType(theVar.ValueIsValid, Boolean)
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
        ''' Deliberately empty: variable properties cannot be set through this entry point.
        ''' </summary>
        Public Overrides Sub SetVarProp(ByVal [VarName] As String, ByVal PropName As String, ByVal Value As Object)

        End Sub

        ''' <summary>
        ''' Looks up a variable by name and starts its read with empty arguments. Variables outside
        ''' the list return Nothing without reading. A failed lookup is not caught here.
        ''' </summary>
        Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim theVar As Var = Vars.ItemFromID(VarName)

            Select Case CType(theVar.Address.EnumID, VARS_SM1TCP)

                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION,
                    VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME,
                    VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3

                    Return theVar.Read(New System.Collections.ArrayList)

                Case Else
                    Return Nothing

            End Select

        End Function
        ''' <summary>
        ''' The value becomes Args(0), which is where NetRequest's WRITE branch reads it.
        ''' </summary>
        Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim theVar As Var = Vars.ItemFromID(VarName)

            Select Case CType(theVar.Address.EnumID, VARS_SM1TCP)

                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME,
                    VARS_SM1TCP.VAR_AVVIO

                    Dim args As New System.Collections.ArrayList
                    args.Add(Value)
                    Return theVar.Write(args)

                Case Else
                    Return Nothing

            End Select

        End Function
        ''' <summary>
        ''' No client listener is created for this device.
        ''' </summary>
        Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
            Return Nothing
        End Function
        Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
            Get
                ' The window is loaded from the UI assembly each time this property is read, and
                ' it is initialised with this device as both arguments.
                Dim ifw As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPPROBEETH")
                ifw.Init("", Me, Me)
                Return ifw
            End Get
        End Property

        ''' <summary>
        ''' One VarAddress object is reused for every variable: its ID and EnumID are set before
        ''' each _vars.Add. All variables take the driver's short-operation protocol settings. A
        ''' simulated device gets only serial-number and firmware variables.
        ''' </summary>
        Protected Overrides Sub CreateVars(ByVal TheVarAddress As Vars.VarAddress)
            Dim theVarConfig As New CALRAVEL.Vars.VarConfig
            Dim theDriver As CALRAVEL.Nodes.Drivers.Driver = Parent.Parent.Driver
            Dim theShortOperation As CALRAVEL.Nodes.Drivers.ProtocolConfig = theDriver.DefaultShortOperation
            Dim theLongOperation As CALRAVEL.Nodes.Drivers.ProtocolConfig = theDriver.DefaultLongOperation
            Dim theNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig

            ' DTR and RTS are enabled on the port configuration, which is then written back to the
            ' address.
            theNetConfig.Port.DTREnabled = True
            theNetConfig.Port.RTSEnabled = True
            TheVarAddress.NetConfig = theNetConfig

            ' Aggiungi quali sono le variabili del device che non devono essere loggabili

            If (Not TheVarAddress.NetConfig.Simulating) Then

                With theVarConfig

                    Dim theDevice As CALRAVEL.Nodes.Devices.Device = Me, theVar As CALRAVEL.Vars.Var

                    'variabili non loggabili
                    .DataloggerSupported = False
                    TheVarAddress.VarConfig = theVarConfig

                    'variabili di info 
                    TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                    _vars.Add(theDevice, TheVarAddress).ProtocolConfig.GetValuesFrom(theShortOperation)
                    TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    ' PolledOnly is applied to the serial number, start command, DL time and
                    ' trigger time. The firmware variable keeps its default behaviour.
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PolledOnly)

                    'variabili di comando
                    TheVarAddress.ID = VARS_SM1TCP.VAR_AVVIO.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_AVVIO
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PolledOnly)


                    TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TIME.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TIME
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PolledOnly)
                    TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TRIGGERTIME.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TRIGGERTIME
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PolledOnly)

                    TheVarAddress.ID = VARS_SM1TCP.VAR_REALTIME_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_REALTIME_PARAMS
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    ' The realtime parameters are BackgroundOnly and stay non-loggable, because
                    ' DataloggerSupported is still False at this point.
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.BackgroundOnly)

                    ' From here on, variables are created with DataloggerSupported set, so only
                    ' the channel variables are loggable.
                    .DataloggerSupported = True
                    TheVarAddress.VarConfig = theVarConfig

                    'Variabili programma
                    TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL1.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL1
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    ' Channels 1-3 are both background-updated and datalogger-fed.
                    ' ReadDataloggerTemp queues blocks on them, and SetVarValuesDL republishes
                    ' them.
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.BackgroundOnly Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.DataLogger)
                    TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL2.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL2
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.BackgroundOnly Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.DataLogger)
                    TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL3.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL3
                    theVar = _vars.Add(theDevice, TheVarAddress)
                    theVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    CType(theVar, iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.BackgroundOnly Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.DataLogger)

                End With

            Else

                With theVarConfig

                    Dim theSimVar As SimVarAnalog

                    .DataloggerSupported = False
                    TheVarAddress.VarConfig = theVarConfig

                    'variabili simulate
                    TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                    ' Simulated variables are built as SimVarAnalog and added directly instead of
                    ' through _vars.Add(device, address).
                    theSimVar = New SimVarAnalog(Me, TheVarAddress)
                    theSimVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    _vars.Add(theSimVar)
                    TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                    theSimVar = New SimVarAnalog(Me, TheVarAddress)
                    theSimVar.ProtocolConfig.GetValuesFrom(theShortOperation)
                    _vars.Add(theSimVar)

                End With


            End If
        End Sub
        ''' <summary>
        ''' The device type, model and origin fields are set before MyBase.InitBase is called. The
        ''' display name then appends the address's full friendly address.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As Vars.VarAddress)

            _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.CW
            _deviceModel = DEVICE_MODEL_SM1TCP.DM_PROBEETH.ToString
            _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_PROBEETH
            _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString
            MyBase.InitBase(TheParent, TheVarAddress)
            With Me
                .Name = "Smart1 TCP " & " ETHERNET PROBE" & TheVarAddress.FullFriendlyAddress
            End With
        End Sub

        ''' <summary>
        ''' Deliberately empty: nothing device-specific is released on termination.
        ''' </summary>
        Protected Overrides Sub Terminate()
        End Sub

    End Class

End Namespace
