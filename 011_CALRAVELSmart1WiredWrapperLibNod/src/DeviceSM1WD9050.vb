' Drives one D9050 device node: it registers the device's vars, turns var reads and writes into
' TaskSM1W tasks, and carries those tasks out in NetRequest by calling device helpers and
' publishing results through SetVarValueByNetRequestEx. The ten channel vars share one download.
' ReadTasksAreLinked pairs any two channel reads, NetRequest lets only the first channel it ever
' saw start ReadDataloggerTemp, and that method routes each decoded block to the channel named in
' the block header. State carried across calls lives in _FirstDowload, _FirstTime and varIDDL, and
' the first download call only republishes the channel values. Setup tables reach callers as
' BinSerializeEx bytes through GetVarProp and come back the same way through ExecuteVarWrite.
Imports System.Management
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Operations
Imports StruttureDati
Imports StruttureDati.Datalogger
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Exceptions
Imports System.Threading.AutoResetEvent
Imports CALRAVEL.Simulate.Vars
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Migliarino
Imports System.Threading
Imports CALRAVEL.Nodes

''' <summary>
''' Specializes DeviceSM1W. The overrides below decide which vars exist, which task action each var
''' uses, and how each action reaches the device, either through cmd.DriverRequest or through the
''' inherited read and write helpers.
''' </summary>
Public Class DeviceSM1WD9050
    Inherits Nodes.Devices.DeviceSM1W

    ''' <summary>
    ''' Milliseconds that ReadDataloggerTemp sleeps after each 255 status while it is still waiting
    ''' for data. The 31st such status throws, so at most 30 sleeps happen and one download can
    ''' block for about ten minutes.
    ''' </summary>
    Private Const WAITING_TIME As Integer = 20000

    ''' <summary>
    ''' True until the first ReadDataloggerTemp call. That call only republishes the current channel
    ''' values and returns, so the device is first read on the second call.
    ''' </summary>
    Private _FirstDowload As Boolean = True
    ''' <summary>
    ''' Paired with varIDDL: the first channel request to reach NetRequest clears this flag and
    ''' records its channel.
    ''' </summary>
    Private _FirstTime As Boolean = True

    ''' <summary>
    ''' Decides whether two pending reads count as linked. Only ACT_DEV_DIAG_DEV_READ_MIN and
    ''' ACT_DEV_DIAG_DEV_READ_SERIAL reads qualify, and only when both name the same var or both
    ''' fall in VAR_DL_CHANNEL1..VAR_DL_CHANNEL10. For example, CHANNEL3 with CHANNEL7 returns True.
    ''' Any other action for task1 falls through to False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        'Define use cases of concurrent read operations
        Select Case task1.Command.Action
            Case TASK_ACTION.ACT_DEV_DIAG_DEV_READ_MIN, TASK_ACTION.ACT_DEV_DIAG_DEV_READ_SERIAL
                Select Case task2.Command.Action
                    Case TASK_ACTION.ACT_DEV_DIAG_DEV_READ_MIN, TASK_ACTION.ACT_DEV_DIAG_DEV_READ_SERIAL
                        Dim Var1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim Var2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)

                        If Var1 = Var2 Then
                            Return True
                        End If

                        'Creations of a dataloggers
                        If Var1 >= VARS_SM1W.VAR_DL_CHANNEL1 AndAlso Var1 <= VARS_SM1W.VAR_DL_CHANNEL10 AndAlso _
                            Var2 >= VARS_SM1W.VAR_DL_CHANNEL1 AndAlso Var2 <= VARS_SM1W.VAR_DL_CHANNEL10 Then
                            ' The range test relies on the ten channel enum values being
                            ' contiguous, as do the nCanal and ch arithmetic in the datalogger
                            ' code.
                            Return True
                        End If
                        Return False
                    Case Else
                        Return False
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Maps a read request to a task. Scalar vars use ACT_DEV_DIAG_READ, and channel vars use
    ''' ACT_DEV_DIAG_DEV_READ_MIN, which is the action ReadTasksAreLinked and NetRequest send to the
    ''' datalogger path. Any var not listed, VAR_MODEL included, throws ERR_UNDEFINED_ACTION before
    ''' a task is queued.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
        Dim tsk As TaskSM1W

        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                VARS_SM1W.VAR_FIRMWARE_VERSION, _
                VARS_SM1W.VAR_DL_TIME, _
                VARS_SM1W.VAR_SETUP_PARAMS

                ' The task targets the driver two levels up and this device, and TaskAdd returns
                ' the handle the caller waits on.
                tsk = New TaskSM1W(TASK_ACTION.ACT_DEV_DIAG_READ, _parent.Parent.Driver, Me, var, args)
                ReadVar = TaskAdd(tsk, 1)

            Case VARS_SM1W.VAR_DL_CHANNEL1, _
                 VARS_SM1W.VAR_DL_CHANNEL2, _
                VARS_SM1W.VAR_DL_CHANNEL3, _
                VARS_SM1W.VAR_DL_CHANNEL4, _
                VARS_SM1W.VAR_DL_CHANNEL5, _
                VARS_SM1W.VAR_DL_CHANNEL6, _
                VARS_SM1W.VAR_DL_CHANNEL7, _
                VARS_SM1W.VAR_DL_CHANNEL8, _
                VARS_SM1W.VAR_DL_CHANNEL9, _
                VARS_SM1W.VAR_DL_CHANNEL10

                tsk = New TaskSM1W(TASK_ACTION.ACT_DEV_DIAG_DEV_READ_MIN, _parent.Parent.Driver, Me, var, args)
                ReadVar = TaskAdd(tsk, 1)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Every writable var goes through a single ACT_DEV_DIAG_WRITE task, and NetRequest then picks
    ''' the device call by var. Vars not listed, such as the firmware version or the channels, throw
    ''' ERR_UNDEFINED_ACTION.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
        Dim tsk As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_SETUP_PARAMS, _
                 VARS_SM1W.VAR_CALIBRATION_PARAMS, _
                 VARS_SM1W.VAR_AVVIO

                tsk = New TaskSM1W(TASK_ACTION.ACT_DEV_DIAG_WRITE, _parent.Parent.Driver, Me, var, args)
                WriteVar = TaskAdd(tsk, 1)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "WriteVar - invalid variable")
        End Select

    End Function

    ''' <summary>
    ''' Var changes trigger no device action in this model.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Holds the channel whose request is allowed to run the download. It is VAR_NONE until the
    ''' first channel request arrives and then stays fixed for the life of the object.
    ''' </summary>
    Dim varIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE
    ''' <summary>
    ''' Executes a queued task. The action selects the branch and the var's EnumID selects the
    ''' device call. Each branch stores its result with SetVarValueByNetRequestEx only after the
    ''' device call returned without throwing. Unknown action and var pairs throw
    ''' ERR_UNDEFINED_ACTION.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

        Select Case cmd.Action
            Case TASK_ACTION.ACT_DEV_DIAG_READ, TASK_ACTION.ACT_DEV_DIAG_DEV_READ_SEC
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        Dim ModelName As String = String.Empty
                        ReadModel(cmd, ModelName)
                        SetVarValueByNetRequestEx(cmd.Var, ModelName)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim FirwareVersion As String = String.Empty
                        ReadFirmware(cmd, FirwareVersion)
                        SetVarValueByNetRequestEx(cmd.Var, FirwareVersion)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim SerialNumber As String = String.Empty
                        ReadSerialNumber(cmd, SerialNumber)
                        SetVarValueByNetRequestEx(cmd.Var, SerialNumber)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim DataLoggerTime As DateTime
                        ReadDLTime(cmd, DataLoggerTime)
                        SetVarValueByNetRequestEx(cmd.Var, DataLoggerTime)
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        'Setup table
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' Reuses the SetupTable already held by the var when there is one, so
                            ' ReadSetup fills that instance in place; otherwise a new table is
                            ' filled. In simulation mode the branch does nothing and the var keeps
                            ' its value.
                            Dim St As SetupTable = TryCast(cmd.Var.Value, SetupTable)
                            If St Is Nothing Then
                                St = (New SetupTable)
                            End If
                            ReadSetup(cmd, St)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, St)
                        End If
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "undefined Var")
                End Select
            Case TASK_ACTION.ACT_DEV_DIAG_DEV_READ_MIN, TASK_ACTION.ACT_DEV_DIAG_DEV_READ_SERIAL
                '=====================================================================================================
                'DATALOGGER
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_DL_CHANNEL1, _
                         VARS_SM1W.VAR_DL_CHANNEL2, _
                         VARS_SM1W.VAR_DL_CHANNEL3, _
                         VARS_SM1W.VAR_DL_CHANNEL4, _
                         VARS_SM1W.VAR_DL_CHANNEL5, _
                         VARS_SM1W.VAR_DL_CHANNEL6, _
                         VARS_SM1W.VAR_DL_CHANNEL7, _
                         VARS_SM1W.VAR_DL_CHANNEL8, _
                         VARS_SM1W.VAR_DL_CHANNEL9, _
                         VARS_SM1W.VAR_DL_CHANNEL10

                        ' Only one channel id ever drives the download. The first request records
                        ' its channel, and later requests for other channels jump to EndSelect and
                        ' complete without touching the device, because one download feeds all ten
                        ' channels. For example, if CHANNEL1 arrives first, a later CHANNEL4
                        ' request does nothing.
                        If _FirstTime Then
                            _FirstTime = False
                            varIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                        Else
                            If varIDDL <> cmd.Var.Address.EnumID Then
                                'Skip read Datalogger
                                GoTo EndSelect
                            End If
                        End If
                        '__________________________________________________________________________
                        'DATALOGGER
                        ReadDataloggerTemp(cmd)
                        Exit Sub

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "undefined Var")
                End Select

            Case TASK_ACTION.ACT_DEV_DIAG_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' Serial number, setup and avvio writes skip the device entirely when
                        ' simulating, unlike the DL_TIME write below, which always goes to the
                        ' device.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim sn As String
                            ' Args(0) is converted with ToString, so the value can arrive as any
                            ' type.
                            sn = cmd.Args(0).ToString()
                            WriteSerialNumber(cmd, sn)

                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)
                        End If

                    Case VARS_SM1W.VAR_DL_TIME
                        Dim dt As DateTime
                        ' Args(0) must convert to DateTime. The var is then set to the value that
                        ' was sent, not to a value read back from the device.
                        dt = CType(cmd.Args(0), DateTime)
                        WriteDLTime(dt, cmd)

                        SetVarValueByNetRequestEx(cmd.Var, dt)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        'Setup table
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim St As SetupTable
                            ' TryCast yields Nothing for anything that is not a SetupTable.
                            ' ExecuteVarWrite has already turned the serialized bytes back into an
                            ' object before this point.
                            St = TryCast(cmd.Args(0), SetupTable)
                            WriteSetup(cmd, St)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, St)
                        End If

                    Case VARS_SM1W.VAR_AVVIO
                        'Avvio consent
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim consent As Boolean
                            ' The consent value sent is mirrored into VAR_AVVIO after the write.
                            consent = CType(cmd.Args(0), Boolean)
                            WriteAvvio(cmd, consent)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, consent)
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_ACTION, "undefined Action")
        End Select
EndSelect:
    End Sub

#Disable Warning BC42024
    ''' <summary>
    ''' Downloads stored samples in chunks and turns them into a DLBlock for each channel. A chunk
    ''' longer than 3 bytes is either a header (date, interval, channel, data length, then data) or
    ''' a continuation of the current block's data. A 1-byte chunk is a status that ends, extends or
    ''' repeats the download. Finished blocks go to the channel var through EnqueueDataLoggerBlock,
    ''' and SetVarValuesDL republishes all ten channels at the end.
    ''' </summary>
    Private Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        ' Holds the last chunk returned by ReadEEPROM; its length decides whether it is a header,
        ' data or a status.
        Dim pDataEEPROM As Byte() = Nothing
        ' Reassembly buffer for one block's data, 249 bytes with indices 0..248. Both copy paths
        ' throw before data could pass its end.
        Dim aDataEEPROM(248) As Byte

        ' Counts the data bytes gathered so far for the current block.
        Dim iDataEEPROMCount As Byte

        Dim dtd As DateTime
        Dim dpb As Double

        ' Holds the header's channel, 1..10, which maps to VAR_DL_CHANNEL1 + nCanal - 1.
        Dim nCanal As Byte

        ' Holds the data length in bytes announced by the header; the block is complete once this
        ' many bytes are gathered.
        Dim nDimw As Byte

        Dim dt As DateTime

        Dim DLBlock As DLBlock = Nothing
        Dim DLEntry As DLEntry

        Dim celsius As Single

        Dim i As Integer, dli As Integer


        Dim s As String 'anno a due cifre (02, 03...09, 10, 11)
        Dim dts As DateTime

