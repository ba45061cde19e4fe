' Presents one field device as a set of variables and turns their reads and writes into
' low-priority TaskSM1TCP tasks, which come back to this class through NetRequest. NetRequest
' switches on the action and then on the variable. Each helper loads cmd.Args, calls
' cmd.DriverRequest and reads cmd.RtnArgs(0), and the value is then published on the variable.
' Datalogger reads run ReadDataloggerTemp, which pages records out of device memory, decodes them
' into DLBlock series and queues each one on the channel chosen by its probe address. The firmware
' read sets _is030Version, which shifts the setup layout and adds a block index to memory
' acknowledgements, so a download reads the firmware first when it is still unknown.
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tasks
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Nodes.Drivers
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Globals
Imports CALRAVEL.Simulate.Vars
Imports StruttureDati.Datalogger

Namespace Nodes.Devices
Public Class DeviceSM1TCPD9050
    Inherits DeviceSM1TCP

    ''' <summary>
    ''' Starts True and is cleared by the first ReadDataloggerTemp call. That call only publishes
    ''' the channel values and returns without paging device memory, so real downloads start from
    ''' the second call.
    ''' </summary>
    Private _FirstDowload As Boolean = True
    ''' <summary>
    ''' Cleared by the first datalogger task that NetRequest handles. That task's variable ID is
    ''' stored in VarIDDL, and from then on only tasks for that same channel run downloads.
    ''' </summary>
    Private _FirstTime As Boolean = True
    ''' <summary>
    ''' Channel variable whose datalogger tasks drive downloads; it stays VAR_NONE until the first
    ''' datalogger task. Tasks for other channels return early, because each download already
    ''' spreads its records over every channel by probe address.
    ''' </summary>
    Private VarIDDL As VARS_SM1TCP = VARS_SM1TCP.VAR_NONE
    ''' <summary>
    ''' Milliseconds passed to Thread.Sleep after a single-byte &amp;HFF reply, so each such pause
    ''' lasts 20 seconds.
    ''' </summary>
    Private Const WAITING_TIME As Integer = 20000

    ''' <summary>
    ''' Last firmware string read from the device. Empty means it has not been read yet, and in that
    ''' case ReadDataloggerTemp reads it before paging memory.
    ''' </summary>
    Private _firmwareVersion As String = String.Empty
    ''' <summary>
    ''' Set True when the firmware compares equal to _030Version through
    ''' FirmwareVersionMajorEqualThen, and nothing here sets it back to False. While True, the setup
    ''' table carries a leading enable byte and memory acknowledgements carry a block index.
    ''' </summary>
    Private _is030Version As Boolean = False
    ''' <summary>
    ''' Reference version handed to FirmwareVersionMajorEqualThen each time the firmware is read.
    ''' </summary>
    Private _030Version As String = "0.3.0"


#Region " OVERRIDES "

    ''' <summary>
    ''' Tells the task queue that two read tasks are linked only when both are datalogger reads or
    ''' updates and they either target the same variable or both target a channel in either channel
    ''' range. For example, a READ_DATA_LOGGER on CHANNEL3 and an UPDATE_DATA_LOGGER on CHANNEL20
    ''' are linked, while a datalogger read and a plain READ never are.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean

        Select Case task1.Command.Action
            Case TASK_ACTION.READ_DATA_LOGGER, TASK_ACTION.UPDATE_DATA_LOGGER

                ' The first Case is empty, so a matching second action falls through to the
                ' variable check below; any other action ends the test with False.
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ_DATA_LOGGER, TASK_ACTION.UPDATE_DATA_LOGGER
                    Case Else
                        Return False
                End Select

                Select Case CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                    ' The equal-ID test comes first, so two datalogger tasks on the very same
                    ' variable match before the range tests are tried.
                    Case Is = task2.Command.Var.Address.EnumID
                        Return True
                    ' The two channel ranges are listed separately, so only IDs inside CHANNEL1 to
                    ' CHANNEL10 or CHANNEL11 to CHANNEL60 match, whatever enum values lie between
                    ' the ranges.
                    Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL60
                        Select Case CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)

                            Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL60
                                Return True
                        End Select
                End Select

        End Select

        Return False
    End Function


    ''' <summary>
    ''' Queues a read task for the variable and returns its async result without waiting. Plain
    ''' variables get a READ action, and channels get READ_DATA_LOGGER, which NetRequest routes to
    ''' the download loop. Every read goes in at LOW priority.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult


        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_PRIORITY_POLLING, VARS_SM1TCP.VAR_PROBE_TAB, VARS_SM1TCP.VAR_RESET_DEVICE

                ' The task carries the driver of the owning node so that NetRequest's helpers can
                ' later call DriverRequest on it.
                Dim readTask As New TaskSM1TCP(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(readTask, TASK_PRIORITY.LOW)

            Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL60

                Dim readTask As New TaskSM1TCP(TASK_ACTION.READ_DATA_LOGGER, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(readTask, TASK_PRIORITY.LOW)

            ' Any other variable ID is a logic error for this device, so the method throws instead
            ' of queuing.
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "ReadVar undefined Var")
        End Select

    End Function

    ''' <summary>
    ''' Queues a WRITE task that carries args unchanged; NetRequest later takes the value to write
    ''' from Args(0). A variable outside the listed set throws LOGIC_ERROR at once.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult

        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_CALIBRATION_PARAMS, VARS_SM1TCP.VAR_AVVIO, VARS_SM1TCP.VAR_PRIORITY_POLLING, VARS_SM1TCP.VAR_RESET_DEVICE
                Dim writeTask As New TaskSM1TCP(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(writeTask, TASK_PRIORITY.LOW)

            Case Else 'Invalid Var!
                Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "WriteVar - invalid variable")
        End Select

    End Function


    ''' <summary>
    ''' Empty override: a variable change needs no action on the device side here.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub


#End Region