#Enable Warning BC42024

        cmd.ToString()

        'Array topology (4 bytes for each measure)
        Dim iBlockDim As Integer

        ' True when the next chunk is to be parsed as a header.
        Dim fCambiaData As Boolean = True
        ' Passed to the ReadEEPROM at the top of the outer loop, while the chunk reads inside the
        ' data loop pass False.
        Dim CallAction As Boolean = True
        ' Set after a 201 status has been answered with WriteDLTime. While it is set, the outer
        ' loop skips its opening ReadEEPROM, and a later 255 ends the download instead of waiting.
        Dim DeviceCanInterruptFlagResetting As Boolean = False

        Dim DataLoggerConsistentAcquired As Boolean = False 'Indica che la data del datalogger è stata stabilita in modo corretto e univoco
        ' Counts 255 statuses. The 31st throws, and exactly one 255 makes SetVarValuesDL use the
        ' delayed setter.
        Dim iPollingCounter As Integer = 0

        ' The first call returns with iPollingCounter at 0, so the values are set immediately.
        If _FirstDowload Then
            '__________________________________________________________________________
            'DATALOGGER
            'Setting var DL
            _FirstDowload = False
            SetVarValuesDL(iPollingCounter)
            Exit Sub
        End If

        'DATALOGGER
        'Leggo il campo dati nella seguente sequenza:
        'Canale
        'Intervallo di lettura
        'Data iniziale
        'Deposito
        'Memory end address

        Dim dOk As Boolean

        Do
            ' legge tutto il blocco
            If Not DeviceCanInterruptFlagResetting Then
                ' A cancel signal is polled without waiting right after each read, so a cancelled
                ' task stops between chunks.
                ReadEEPROM(cmd, CallAction, pDataEEPROM)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_USER_CANCELED_TASK)
                End If
            End If

            ' Chunks longer than 3 bytes carry data. A 1-byte status, or a 2- or 3-byte chunk,
            ' ends this loop and goes to the status check below.
            Do While pDataEEPROM.Length > 3
                If fCambiaData Then
                    'Legge dataeeprom(1) e SE E' CAMBIATA POSIZIONE DEL MESE ==12 SOTTRAE 1anno
                    'invece di mese +1...(ES.SIAMO A GEN2017 e i dati risalgono a GEN 2016
                    'legge la data End  
                    If pDataEEPROM.Length < 8 OrElse pDataEEPROM.Length - 8 > aDataEEPROM.Length Then
                        ' A header chunk needs its 8 header bytes and may carry at most 249 data
                        ' bytes, which is the capacity of aDataEEPROM.
                        Throw New Exception("Invalid datalogger block length")
                    End If

                    dts = Now()
                    s = dts.ToString("yy")

                    ' The header carries no year, so it is taken from the clock. Outside
                    ' December, a December header belongs to the previous year: in January or
                    ' March 2017, s becomes "16".
                    If pDataEEPROM(1) <> Now.Month AndAlso pDataEEPROM(1) = 12 Then
                        dts = Now.AddYears(-1)
                        s = dts.ToString("yy")
                    End If

                    Try
                        ' Header bytes 0..4 are day, month, hour, minute and second. An impossible
                        ' combination, such as month 13 or 31 April, lands in the Catch and marks
                        ' the block as not to be stored.
                        dtd = (New DateTime(CInt("20" & s), pDataEEPROM(1), pDataEEPROM(0), pDataEEPROM(2), pDataEEPROM(3), pDataEEPROM(4)))
                        DataLoggerConsistentAcquired = True
                    Catch ex As Exception
                        DataLoggerConsistentAcquired = False
                    End Try
                    ' Byte 5 is the minutes between samples (used with AddMinutes below), byte 6
                    ' is the channel and byte 7 is the block's data length in bytes.
                    dpb = pDataEEPROM(5)
                    nCanal = pDataEEPROM(6)
                    If nCanal < 1 OrElse nCanal > 10 Then
                        Throw New Exception("Invalid datalogger channel")
                    End If

                    nDimw = pDataEEPROM(7) 'FIRST BLOCK: NO DATA

                    fCambiaData = False

                    'Copia di aDataEEPROM della parte DATA
                    iDataEEPROMCount = 0
                    ' The data bytes after the 8-byte header start the buffer at index 0. For
                    ' example, a 20-byte header chunk contributes 12 data bytes and leaves the
                    ' count at 12.
                    For dli = 0 To pDataEEPROM.Length - 8 - 1
                        aDataEEPROM(dli) = pDataEEPROM(8 + dli)
                    Next
                    iDataEEPROMCount += pDataEEPROM.Length - 8

                Else
                    'Ricava la DLBlock senza memorizzare la Date, Depot e MemEnd
                    '===================================================================================
                    If CInt(iDataEEPROMCount) + pDataEEPROM.Length > aDataEEPROM.Length Then
                        ' Continuation chunks append after the bytes already gathered, and this
                        ' check rejects a block whose data would pass index 248.
                        Throw New Exception("Invalid datalogger block length")
                    End If
                    For dli = 0 To pDataEEPROM.Length - 1
                        aDataEEPROM(dli + iDataEEPROMCount) = pDataEEPROM(dli)
                    Next
                    iDataEEPROMCount += pDataEEPROM.Length

                    'MEMORIZZA NELLA CODA DATA
                End If


                ' A block is complete once nDimw data bytes have been gathered. If the header date
                ' was invalid, nothing is queued, but the block is still closed so that the next
                ' chunk is read as a header.
                If iDataEEPROMCount >= nDimw And DataLoggerConsistentAcquired Then

                    ' Resetting the count and fCambiaData makes the next chunk a header again.
                    ' Continuing the example, nDimw 16 is reached when a 4-byte continuation
                    ' brings the count from 12 to 16.
                    iDataEEPROMCount = 0
                    fCambiaData = True

                    'ASSEGNA DLBlock CON I SUOI DATI
                    dt = dtd
                    ' Samples are 4 bytes each, so the loop walks offsets 0, 4, and so on up to
                    ' nDimw - 4. With nDimw 16 that gives offsets 0, 4, 8 and 12, which is four
                    ' samples. Bytes gathered beyond nDimw are not converted.
                    iBlockDim = nDimw - 4

                    ' The block gets the header date and the interval times 60, so 5 minutes
                    ' becomes 300. Entry times advance by dpb minutes from the header date.
                    DLBlock = New DLBlock(dtd, dpb * 60)


                    ' Ricava la prima DLBlock data.day...
                    For i = 0 To iBlockDim Step 4
                        ' Each sample is four consecutive buffer bytes, which
                        ' CommonSM1W.Value.PicFloattoPC converts into a Single.
                        Dim dlb(3) As Byte
                        For dli = 0 To 3
                            dlb(dli) = aDataEEPROM(i + dli)
                        Next
                        'Converte da byte a real
                        celsius = CommonSM1W.Value.PicFloattoPC(dlb)

                        DLEntry = New DLEntry(dt, celsius)

                        DLBlock.Enqueue(DLEntry)

                        'Next Data
                        dt = dt.AddMinutes(dpb)

                    Next

                    ' With nDimw below 4 the sample loop does not run and nothing is enqueued.
                    ' Otherwise the block goes to the channel var chosen by the header byte; for
                    ' example, nCanal 3 selects VAR_DL_CHANNEL1 + 2.
                    If iBlockDim >= 0 Then
                        'Link to Var in callback for appending new datalogger block
                        CType(_vars.ItemFromID(nCanal - 1 + VARS_SM1W.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(DLBlock)

                        DLBlock = New DLBlock(dtd, dpb * 60)
                    End If
                ElseIf iDataEEPROMCount >= nDimw Then
                    iDataEEPROMCount = 0
                    fCambiaData = True
                End If

                ' Fetches the next chunk with CallAction False, and the loop condition then
                ' decides whether it is data or a status.
                ReadEEPROM(cmd, False, pDataEEPROM)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_USER_CANCELED_TASK)
                End If
            Loop

            ' Any ending chunk other than the handled statuses leaves the loop. Only 201, and a
            ' 255 received before any 201, keep it going.
            dOk = True
            If pDataEEPROM.Length = 1 Then    ' finished or must add a date
                Select Case pDataEEPROM(0)

                    Case 201    'consumo numero date (si poteva dedurre) FINITO
                        ' Status 201 is answered by writing the PC clock to the device along with
                        ' the current chunk. The flag then skips the next opening read, so the
                        ' following pass works on whatever pDataEEPROM holds after WriteDLTime.
                        WriteDLTime(DateTime.Now, cmd, pDataEEPROM)
                        dOk = False
                        DeviceCanInterruptFlagResetting = True

                    ' Status 202 ends the download the same way an unrecognized status does.
                    Case 202
                        dOk = True

                    Case 255    'nessun Edata da consumare: devo uscire!!!
                        ' The 31st 255 throws, which bounds the number of 20-second waits at 30.
                        iPollingCounter += 1
                        If iPollingCounter > 30 Then
                            Throw New Exception("Too Many Polling Interrupts")
                        End If
                        ' After a 201 has been handled, a 255 means the download is done. Before
                        ' that, the method sleeps WAITING_TIME, forces the next chunk to be read
                        ' as a header and retries with CallAction True.
                        If DeviceCanInterruptFlagResetting Then
                            Dim dlVar As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1)
                            dOk = True
                        Else
                            CallAction = True
                            dOk = False 'STAY DOWN
                            fCambiaData = True
                            Thread.Sleep(WAITING_TIME)
                        End If

                End Select
            End If
        Loop Until dOk

        ' Republishes all ten channel values. The cancel check afterwards still fails the task if
        ' a cancel came in during the publish.
        SetVarValuesDL(iPollingCounter)

        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.ERR_USER_CANCELED_TASK)
        End If

    End Sub

    ''' <summary>
    ''' Pushes each channel var's current value back through the net-request setter after the
    ''' download. When the download saw exactly one 255 status the delayed setter is used; with
    ''' zero, two or more polls the immediate one is used.
    ''' </summary>
    Private Sub SetVarValuesDL(ByVal iPollingCounter As Integer)

        For ch As Integer = 0 To 9
            Dim var As Var
            'Set VAR value
            var = _vars.ItemFromID(ch + VARS_SM1W.VAR_DL_CHANNEL1)

            If iPollingCounter = 1 Then
                SetVarValueWithDelayByNetRequestEx(var, var.Value, 7)
            Else
                SetVarValueByNetRequestEx(var, var.Value)
            End If
        Next

    End Sub

#Region "SetupTable management"
    ''' <summary>
    ''' Requests the setup table with the fixed two-byte request and parses the reply: byte 0 is the
    ''' channel count, byte 1 the sampling time, then four bytes per channel (channel, device type,
    ''' address, probe type). For example, a count of 2 reads bytes 2..5 and 6..9, so the reply must
    ''' hold at least 2 + 4 × count bytes. The Channels list is replaced, not appended to.
    ''' </summary>
    Protected Sub ReadSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef st As SetupTable)
        Dim AskStruct() As Byte = {20, 10}

        'Reset Args
        cmd.Args.Clear()
        cmd.Args.Add(AskStruct)
        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        ' Get the PIC return value
        Dim PicData() As Byte
        PicData = CType(cmd.RtnArgs(0), Byte())

        Dim i As Integer
        Dim ti As TableItem

        st.ChannelNumber = PicData(0)
        st.SamplingTimeMin = PicData(1)
        st.Channels = New System.Collections.Generic.List(Of TableItem)

        For i = 0 To st.ChannelNumber - 1
            ti = New TableItem
            ti.Channel = PicData(2 + i * 4)
            ti.DeviceType = PicData(3 + i * 4)
            ti.Address = PicData(4 + i * 4)
            ti.ProbeType = PicData(5 + i * 4)
            st.Channels.Add(ti)
        Next
    End Sub

    ''' <summary>
    ''' Builds the same layout ReadSetup parses and sends it after the write request bytes. st must
    ''' not be Nothing, and its Channels must hold at least ChannelNumber items. The setup var's
    ''' ProtocolConfig is copied onto the command before DriverRequest.
    ''' </summary>
    Protected Sub WriteSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal st As SetupTable)
        Dim varID As VARS_SM1W = CType(VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W)
        Dim Cmdev As New TaskCommandEventArgs(cmd)

        'Prepare platform specific data
        Dim PicData() As Byte
        ' ReDim takes the upper bound, so the array has ChannelNumber × 4 + 2 bytes; 3 channels
        ' give indices 0..13.
        ReDim PicData(st.ChannelNumber * 4 + 1)

        With st
            PicData(0) = .ChannelNumber
            PicData(1) = .SamplingTimeMin

            For i As Integer = 0 To (.ChannelNumber - 1)
                Dim ti As TableItem = .Channels(i)

                PicData(2 + i * 4) = ti.Channel
                PicData(3 + i * 4) = ti.DeviceType
                PicData(4 + i * 4) = ti.Address
                PicData(5 + i * 4) = ti.ProbeType

            Next i
        End With

        Dim WritingStruct() As Byte = {21, 10}

        With cmd
            .Args.Clear()
            .Args.Add(WritingStruct)
            .Args.Add(PicData)
            .ProtocolConfig = _vars.ItemFromID(varID).ProtocolConfig
            .DriverRequest(Cmdev)
        End With
    End Sub

    ''' <summary>
    ''' Sends one payload byte, 1 for True and 0 for False, using the protocol settings of
    ''' VAR_AVVIO.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal avvio As Boolean)
        Dim varID As VARS_SM1W = CType(VARS_SM1W.VAR_AVVIO, VARS_SM1W)
        Dim Cmdev As New TaskCommandEventArgs(cmd)

        'Prepare platform specific data
        Dim PicData() As Byte
        ReDim PicData(0)
        If avvio Then PicData(0) = 1 Else PicData(0) = 0
        Dim WritingStruct() As Byte = {6, 11} 'action to avvio (6)

        With cmd
            .Args.Clear()
            .Args.Add(WritingStruct)
            .Args.Add(PicData)
            .ProtocolConfig = _vars.ItemFromID(varID).ProtocolConfig
            .DriverRequest(Cmdev)
        End With
    End Sub

#End Region

    ''' <summary>
    ''' No client listener is created, whatever the port configuration.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads and initializes a new form on every read of the property; nothing is cached.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim dw As iDeviceWindow
            dw = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WD9050")
            dw.Init("", Me, Me)
            Return dw
        End Get
    End Property

#Region "Service & Protected Settings properties"
    ''' <summary>
    ''' Only DeviceModel and AddressDriver are answered; any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WD9050"
            Case "AddressDriver"
                Return MyBase.Address
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Log vars cannot be set on this model, and values passed in are ignored.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' Exposes a fixed set of properties for four vars, and other vars return Nothing. The setup
    ''' table's Value is returned as BinSerializeEx bytes, the form ExecuteVarWrite expects back.
    ''' Any exception, such as one from an unknown var name, becomes Nothing, so Nothing does not
    ''' distinguish a missing var from an unsupported property.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim Var As Var
            Var = Vars.ItemFromID(VarName)
            Select Case CType(Var.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
                     VARS_SM1W.VAR_DL_TIME, _
                    VARS_SM1W.VAR_SETUP_PARAMS

                    Select Case PropName
                        Case "VarMon"
                            Return CType(Var.VarMon, Short)
                        Case "Value"
                            If CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SETUP_PARAMS Or CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_REALTIME_PARAMS Then
                                Return BinSerializeEx.ObjectToBytes(Var.Value)
                            Else
                                Return Var.Value
                            End If

                        Case "PolledValueAcquired"
                            Return Var.PolledValueAcquired
                        Case "Interval"
                            Return CType(Var.Interval, Double)
                        Case "ValueIsValid"
                            Return Var.ValueIsValid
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
    ''' Only VarMon and Interval of the setup and DL_TIME vars can be changed. Every other var or
    ''' property, and any failed conversion, is ignored without error.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try
            Dim Var As Var
            Var = Vars.ItemFromID(VarName)
            Select Case CType(Var.Address.EnumID, VARS_SM1W)

                Case VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_DL_TIME ' set VarMon and Interval

                    Select Case PropName
                        Case "VarMon"
                            ' VarMon arrives as a number and is converted through Short to the
                            ' VAR_MON enum.
                            Var.VarMon = CType(CShort(Value), VAR_MON)
                        Case "Interval"
                            Var.Interval = CType(Value, Double)
                    End Select

            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts an asynchronous read for the listed vars and returns Nothing for any other var. Of
    ''' the channels only VAR_DL_CHANNEL1 is accepted, and its read reaches the shared download path
    ''' in NetRequest.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim Var As Var
        Var = Vars.ItemFromID(VarName)
        Select Case CType(Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                VARS_SM1W.VAR_FIRMWARE_VERSION, _
                VARS_SM1W.VAR_DL_TIME, _
                VARS_SM1W.VAR_SETUP_PARAMS, _
                VARS_SM1W.VAR_DL_CHANNEL1

                Return Var.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Wraps Value in a one-item Args list and starts a write. The setup table is expected as
    ''' BinSerializeEx bytes and is deserialized first, matching GetVarProp. Unlisted vars return
    ''' Nothing without writing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim Var As Var
        Var = Vars.ItemFromID(VarName)

        Select Case CType(Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                VARS_SM1W.VAR_DL_TIME,
                VARS_SM1W.VAR_SETUP_PARAMS, _
                VARS_SM1W.VAR_AVVIO

                Dim Args As New ArrayList
                If CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Or CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SETUP_PARAMS Then
                    Args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    Args.Add(Value)
                End If
                Return Var.Write(Args)
            Case Else
                Return Nothing
        End Select
    End Function
#End Region

    ''' <summary>
    ''' Registers this device's vars on one shared address object, setting ID and EnumID again
    ''' before each _vars.Add. Every var gets the driver's short-operation protocol settings. On a
    ''' real port it creates firmware, serial, DL_TIME, setup, AVVIO and ten channel vars; when
    ''' simulating it creates only serial and firmware, as SimVarAnalog.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

        Dim varCfg As New VarConfig

        Dim drv As CALRAVEL.Nodes.Drivers.Driver = Parent.Parent.Driver

        Dim pc As ProtocolConfig = drv.DefaultShortOperation



        Dim pc2 As ProtocolConfig = drv.DefaultLongOperation

        Dim nc As NetConfig = TheVarAddress.NetConfig
        ' The NetConfig is changed in a local copy and then assigned back to the address.
        nc.Port.DTREnabled = True
        nc.Port.RTSEnabled = True
        TheVarAddress.NetConfig = nc

        If Not TheVarAddress.NetConfig.Simulating Then
            ' DataloggerSupported stays False for the scalar vars and is switched to True just
            ' before the channel vars are added.
            varCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = varCfg
            Dim Var As Var

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)


            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            ' Serial number, DL_TIME and AVVIO are marked VAR_NEVER_TIMEOUT, while the firmware
            ' var keeps the default behaviour.
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_NEVER_TIMEOUT)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_TIME)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_NEVER_TIMEOUT)


            TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SETUP_PARAMS)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)

            ' The setup var combines VAR_EXECUTE_CONDITION with VAR_PUT_IN_QUEUE.
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_EXECUTE_CONDITION Or _
                            VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE)

            TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_AVVIO)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_NEVER_TIMEOUT)
            'Costruzione Datalogger
            varCfg.DataloggerSupported = True
            TheVarAddress.VarConfig = varCfg
            ' Each of the ten channels gets VAR_PUT_IN_QUEUE plus
            ' VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET, and these are the vars that
            ' ReadDataloggerTemp enqueues blocks on.
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL1)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL2)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL3.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL3)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL4.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL4)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL5.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL5)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL6.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL6)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL7.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL7)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL8.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL8)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL9.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL9)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL10.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL10)
            Var = _vars.Add(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            CType(Var, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_PUT_IN_QUEUE Or VAR_VALUE_BEHAVIOUR.VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET)
        Else
            varCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = varCfg
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            ' Simulated vars are constructed directly and then added, whereas on the real-port
            ' path _vars.Add builds each var from the address.
            Dim Var As New SimVarAnalog(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(Var)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            Var = New SimVarAnalog(Me, TheVarAddress)
            Var.ProtocolConfig.GetValuesFrom(pc)
            _vars.Add(Var)
        End If
    End Sub

#Region "Init / Terminate"
    ''' <summary>
    ''' Sets the model identity, chooses serial settings by port type, and only then calls InitBase,
    ''' so the base receives the adjusted address. Comm and GPRS ports get 4800 baud and RAS ports
    ''' 9600, both with 8 data bits, no parity and one stop bit. Other port types keep their
    ''' settings.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)


        _deviceType = DEVICE_TYPE.DEV_CONCRETE
        _deviceModel = DEVICE_MODEL_SM1W.DM_D9050.ToString

        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_D9050

        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim nc As NetConfig = TheVarAddress.NetConfig
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NET_COMM_PORT Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NET_COMM_PORT_GPRS) Then
            nc.Port.Settings = (New COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One)).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NET_RAS_PORT Then
            nc.Port.Settings = (New COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One)).ToString
        End If
        TheVarAddress.NetConfig = nc
        MyBase.InitBase(TheParent, TheVarAddress)

        ' The display name ends with the address's friendly form, so D9050 nodes on different
        ' addresses get different names.
        Name = "Smart1 Wired D9050" & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' There is nothing to release on termination.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub
#End Region

End Class