#Region " HELPERS "


    ''' <summary>
    ''' Runs a queued task's command against the device. It switches on the action and then on the
    ''' variable ID, calls the matching helper to talk to the driver, and publishes the result with
    ''' SetVarValueByNetRequestEx. An action or variable it does not handle raises LOGIC_ERROR,
    ''' which ends the task with an error.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)

        ' The event args carry the command as a base type; the cast gives access to Var, Args,
        ' Cancel and the driver call.
        Dim command As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

        Select Case command.Action

            ' READ and UPDATE_SETUP share the same read paths, so an update re-reads exactly what
            ' a read would.
            Case TASK_ACTION.READ, TASK_ACTION.UPDATE_SETUP  ' --------------------------------------------------------------

                ' Each case reads into a local through a ByRef helper and then publishes it. The
                ' helpers take the command so they can reuse its Args and RtnArgs.
                Select Case command.Var.Address.EnumID

                    Case VARS_SM1TCP.VAR_MODEL ' -----------------------------------------------------------
                        Dim valueModel As String = String.Empty
                        ReadModel(command, valueModel)
                        Me.SetVarValueByNetRequestEx(command.Var, valueModel)

                    Case VARS_SM1TCP.VAR_FIRMWARE_VERSION ' -----------------------------------------------------------
                        Dim valueFirmware As String = String.Empty
                        ' Stored before the version test so that later setup and datalogger calls
                        ' see the same string; this test can only turn _is030Version on, never
                        ' off.
                        ReadFirmware(command, valueFirmware)
                        _firmwareVersion = valueFirmware
                        Me.SetVarValueByNetRequestEx(command.Var, valueFirmware)
                        ' From here on the flag changes the byte layout used by ReadSetup and
                        ' WriteSetup and the acknowledgement format in the download loop.
                        If FirmwareVersionMajorEqualThen(_firmwareVersion, _030Version) Then
                            _is030Version = True
                        End If


                    Case VARS_SM1TCP.VAR_SERIAL_NUMBER ' -----------------------------------------------------------
                        Dim valueSerialNumber As String = String.Empty
                        ReadSerialNumber(command, valueSerialNumber)
                        Me.SetVarValueByNetRequestEx(command.Var, valueSerialNumber)

                    Case VARS_SM1TCP.VAR_DL_TIME ' -----------------------------------------------------------
                        ' ReadDLTime fills the Date through its ByRef parameter before it is
                        ' published.
                        Dim valueDlTime As Date
                        ReadDLTime(command, valueDlTime)
                        Me.SetVarValueByNetRequestEx(command.Var, valueDlTime)


                    Case VARS_SM1TCP.VAR_SETUP_PARAMS ' -----------------------------------------------------------

                        If Not command.Var.Address.NetConfig.Simulating Then

                            'read only if not simulated
                            'NB: non si può leggere una sola variabile perchè l'indirizzo tabella setup dipende da 
                            ' quante sonde sono abilitate, quindi
                            'va necessariamente eseguita una lettura del setup complessivo 
                            'altrimenti un valore già letto e non aggiornato risulterebbe errato
                            'se la variabile è simulata si pretende che sia caricata la 
                            'struct contenente i dati remoti che
                            'non è tenuta qui ma nel TemperatureController
                            'NB: la struttura può anche essere vuota se il CP legge un setup 
                            'restituito da un dispositivo mai configurato; altrimenti deve essere corretta

                            Dim valueSetupTable As SetupTable = TryCast(command.Var.Value, SetupTable)
                            ' If the variable holds no SetupTable yet, or holds some other type, a
                            ' new empty table is filled instead. ReadSetup overwrites every field
                            ' it reads, including the whole channel list, so a reused table keeps
                            ' nothing stale.
                            If (valueSetupTable Is Nothing) Then
                                valueSetupTable = New SetupTable
                            End If
                            ' ReadSetup relies on _is030Version already being decided, because the
                            ' flag shifts every offset by one byte.
                            ReadSetup(command, valueSetupTable)

                            ' Published by variable ID rather than through command.Var; the target
                            ' variable is the same.
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SETUP_PARAMS, valueSetupTable)

                        End If

                    Case VARS_SM1TCP.VAR_PRIORITY_POLLING  ' -----------------------------------------------------------
                        ' New Boolean(1) creates two elements, index 0 and index 1, which is
                        ' exactly what Readpriorita fills.
                        Dim valuePriority As Boolean() = New Boolean(1) {}
                        Readpriorita(command, valuePriority)
                        Me.SetVarValueByNetRequestEx(command.Var, valuePriority)

                    Case VARS_SM1TCP.VAR_PROBE_TAB  ' -----------------------------------------------------------
                        ' Starts as an empty array. ReadProbeTab replaces it with the reply, or
                        ' keeps an empty array when the reply is Nothing.
                        Dim valueProbeTab() As Byte = New Byte() {}
                        ReadProbeTab(command, valueProbeTab)
                        Me.SetVarValueByNetRequestEx(command.Var, valueProbeTab)

                    Case Else ' -----------------------------------------------------------
                        Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "undefined Var")

                End Select

            ' Datalogger tasks for any channel all funnel into a single download owned by one
            ' channel, as recorded in VarIDDL.
            Case TASK_ACTION.READ_DATA_LOGGER, TASK_ACTION.UPDATE_DATA_LOGGER ' --------------------------------------------------------------
                Select Case CType(command.Var.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL60
                        ' The first channel task seen becomes the owner of downloads. If
                        ' DeleteDataAtStart is set, it is cleared and the device clock is written
                        ' with Now before the first download, so this happens once per instance.
                        If _FirstTime Then
                            _FirstTime = False
                            ' The ID is stored as VARS_SM1TCP so that later tasks can be compared
                            ' against it directly.
                            VarIDDL = CType(command.Var.Address.EnumID, VARS_SM1TCP)
                            If DeleteDataAtStart Then
                                DeleteDataAtStart = False
                                ' The clock write uses the same command object that the download
                                ' then reuses for its memory requests.
                                Me.WriteDLTime(Now, command)
                            End If
                        Else
                            ' A task for any other channel returns here without touching the
                            ' device and without publishing. Only the owning channel's polling
                            ' therefore triggers downloads.
                            If VarIDDL <> command.Var.Address.EnumID Then
                                Exit Sub
                            End If
                        End If
                        ' This call can block for a long time. It may sleep 20 s on an &HFF reply,
                        ' and it throws TASK_CANCELLED when the command's Cancel handle is set.
                        Me.ReadDataloggerTemp(command)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "undefined Var")
                End Select


            ' Writes take the new value from command.Args(0), where WriteVar's args list placed
            ' it.
            Case TASK_ACTION.WRITE ' --------------------------------------------------------------

                Select Case CType(command.Var.Address.EnumID, VARS_SM1TCP)

                    Case VARS_SM1TCP.VAR_SERIAL_NUMBER ' ----------------------------------------------------------- 
                        ' When the variable is simulated, both the device write and the publish
                        ' are skipped, so the variable keeps its current value.
                        If Not command.Var.Address.NetConfig.Simulating Then
                            Dim serial As String = command.Args.Item(0).ToString()
                            WriteSerialNumber(command, serial)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, serial)
                        End If

                    ' Unlike the other writes, the DL time is written and published even for a
                    ' simulated variable.
                    Case VARS_SM1TCP.VAR_DL_TIME ' -----------------------------------------------------------
                        ' CDate throws if Args(0) cannot be converted to a date, which fails the
                        ' task before anything is sent.
                        Dim valueDlTime As Date = CDate(command.Args.Item(0))
                        WriteDLTime(valueDlTime, command)
                        Me.SetVarValueByNetRequestEx(command.Var, valueDlTime)

                    Case VARS_SM1TCP.VAR_SETUP_PARAMS ' -----------------------------------------------------------
                        If Not command.Var.Address.NetConfig.Simulating Then
                            ' Args(0) must hold a SetupTable, because WriteSetup sizes its output
                            ' buffer from the table's channel count.
                            Dim valueSetupTable As SetupTable = TryCast(command.Args.Item(0), SetupTable)
                            WriteSetup(command, valueSetupTable)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SETUP_PARAMS, valueSetupTable)
                        End If

                    Case VARS_SM1TCP.VAR_AVVIO ' -----------------------------------------------------------
                        If Not command.Var.Address.NetConfig.Simulating Then
                            ' CBool accepts a Boolean, a number or the strings "True" and "False";
                            ' a nonzero number means True.
                            Dim valueAvvio As Boolean = CBool(command.Args.Item(0))
                            WriteAvvio(command, valueAvvio)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_AVVIO, valueAvvio)
                        End If


                    Case VARS_SM1TCP.VAR_PRIORITY_POLLING ' -----------------------------------------------------------
                        If Not command.Var.Address.NetConfig.Simulating Then
                            ' Args(0) must be a Boolean array with at least two elements, because
                            ' Writepriorita reads indexes 0 and 1.
                            Dim valuePriority As Boolean() = CType(command.Args.Item(0), Boolean())
                            Writepriorita(command, valuePriority)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_PRIORITY_POLLING, valuePriority)
                        End If

                    ' The reset carries no payload, and the variable is published as True once the
                    ' request returns.
                    Case VARS_SM1TCP.VAR_RESET_DEVICE ' -----------------------------------------------------------
                        ResetDevice(command)
                        Me.SetVarValueByNetRequestEx(command.Var, True)


                    Case Else ' -----------------------------------------------------------
                        Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "Net Request undefined Var")
                End Select

            ' Any action other than READ, UPDATE_SETUP, the two datalogger actions and WRITE
            ' raises LOGIC_ERROR.
            Case Else ' --------------------------------------------------------------
                Throw New CALRAVELException(CALRAVEL_ERR.LOGIC_ERROR, "undefined Action")
        End Select

    End Sub


    ''' <summary>
    ''' Downloads logged records from device memory and turns them into time-stamped samples on the
    ''' channel variables. Replies longer than three bytes are data chunks: each is stored, a record
    ''' is decoded once complete, and the chunk is acknowledged to get the next one. A one-byte
    ''' reply is a status code handled after the inner loop, and any other short reply ends the
    ''' download. Cancellation and the online state are checked after every read.
    ''' </summary>
    Private Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        ' triggerTime is the number of seconds between samples, startLoggingTime is the time from
        ' the record header, and countLogArrayIndex counts the data bytes collected so far for the
        ' current record.
        Dim triggerTime As Double
        Dim startLoggingTime, dlTime As Date
        Dim probeAddress, DataBytes, countLogArrayIndex As Byte
        Dim countArray() As Byte = Nothing
        ' Holds one record's data bytes across chunks. Indexes run from 0 to 300, giving 301
        ' bytes.
        Dim bytesArray(300) As Byte
        Dim currDataloggerBlock As DLBlock = Nothing
        Dim limit As Integer
        ' firstTime means the next data chunk starts with a record header. stop_loop means the
        ' clock has already been written after the end of data, so memory must not be read again.
        Dim firstTime, stop_loop As Boolean
        stop_loop = False
        firstTime = True
        ' While True, the next ReadEEPROM sends the start command instead of an acknowledgement.
        Dim eInit As Boolean = True
        ' Counts &HFF replies during this call. More than 30 throws, and at the end SetVarValuesDL
        ' uses the count to choose delayed publishing.
        Dim pollingCounter As Integer = 0
        cmd.ToString()

        ' The firmware decides which ReadEEPROM form is used, so it is read and published here
        ' first if no earlier task has read it.
        If _firmwareVersion = String.Empty Then
            Me.ReadFirmware(cmd, Me._firmwareVersion)
            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_FIRMWARE_VERSION, _firmwareVersion)
            If FirmwareVersionMajorEqualThen(_firmwareVersion, _030Version) Then
                _is030Version = True
            End If
        End If

        ' The first call per instance only publishes the current channel values, with a count of 0
        ' so that nothing is delayed.
        If _FirstDowload Then
            _FirstDowload = False
            Me.SetVarValuesDL(pollingCounter)
            Exit Sub
        End If
        ' Block index sent with each acknowledgement to 030 firmware. Byte arithmetic is checked
        ' in VB, so 255 + 1 would overflow; the index is wrapped to 0 explicitly instead. Trace:
        ' the first read has eInit True, so the index is not sent but still steps to 1; the first
        ' acknowledgement then sends 1, the next sends 2, and so on.
        Dim blockIndex As Byte = 0
        Dim exitLoop As Boolean
        Do
            ' After the end-of-data clock write, the next pass skips the memory read and examines
            ' countArray as it was passed to that WriteDLTime overload.
            If Not stop_loop Then
                If _is030Version Then
                    ' The index is passed before it is stepped.
                    ReadEEPROM(cmd, eInit, countArray, blockIndex)
                    If blockIndex = 255 Then
                        blockIndex = 0
                    Else
                        blockIndex += 1
                    End If
                Else
                    ' Older firmware uses the inherited overload, which sends no block index.
                    ReadEEPROM(cmd, eInit, countArray)
                End If
                ' WaitOne(0) polls the handle without blocking; a set Cancel handle aborts the
                ' task with TASK_CANCELLED.
                If (cmd.Cancel.WaitOne(0, False)) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.TASK_CANCELLED)
                End If
                ' If the parent goes offline, the download stops quietly and the channels are not
                ' republished.
                If Not Me._parent.Parent.Online Then
                    Exit Sub
                End If
            End If


            ' Data chunks keep coming while the reply is longer than three bytes. Each pass stores
            ' the chunk, decodes the record once it is complete, and then acknowledges to fetch
            ' the next chunk.
            While countArray.Length > 3
                If firstTime Then
                    ' The record holds no year. The two-digit year of the current date is used. A
                    ' December record read in any other month takes the previous year. The century
                    ' is always taken as 20xx.
                    Dim year As String = Now.ToString("yy")
                    ' Example: a record whose month byte is 12, read in March, gets last year's
                    ' two digits; the same record read in December keeps the current year.
                    If countArray(1) <> CByte(Now.Month) AndAlso countArray(1) = CByte(12) Then
                        year = Now.AddYears(-1).ToString("yy")
                    End If
                    ' Header bytes as used here are 0 day, 1 month, 2 hour, 3 minute and 4 second.
                    ' An impossible combination of these makes the Date constructor throw, which
                    ' fails the task.
                    startLoggingTime = New Date(CInt("20" & year), CInt(countArray(1)), CInt(countArray(0)), CInt(countArray(2)), CInt(countArray(3)), CInt(countArray(4)))
                    ' Byte 5 is the sampling interval in minutes, and 0 means 30 seconds. Example:
                    ' 5 gives 300 s between samples, while 0 gives 30 s.
                    triggerTime = CDbl(countArray(5))
                    If triggerTime = 0 Then
                        triggerTime = 30
                    Else
                        triggerTime *= 60
                    End If
                    ' Byte 6 selects the channel variable. Byte 7 is the number of data bytes in
                    ' the record, not counting the 8 header bytes.
                    probeAddress = countArray(6)
                    DataBytes = countArray(7)
                    If Me.Log Then
                        Dim log As String = String.Format("startLoggingTime: {0}, triggerTime: {1}, ProbeAddress: {2}, DataBytes: {3}", startLoggingTime.ToString("dd/MM/yy HH:mm:ss"), triggerTime.ToString(), probeAddress.ToString(), DataBytes.ToString())
                        log &= vbCrLf
                        ' Log lines go to a text file in the assembly directory named after the
                        ' parent's address, with ":" replaced by "-" and "à" by "_".
                        Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                    End If
                    ' The header has been consumed, so the following chunks are treated as
                    ' continuation data until the record is complete.
                    firstTime = False
                    countLogArrayIndex = 0
                    ' The header chunk's bytes from index 8 onward are the start of the data.
                    ' Example: a 20-byte chunk puts 12 data bytes into bytesArray 0 to 11 and sets
                    ' countLogArrayIndex to 12.
                    For i As Integer = 0 To countArray.Length - 8 - 1
                        bytesArray(i) = countArray(8 + i)
                    Next
                    countLogArrayIndex += (countArray.Length - 8)
                Else
                    ' Continuation chunks are appended after the bytes already collected, so one
                    ' record may span several chunks.
                    For i As Integer = 0 To countArray.Length - 1
                        bytesArray(CInt(countLogArrayIndex) + i) = countArray(i)
                    Next
                    countLogArrayIndex += countArray.Length
                End If

                ' The record is complete once DataBytes bytes have been collected. firstTime is
                ' set again so that the next chunk is parsed as a new header.
                If countLogArrayIndex >= DataBytes Then
                    countLogArrayIndex = 0
                    firstTime = True
                    dlTime = startLoggingTime
                    ' limit is the start of the last 4-byte value. Example: DataBytes 12 gives
                    ' limit 8 and three samples, at startLoggingTime, plus triggerTime, and plus
                    ' twice triggerTime. With fewer than 4 data bytes, limit is negative, the loop
                    ' does nothing and no block is queued.
                    limit = CInt(DataBytes - 4)
                    ' Each record gets its own block, stamped with the record's start time and
                    ' interval.
                    currDataloggerBlock = New DLBlock(startLoggingTime, triggerTime)
                    For i As Integer = 0 To limit Step 4
                        Dim currBytesReceived(3) As Byte
                        For j As Integer = 0 To 3
                            currBytesReceived(j) = bytesArray(CInt(i) + j)
                        Next
                        ' Each 4-byte group is converted from the device's float format by
                        ' PicFloattoPC.
                        Dim currValue As Single = CommonSM1TCP.Value.PicFloattoPC(currBytesReceived)
                        If Me.Log Then
                            Dim log As String = String.Format("Dato: {0}", currValue.ToString())
                            log &= vbCrLf
                            Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                        End If

                        ' The entry time is taken before the step, so the first sample sits
                        ' exactly at startLoggingTime.
                        Dim entry As New DLEntry(dlTime, currValue)
                        currDataloggerBlock.Enqueue(entry)
                        ' Samples are spaced triggerTime seconds apart, counting from the header
                        ' time.
                        dlTime = dlTime.AddSeconds(triggerTime)
                    Next
                    ' When limit is negative, no samples were read, so nothing is queued or
                    ' published.
                    If limit >= 0 Then
                        Dim var As Var
                        ' Addresses 1 to 10 map onto CHANNEL1 to CHANNEL10, and 11 upward onto
                        ' CHANNEL11 onward, each counted from the start of its own range. Example:
                        ' address 3 gives CHANNEL1 + 2, and address 15 gives CHANNEL11 + 4.
                        If (probeAddress <= 10) Then
                            var = _vars.ItemFromID(CShort(probeAddress - 1 + VARS_SM1TCP.VAR_DL_CHANNEL1))
                        Else
                            var = _vars.ItemFromID(CShort(probeAddress - 10 - 1 + VARS_SM1TCP.VAR_DL_CHANNEL11))
                        End If

                        ' The block reaches the variable through iVarToDriver. A fresh DLBlock is
                        ' created afterwards, so the queued block is not touched again here.
                        CType(var, iVarToDriver).EnqueueDataLoggerBlock(currDataloggerBlock)
                        currDataloggerBlock = New DLBlock(startLoggingTime, triggerTime)
                        ' Republishes the channel with its current value through the forcing
                        ' variant once the block has been queued.
                        SetVarValueByNetRequestExByForce(var, var.Value)

                    End If
                End If
                ' Acknowledges the chunk just handled to get the next one; eInit False selects the
                ' acknowledgement command.
                If _is030Version Then
                    ReadEEPROM(cmd, False, countArray, blockIndex)
                    If blockIndex = 255 Then
                        blockIndex = 0
                    Else
                        blockIndex += 1
                    End If
                Else
                    ' Acknowledgements for older firmware carry no block index.
                    ReadEEPROM(cmd, False, countArray)
                End If
                If (cmd.Cancel.WaitOne(0, False)) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.TASK_CANCELLED)
                End If
                If Not Me._parent.Parent.Online Then
                    Exit Sub
                End If
            End While

            ' Reached with a reply of three bytes or fewer. exitLoop defaults to True, so any
            ' reply not handled below ends the download.
            exitLoop = True
            ' Only single-byte replies are status codes; replies of 0, 2 or 3 bytes fall through
            ' with exitLoop True.
            If countArray.Length = 1 Then
                Select Case countArray(0)
                    ' &HC9 ends the data. The device clock is set to Now through the overload that
                    ' also takes countArray, and stop_loop makes the next pass examine countArray
                    ' instead of reading memory.
                    Case &HC9
                        eInit = True
                        If (Me.Log) Then
                            Dim log As String = Now.ToString("dd/MM/yy HH:mm:ss") & " Dati Terminati"
                            log &= vbCrLf
                            Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                        End If
                        WriteDLTime(Now, cmd, countArray)
                        If (Me.Log) Then
                            Dim log As String = Now.ToString("dd/MM/yy HH:mm:ss") & " Sincronizzazione orologio"
                            log &= vbCrLf
                            Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                        End If
                        ' Loops again without reading, so the reply left by the clock write can be
                        ' processed.
                        exitLoop = False
                        stop_loop = True

                    ' &HCA ends the download once the clock write has taken place.
                    Case &HCA
                        exitLoop = True
                        If (Me.Log) Then
                            Dim log As String = Now.ToString("dd/MM/yy HH:mm:ss") & " Sincronizzazione orologio avvenuta"
                            log &= vbCrLf
                            Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                        End If

                    ' &HFF pauses the download, and more than 30 of them in one call throw. Before
                    ' the clock write, the loop discards any partial record by setting firstTime,
                    ' sleeps WAITING_TIME and resumes with an acknowledgement of the current block
                    ' index.
                    Case &HFF
                        pollingCounter += 1
                        If pollingCounter > 30 Then
                            Throw New System.Exception("Too Many Polling Interrupts")
                        End If
                        If (Me.Log) Then
                            Dim log As String = Now.ToString("dd/MM/yy HH:mm:ss") & " Interruzione per polling"
                            log &= vbCrLf
                            Me.LogWithSizeControl(GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", log)
                        End If
                        ' Once the clock write has been done, &HFF simply ends the download.
                        If stop_loop Then
                            Dim val As Var = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1)
                            exitLoop = True
                        Else

                            eInit = False
                            exitLoop = False
                            firstTime = True
                            ' Blocks the task's thread for 20 s; cancellation is not checked again
                            ' until after the next read.
                            System.Threading.Thread.Sleep(WAITING_TIME)
                        End If

                End Select
            End If
        Loop Until exitLoop

        ' Publishes every channel once the download ends. A count of exactly one &HFF reply
        ' selects delayed publishing.
        Me.SetVarValuesDL(pollingCounter)
        ' A final cancellation check, so a cancel that arrives during publishing still fails the
        ' task.
        If (cmd.Cancel.WaitOne(0, False)) Then
            Throw New CALRAVELException(CALRAVEL_ERR.TASK_CANCELLED)
        End If
    End Sub
    ''' <summary>
    ''' Sends one memory request and returns the reply in bytesReceived. With eInit set, the args
    ''' hold only the start command; otherwise they hold the acknowledgement command plus a one-byte
    ''' array carrying count. eInit is ByRef but is not changed here.
    ''' </summary>
    Protected Overloads Sub ReadEEPROM(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef eInit As Boolean, ByRef bytesReceived As Byte(), ByVal count As Byte)
        Dim cmdEA As New TaskCommandEventArgs(cmd)
        With cmd.Args
            ' Clearing the command's Args first means the driver sees only this request, not
            ' values left from an earlier one.
            .Clear()
            If eInit Then
                .Add(ReadCommands(VARS_SM1TCP.VAR_DL_EEPROM))
            Else
                .Add(ReadCommands(VARS_SM1TCP.VAR_DL_EEPROM_ACK))
                ' New Byte(0) creates a one-element array that holds the block index.
                Dim byteArray As Byte() = New Byte(0) {}
                byteArray(0) = count
                .Add(byteArray)
            End If
        End With

        ' The reply is taken from RtnArgs(0) as soon as DriverRequest returns.
        cmd.DriverRequest(cmdEA)

        bytesReceived = CType(cmd.RtnArgs(0), Byte())

    End Sub
    ''' <summary>
    ''' Publishes every datalogger channel with its current value. i runs over one index space
    ''' covering both ranges. Example with contiguous ranges: i 0 to 9 give CHANNEL1 to CHANNEL10, i
    ''' 10 gives CHANNEL11 and i 59 gives CHANNEL60, so 60 variables in all.
    ''' </summary>
    Private Sub SetVarValuesDL(ByVal iPollingCounter As Integer)
        Dim i As Integer = 0
        While (i <= (VARS_SM1TCP.VAR_DL_CHANNEL10 - VARS_SM1TCP.VAR_DL_CHANNEL1) + (VARS_SM1TCP.VAR_DL_CHANNEL60 - VARS_SM1TCP.VAR_DL_CHANNEL11) + 1)
            Dim val As Var
            ' Indexes up to the CHANNEL10 offset stay in the first range; later ones are shifted
            ' to count from CHANNEL11.
            If i <= VARS_SM1TCP.VAR_DL_CHANNEL10 - VARS_SM1TCP.VAR_DL_CHANNEL1 Then
                val = _vars.ItemFromID(CShort(i + VARS_SM1TCP.VAR_DL_CHANNEL1))
            Else
                val = _vars.ItemFromID(CShort(i - (VARS_SM1TCP.VAR_DL_CHANNEL10 - VARS_SM1TCP.VAR_DL_CHANNEL1) - 1 + (VARS_SM1TCP.VAR_DL_CHANNEL11)))
            End If
            ' Exactly one &HFF reply during the download selects the delayed set with argument 7;
            ' any other count publishes at once.
            If iPollingCounter = 1 Then
                SetVarValueWithDelayByNetRequestEx(val, val.Value, 7)
            Else
                SetVarValueByNetRequestEx(val, val.Value)
            End If
            i += 1
        End While
        Exit Sub
    End Sub
    ''' <summary>
    ''' Reads the whole setup table and unpacks it into st. With 030 firmware the reply starts with
    ''' an enable byte, then comes the channel count, sampling minutes and sampling seconds, then
    ''' four bytes per channel: channel, device type, address and probe type. Example: older
    ''' firmware with 2 channels uses 3 + 8 = 11 bytes, with the second channel at bytes 7 to 10.
    ''' </summary>
    Protected Sub ReadSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef st As SetupTable)

        SimpleReadRequest(VARS_SM1TCP.VAR_SETUP_PARAMS, cmd)

        Dim valuesSetup As Byte()
        ' The reply must hold at least 3 bytes (4 with 030 firmware) plus four per announced
        ' channel, or the indexing below throws.
        valuesSetup = CType(cmd.RtnArgs(0), Byte())

        Dim starting As Integer = 0
        If _is030Version Then
            st.DlEnabled = valuesSetup(0)
            starting = 1
        Else
            ' Older firmware sends no enable byte, so logging is reported as enabled.
            st.DlEnabled = 1
        End If
        st.ChannelNumber = valuesSetup(0 + starting)
        st.SamplingTimeMin = valuesSetup(1 + starting)
        st.SamplingTimeSec = valuesSetup(2 + starting)
        ' The channel list is replaced rather than merged, so a reused table keeps no stale
        ' channels.
        st.Channels = New List(Of TableItem)
        ' A ChannelNumber of 0 leaves the channel list empty.
        For i As Integer = 0 To st.ChannelNumber - 1
            Dim tableItem As New TableItem
            tableItem.Channel = valuesSetup(3 + starting + i * 4)
            tableItem.DeviceType = valuesSetup(4 + starting + i * 4)
            tableItem.Address = valuesSetup(5 + starting + i * 4)
            tableItem.ProbeType = valuesSetup(6 + starting + i * 4)
            st.Channels.Add(tableItem)
        Next

    End Sub
    ''' <summary>
    ''' Packs st into the same byte layout that ReadSetup parses and sends it as a write. An upper
    ''' bound of ChannelNumber*4+2 gives ChannelNumber*4+3 bytes, and for 030 firmware the ReDim
    ''' adds one byte for the enable flag. Example: 2 channels give 11 bytes, or 12 with 030
    ''' firmware.
    ''' </summary>
    Protected Sub WriteSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal st As SetupTable)

        Dim varToWrite As VARS_SM1TCP = VARS_SM1TCP.VAR_SETUP_PARAMS
        Dim cmdEA As New TaskCommandEventArgs(cmd)
        Dim valueToWrite(st.ChannelNumber * 4 + 2) As Byte
        Dim commands() As Byte
        With st
            Dim startOffset As Integer = 0
            If _is030Version Then
                ' ReDim without Preserve reallocates the array, but nothing has been written to it
                ' yet, so no data is lost.
                ReDim valueToWrite(st.ChannelNumber * 4 + 3)
                valueToWrite(0) = .DlEnabled
                startOffset = 1
            End If
            valueToWrite(0 + startOffset) = .ChannelNumber
            valueToWrite(1 + startOffset) = .SamplingTimeMin
            valueToWrite(2 + startOffset) = .SamplingTimeSec
            ' Only the first ChannelNumber entries of st.Channels are written, so the list must
            ' hold at least that many items.
            For i As Integer = 0 To .ChannelNumber - 1
                With .Channels.Item(i)
                    valueToWrite(3 + startOffset + i * 4) = .Channel
                    valueToWrite(4 + startOffset + i * 4) = .DeviceType
                    valueToWrite(5 + startOffset + i * 4) = .Address
                    valueToWrite(6 + startOffset + i * 4) = .ProbeType
                End With
            Next
        End With

        'Chiedo ed imposto i comandi da inviare al driver
        commands = WriteCommands(VARS_SM1TCP.VAR_SETUP_PARAMS)

        ' ProtocolConfig is copied from the setup variable in _vars, so the driver uses that
        ' variable's settings for this write.
        With cmd
            'Imposto gli argomenti richiesti nei comandi
            With .Args
                .Clear()
                .Add(commands)
                .Add(valueToWrite)
            End With
            'Chiedo al Driver di eseguire la WriteRequest
            .ProtocolConfig = _vars.ItemFromID(varToWrite).ProtocolConfig
            .DriverRequest(cmdEA)
        End With

    End Sub
    ''' <summary>
    ''' Sends VAR_AVVIO as a single byte, 1 for True and 0 for False. The args follow the same shape
    ''' as the other writes: command bytes first, then value bytes.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal avvio As Boolean)

        Dim varToWrite As VARS_SM1TCP = VARS_SM1TCP.VAR_AVVIO
        Dim cmdEA As New TaskCommandEventArgs(cmd)
        Dim valueToWrite(0) As Byte
        Dim commands() As Byte
        If avvio Then
            valueToWrite(0) = 1
        Else
            valueToWrite(0) = 0
        End If

        'Chiedo ed imposto i comandi da inviare al driver
        commands = WriteCommands(VARS_SM1TCP.VAR_AVVIO)

        With cmd
            'Imposto gli argomenti richiesti nei comandi
            With .Args
                .Clear()
                .Add(commands)
                .Add(valueToWrite)
            End With
            'Chiedo al Driver di eseguire la WriteRequest
            .ProtocolConfig = _vars.ItemFromID(varToWrite).ProtocolConfig
            .DriverRequest(cmdEA)
        End With

    End Sub
    ''' <summary>
    ''' Sends the two priority flags as two bytes in array order, 1 for True and 0 for False.
    ''' priority must have at least two elements.
    ''' </summary>
    Protected Sub Writepriorita(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal priority As Boolean())

        Dim varToWrite As VARS_SM1TCP = VARS_SM1TCP.VAR_PRIORITY_POLLING
        Dim cmdEA As New TaskCommandEventArgs(cmd)
        Dim valueToWrite(1) As Byte
        Dim commands() As Byte
        If priority(0) Then
            valueToWrite(0) = 1
        Else
            valueToWrite(0) = 0
        End If
        If priority(1) Then
            valueToWrite(1) = 1
        Else
            valueToWrite(1) = 0
        End If
        'Chiedo ed imposto i comandi da inviare al driver
        commands = WriteCommands(VARS_SM1TCP.VAR_PRIORITY_POLLING)

        With cmd
            'Imposto gli argomenti richiesti nei comandi
            With .Args
                .Clear()
                .Add(commands)
                .Add(valueToWrite)
            End With
            'Chiedo al Driver di eseguire la WriteRequest
            .ProtocolConfig = _vars.ItemFromID(varToWrite).ProtocolConfig
            .DriverRequest(cmdEA)
        End With

    End Sub
    ''' <summary>
    ''' Reads two bytes and sets the two flags, with any nonzero byte meaning True. The flags are
    ''' written into the caller's array, which must already have two elements; the array itself is
    ''' not replaced.
    ''' </summary>
    Protected Sub Readpriorita(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef priority As Boolean())

        'Eseguo la lettura
        SimpleReadRequest(VARS_SM1TCP.VAR_PRIORITY_POLLING, cmd)
        Dim valuePriorita As Byte()
        valuePriorita = CType(cmd.RtnArgs(0), Byte())
        'Aggiorno le priorità
        If valuePriorita(0) = 0 Then
            priority(0) = False
        Else
            priority(0) = True
        End If
        If valuePriorita(1) = 0 Then
            priority(1) = False
        Else
            priority(1) = True
        End If


    End Sub
    ''' <summary>
    ''' Passes the reply on unchanged. A Nothing reply becomes an empty array, so the variable never
    ''' receives Nothing.
    ''' </summary>
    Protected Sub ReadProbeTab(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef tab As Byte())

        'Eseguo la lettura
        SimpleReadRequest(VARS_SM1TCP.VAR_PROBE_TAB, cmd)

        Dim tabArray As Byte()
        tabArray = CType(cmd.RtnArgs(0), Byte())
        tab = tabArray
        If tab Is Nothing Then
            tab = New Byte() {}
        End If

    End Sub
    ''' <summary>
    ''' Sends the reset command on its own, with no value bytes.
    ''' </summary>
    Protected Sub ResetDevice(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim varToWrite As VARS_SM1TCP = VARS_SM1TCP.VAR_RESET_DEVICE
        Dim cmdEA As New TaskCommandEventArgs(cmd)
        Dim commands() As Byte

        'Chiedo ed imposto i comandi da inviare al driver
        commands = WriteCommands(VARS_SM1TCP.VAR_RESET_DEVICE)

        With cmd
            'Imposto gli argomenti richiesti nei comandi
            With .Args
                .Clear()
                .Add(commands)
            End With
            'Chiedo al Driver di eseguire la WriteRequest
            .ProtocolConfig = _vars.ItemFromID(varToWrite).ProtocolConfig
            .DriverRequest(cmdEA)
        End With

    End Sub

    ''' <summary>
    ''' Supplies no client listener instance for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function


#End Region

#Region " UI "


    ''' <summary>
    ''' Loads the device window from the named UI assembly by type name each time the property is
    ''' read. It is then initialised with an empty string and this device passed twice.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim deviceWindow As iDeviceWindow = Me.LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPD9050")
            deviceWindow.Init("", Me, Me)
            Return deviceWindow
        End Get
    End Property

#End Region

#Region " EXTENDERS "

    ''' <summary>
    ''' Answers three names used for logging; any other name returns Nothing. "is030Version" reports
    ''' False until a firmware read has set the flag.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1TCPD9050"
            Case "AddressDriver"
                Return Me.Address
            Case "is030Version"
                Return Me._is030Version
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Empty override: no log values can be set on this device.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' Returns one property of a named variable, but only for the listed variables. Any other
    ''' variable, an unknown property or any exception yields Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Dim var As Var
        Dim varAddr As VarAddress

        Try
            var = Vars.ItemFromID(VarName)
            varAddr = var.Address

            Select Case CType(varAddr.EnumID, VARS_SM1TCP)
                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_PROBE_TAB, VARS_SM1TCP.VAR_PRIORITY_POLLING, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_RESET_DEVICE

                    Select Case PropName
                        Case "VarMon"
                            Return CShort(var.VarMon)
                        Case "Value"
                            Select Case CType(varAddr.EnumID, VARS_SM1TCP)
                                ' Setup and priority values are returned as BinSerializeEx bytes,
                                ' the same form that ExecuteVarWrite decodes; the other values are
                                ' returned as they are.
                                Case VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_PRIORITY_POLLING
                                    Return BinSerializeEx.ObjectToBytes(var.Value)
                                Case Else
                                    Return var.Value
                            End Select

                        Case "PolledValueAcquired"
                            Return var.PolledValueAcquired
                        Case "Interval"
                            Return var.Interval
                        Case "ValueIsValid"
                            Return var.ValueIsValid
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
    ''' Sets VarMon or Interval on the DL time, setup and priority variables. Other variables and
    ''' property names are ignored, and any conversion error is swallowed.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Dim var As Var
        Dim varAddr As VarAddress

        Try
            var = Vars.ItemFromID(VarName)
            varAddr = var.Address


            Select Case CType(varAddr.EnumID, VARS_SM1TCP)

                Case VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_PRIORITY_POLLING

                    Select Case PropName
                        Case "VarMon"
                            ' VarMon arrives as a number and goes through Short to the enum,
                            ' matching the Short that GetVarProp returns.
                            var.VarMon = CType(CShort(Value), VAR_MON)
                        Case "Interval"
                            var.Interval = CDbl(Value)
                        Case Else
                            'do nothing
                    End Select

            End Select

        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts a read through the variable itself with an empty argument list and returns its async
    ''' result, or Nothing for a variable outside the list. Of the channels only CHANNEL1 is listed,
    ''' since one download fills every channel by probe address.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim task As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As CALRAVEL.Vars.Var

        var = Vars.ItemFromID(VarName)

        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_PRIORITY_POLLING, VARS_SM1TCP.VAR_PROBE_TAB, VARS_SM1TCP.VAR_RESET_DEVICE

                task = var.Read(New ArrayList)
            Case Else
                task = Nothing
        End Select

        Return task
    End Function

    ''' <summary>
    ''' Starts a write through the variable with the value as its only argument and returns the
    ''' async result, or Nothing for a variable outside the list.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim task As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As CALRAVEL.Vars.Var


        var = Vars.ItemFromID(VarName)


        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_AVVIO, VARS_SM1TCP.VAR_PRIORITY_POLLING, VARS_SM1TCP.VAR_RESET_DEVICE

                Dim args As New ArrayList

                Select Case CType(var.Address.EnumID, VARS_SM1TCP)
                    ' Setup and priority values arrive as BinSerializeEx bytes, as GetVarProp
                    ' produces them, and are turned back into objects before the write; other
                    ' values pass through unchanged.
                    Case VARS_SM1TCP.VAR_CALIBRATION_PARAMS, VARS_SM1TCP.VAR_SETUP_PARAMS, VARS_SM1TCP.VAR_PRIORITY_POLLING
                        args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                    Case Else
                        args.Add(Value)
                End Select

                task = var.Write(args)

            Case Else
                task = Nothing
        End Select

        Return task
    End Function

#End Region

#Region " INIT / TERMINATE "


    ''' <summary>
    ''' Creates this device's variables in _vars, reusing one VarAddress and changing its ID and
    ''' EnumID before each Add. A real device gets firmware, serial, DL time, setup, VAR_AVVIO,
    ''' priority, probe table and reset variables, then 60 datalogger channels. A simulated device
    ''' gets only the serial number and firmware. Every variable takes the driver's default
    ''' short-operation protocol settings.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

        'Crea le variabili dichiarate dal Device fisico.
        Dim dclntDriver As CALRAVEL.Nodes.Drivers.Driver = Me.Parent.Parent.Driver


        Dim varConfig As VarConfig = New VarConfig
        ' Si istanziano le configurazioni che verranno proposte nella finestra di configurazione
        ' di ogni variabile a seconda della piattaforma su cui CW e' in esecuzione


        Dim defaultShortOperation As CALRAVEL.Nodes.Drivers.ProtocolConfig = dclntDriver.DefaultShortOperation
        Dim defaultLongOperation As ProtocolConfig = dclntDriver.DefaultLongOperation
        Dim newVar As Var

        Dim netConfig As NetConfig = TheVarAddress.NetConfig
        ' DTR and RTS are switched on in the port settings and written back to the address before
        ' any variable is created from it.
        netConfig.Port.DTREnabled = True
        netConfig.Port.RTSEnabled = True
        TheVarAddress.NetConfig = netConfig


        If Not TheVarAddress.NetConfig.Simulating Then


            ' The plain variables are created with datalogger support off; it is switched on
            ' before the channels are created.
            varConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(defaultShortOperation)
            End With
            TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            ' Behaviours differ per variable: serial, DL time, VAR_AVVIO, priority and reset use
            ' IMMUTABLE_WHEN_SET, setup uses READ_INVALIDATES_WRITE, the probe table IMMUTABLE,
            ' and every channel KEEP_CHRONOLOGY. The firmware variable gets no behaviour call.
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE_WHEN_SET)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TIME
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE_WHEN_SET)

            TheVarAddress.ID = VARS_SM1TCP.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SETUP_PARAMS
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.READ_INVALIDATES_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_AVVIO.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_AVVIO
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE_WHEN_SET)

            TheVarAddress.ID = VARS_SM1TCP.VAR_PRIORITY_POLLING.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_PRIORITY_POLLING
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE_WHEN_SET)

            TheVarAddress.ID = VARS_SM1TCP.VAR_PROBE_TAB.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_PROBE_TAB
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_RESET_DEVICE.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_RESET_DEVICE
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.IMMUTABLE_WHEN_SET)


            ' From here on, each channel variable is created with datalogger support on and
            ' KEEP_CHRONOLOGY, one block per channel from CHANNEL1 to CHANNEL60.
            varConfig.DataloggerSupported = True
            TheVarAddress.VarConfig = varConfig

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL1
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL2
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL3.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL3
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL4.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL4
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL5.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL5
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL6.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL6
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL7.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL7
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL8.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL8
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL9.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL9
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL10.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL10
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            ' CHANNEL11 starts the second range, which ReadDataloggerTemp, SetVarValuesDL and
            ' ReadTasksAreLinked each handle separately from the first.
            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL11.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL11
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL12.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL12
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL13.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL13
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL14.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL14
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL15.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL15
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL16.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL16
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL17.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL17
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL18.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL18
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL19.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL19
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL20.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL20
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL21.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL21
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL22.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL22
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL23.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL23
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL24.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL24
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL25.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL25
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL26.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL26
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL27.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL27
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL28.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL28
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL29.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL29
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL30.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL30
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL31.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL31
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL32.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL32
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL33.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL33
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL34.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL34
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL35.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL35
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL36.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL36
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL37.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL37
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL38.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL38
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL39.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL39
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL40.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL40
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL41.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL41
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL42.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL42
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL43.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL43
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL44.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL44
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL45.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL45
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL46.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL46
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL47.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL47
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL48.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL48
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL49.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL49
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL50.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL50
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL51.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL51
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL52.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL52
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL53.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL53
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL54.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL54
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL55.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL55
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL56.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL56
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL57.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL57
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL58.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL58
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL59.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL59
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL60.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL60
            newVar = _vars.Add(Me, TheVarAddress)
            newVar.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.KEEP_CHRONOLOGY)
        Else
            ' A simulated device exposes only the serial number and firmware, so none of the other
            ' variables exist in _vars in that case.
            varConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = varConfig
            TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
            ' Simulated variables are constructed directly and then added, instead of being
            ' created by _vars.Add from the address.
            Dim simVar1 As SimVarAnalog = New SimVarAnalog(Me, TheVarAddress)
            simVar1.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            _vars.Add(simVar1)

            TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
            simVar1 = New SimVarAnalog(Me, TheVarAddress)
            simVar1.ProtocolConfig.GetValuesFrom(defaultShortOperation)
            _vars.Add(simVar1)
        End If

    End Sub

    ''' <summary>
    ''' Sets the type, model and origin fields before MyBase.InitBase, so they are already set when
    ''' the base initialisation runs. The device is then named after the address's full friendly
    ''' form.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Me._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_PRIVATE
        Me._deviceModel = DEVICE_MODEL_SM1TCP.DM_D9050.ToString
        Me._enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_D9050
        Me._deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString
        MyBase.InitBase(TheParent, TheVarAddress)

        Me.Name = "Smart1 TCP D9050" & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Empty override: nothing needs to be released when the device terminates.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class
End Namespace
