' Drives a wired SM1W device of model DM_D125, built on DeviceSM1WC825. Init sets the port speed
' and the device identity, CreateVars registers the variables, and ReadVar, WriteVar,
' ExecuteVarRead and ExecuteVarWrite turn requests into TaskSM1W tasks queued at high priority.
' When a task runs, NetRequest dispatches on its action and var ID to helpers that fill cmd.Args
' with a command and payload bytes, call DriverRequest, then decode the bytes left in
' cmd.RtnArgs(0). ReadDataloggerTemp downloads the datalogger in chunks, groups the samples into
' timed blocks and either hands them to the channel vars or writes them to the file set through
' SetLogVar.
Imports System.IO
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Nodes.Devices
Public Class DeviceSM1WD125
    Inherits DeviceSM1WC825

    'Comunicazione delle varie informazioni per il download del datalogger
    Protected _FirstDowload As Boolean = True
    ''' <summary>
    ''' Cleared by the first datalogger request NetRequest handles, together with storing that
    ''' request's channel in VarIDDL. Nothing in this class sets it back to True, so that first
    ''' channel stays the only one that starts a download for the life of the instance.
    ''' </summary>
    Protected _FirstTime As Boolean = True
    Protected VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE 'Usata per istanziare gli array per il download in modo indipendente dalle variabili scelte

    ''' <summary>
    ''' Target file for downloaded datalogger blocks, set only through SetLogVar("FileName"). While
    ''' it is empty, ReadDataloggerTemp hands each block straight to the channel vars. When it is
    ''' set, blocks are queued and written to the file once the device reports the end of its data.
    ''' </summary>
    Protected mFileName As String = ""
    ''' <summary>
    ''' Fixes model, type and origin first, then adjusts the port settings, writes the NetConfig
    ''' back into the address, and only then calls InitBase, so the base setup sees the adjusted
    ''' settings.
    ''' </summary>
    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As CALRAVEL.Vars.VarAddress)
        _deviceType = DEVICE_TYPE.DT_SELECTOR
        _deviceModel = DEVICE_MODEL_SM1W.DM_D125.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_D125
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        'Setup NetConfig
        Dim nc As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig

        ' Serial and virtual serial ports run at 4800 baud, 8 data bits, no parity and one stop
        ' bit. A modem connection uses 9600 baud with the same framing. Any other port type keeps
        ' its existing Settings string.
        If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_SERIAL Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_SERIAL_VIRTUAL Then
            nc.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_MODEM Then
            'configuro 9600 per la connessione
            nc.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
        End If

        TheVarAddress.NetConfig = nc
        MyBase.InitBase(TheParent, TheVarAddress)
        ' The friendly address is appended directly after the model text, with no separator
        ' between them.
        Name = "Smart1 Wired D125" & TheVarAddress.FullFriendlyAddress
    End Sub
    ''' <summary>
    ''' Callend by CreateTask method. Determinate wether two read are somehow linked and can be merged
    ''' Only two reads with same address (or two ciclyc) are to be merged
    ''' </summary>
    ''' <param name="task1">First task</param>
    ''' <param name="task2">Second task</param>
    ''' <returns></returns>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        ' Only cyclic reads, multiple or linked, can be merged. For example, a TA_READ_NOW task
        ' never links, even when both tasks address the same var.
        Select Case task1.Command.Action
            Case CALRAVEL.Tasks.TASK_ACTION.TA_READ_MULTIPLE_POLL_CYCLE, CALRAVEL.Tasks.TASK_ACTION.TA_READ_LINKED_POLL_CYCLE
                Select Case task2.Command.Action
                    Case CALRAVEL.Tasks.TASK_ACTION.TA_READ_LINKED_POLL_CYCLE, CALRAVEL.Tasks.TASK_ACTION.TA_READ_MULTIPLE_POLL_CYCLE
                        Dim var1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim var2 As VARS_SM1W = task2.Command.Var.Address.EnumID
                        If var1 = var2 Then
                            Return True
                        Else
                            ' Two different vars link only when both are datalogger channels.
                            ' CHANNEL1 with CHANNEL2 returns True, because one download fills both
                            ' of them. CHANNEL1 with VAR_ADDRESS falls through to False.
                            Select Case var1
                                Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                    Select Case var2
                                        Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                            Return True
                                    End Select
                            End Select
                        End If
                End Select
        End Select
        Return False
    End Function
    Protected Overrides Function ReadVar(var As CALRAVEL.Vars.Var, args As Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        ' Every listed var becomes a one-shot TA_READ_NOW task. The two datalogger channels become
        ' cyclic TA_READ_MULTIPLE_POLL_CYCLE tasks, which ReadTasksAreLinked can merge. Any other
        ' var ID throws instead of queuing a task.
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, _
                 VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO
                Dim nTask As New Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.TA_READ_NOW, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(nTask, ZabutLegacy.Calcara.TASK_PRIORITY.TP_HIGH)
            Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                Dim nTask As New Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.TA_READ_MULTIPLE_POLL_CYCLE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(nTask, ZabutLegacy.Calcara.TASK_PRIORITY.TP_HIGH)
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "ReadVar undefined Var")
        End Select
    End Function
    Protected Overrides Function WriteVar(var As CALRAVEL.Vars.Var, args As Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        'Attenzione, puo' capitare che il chiamante non richieda la scrittura di ogni parametro
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_DL_RESET_EEPROM, _
                 VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO
                Dim nTask As New Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.TA_WRITE_NOW, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(nTask, ZabutLegacy.Calcara.TASK_PRIORITY.TP_HIGH)
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "WriteVar - invalid variable")
        End Select
    End Function
    ''' <summary>
    ''' Empty override, so value-change notifications cause no device traffic.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(var As CALRAVEL.Vars.Var, reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub
    Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        '------------------------------------------------------------------------------
        'Gestione delle letture delle variabili 
        '------------------------------------------------------------------------------
        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command
        Select Case cmd.Action
            ' Each branch reads one value from the device through its helper, then publishes it
            ' with SetVarValueByNetRequestEx. The helpers overwrite cmd.Args before each request,
            ' so the task's original arguments are not available afterwards.
            Case CALRAVEL.Tasks.TASK_ACTION.TA_READ_NOW, CALRAVEL.Tasks.TASK_ACTION.TA_READ_SINGLE_POLL_CYCLE
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_MODEL
                        Dim temp As String = String.Empty
                        ReadModel(cmd, temp)
                        SetVarValueByNetRequestEx(cmd.Var, temp)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim temp As String = String.Empty
                        ReadFirmware(cmd, temp)
                        SetVarValueByNetRequestEx(cmd.Var, temp)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim temp As String = String.Empty
                        ReadSerialNumber(cmd, temp)
                        SetVarValueByNetRequestEx(cmd.Var, temp)
                    Case VARS_SM1W.VAR_REALTIME_PARAMS
                        ' While simulating, no request is sent and the var value is left
                        ' unchanged.
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            Dim temp As New RealTimePasticcone
                            ReadRealTimePasticcone(cmd, temp)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, temp)
                        End If
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            ' The var's current table is reused when it already holds a
                            ' PasticconeSetupTable. Otherwise a new one is created, so ReadTab
                            ' always gets a non-null table whose Mission list it replaces.
                            Dim tab As PasticconeSetupTable = TryCast(cmd.Var.Value, PasticconeSetupTable)
                            If tab Is Nothing Then
                                tab = New PasticconeSetupTable
                            End If
                            ReadTab(cmd, tab)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_TRIGGERTIME, tab)
                        End If
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        Dim setup As Integer = 0
                        ReadType(cmd, setup)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, setup)
                    Case VARS_SM1W.VAR_AVVIO
                        Dim trigger As Integer = 0
                        ReadAvvio(cmd, trigger)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, trigger)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim address As Integer = 0
                        ReadAddress(cmd, address)
                        SetVarValueByNetRequestEx(cmd.Var, address)
                    Case VARS_SM1W.VAR_ANALOG_INPUT
                        ' The value is the reply's bytes as the device sends them.
                        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, cmd.RtnArgs(0))
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim now As DateTime
                        ReadDLTime(cmd, now)
                        SetVarValueByNetRequestEx(cmd.Var, now)
                    Case Else
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "undefined Var")
                End Select
                '------------------------------------------------------------------------------
            Case CALRAVEL.Tasks.TASK_ACTION.TA_READ_MULTIPLE_POLL_CYCLE, CALRAVEL.Tasks.TASK_ACTION.TA_READ_LINKED_POLL_CYCLE
                Select Case cmd.Var.Address.EnumID
                    ' One EEPROM download supplies both channels. The first request records its
                    ' channel in VarIDDL. Later requests for the other channel return at once and
                    ' read nothing, which stops the same data from being downloaded twice.
                    Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                        'Vengono eseguite le read per temperatura e umidità (in realtà viene letto un solo blocco!) reading
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = cmd.Var.Address.EnumID
                        Else
                            If VarIDDL <> cmd.Var.Address.EnumID Then
                                Exit Sub
                            End If
                        End If
                        ReadDataloggerTemp(cmd)
                    Case Else
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "undefined Var")
                End Select
                '------------------------------------------------------------------------------
                'Gestione delle scritture delle variabili
                '------------------------------------------------------------------------------
            Case CALRAVEL.Tasks.TASK_ACTION.TA_WRITE_NOW
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' The serial number and setup writes send nothing while simulating. The
                        ' other write cases below have no such check.
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            Dim value As String = cmd.Args.Item(0).ToString
                            WriteSerialNumber(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, value)
                        End If
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            ' CInt throws when the first argument cannot be converted to an
                            ' integer. The same holds for the address, calibration and start-time
                            ' cases, and for CDate with the date.
                            Dim setup As Integer = CInt(cmd.Args.Item(0))
                            WriteType(cmd, setup)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, setup)
                        End If
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim cali As Integer = CInt(cmd.Args.Item(0))
                        SetCalibration(cmd, cali)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, cali)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim address As Integer = CInt(cmd.Args.Item(0))
                        WriteAddress(cmd, address)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, address)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim dltime As Date = CDate(cmd.Args.Item(0))
                        WriteDLTime(dltime, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, dltime)
                    Case VARS_SM1W.VAR_AVVIO
                        Dim time As Integer = CInt(cmd.Args.Item(0))
                        WriteAvvio(cmd, time)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, time)
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        ' TryCast yields Nothing when the argument is not a PasticconeSetupTable.
                        ' This case, like the EEPROM reset, publishes no new var value after the
                        ' write.
                        Dim table As PasticconeSetupTable = TryCast(cmd.Args.Item(0), PasticconeSetupTable)
                        WriteDLTriggerTime(table, cmd)
                    Case VARS_SM1W.VAR_DL_RESET_EEPROM
                        RestartEeprom(cmd)
                    Case Else
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_UNDEFINED_VAR_IN_REQUEST, "undefined Action")
        End Select
    End Sub
    ''' <summary>
    ''' The address is the first byte of the reply. Any further bytes are ignored.
    ''' </summary>
    Protected Sub ReadAddress(cmd As CALRAVEL.Tasks.TaskCommand, ByRef Address As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        Dim data As Byte() = cmd.RtnArgs.Item(0)
        Address = data(0)
    End Sub
    ''' <summary>
    ''' Sends the write command followed by one data byte. An Address outside 0 to 255 cannot fit in
    ''' that single byte.
    ''' </summary>
    Protected Sub WriteAddress(cmd As CALRAVEL.Tasks.TaskCommand, Address As Integer)
        Dim arg As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim dato(0) As Byte
        dato(0) = Address
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
            .Args.Add(dato)
            .DriverRequest(arg)
        End With
    End Sub
    ''' <summary>
    ''' The reply holds two 4-byte device floats: bytes 0 to 3 are the temperature and bytes 4 to 7
    ''' the humidity, each converted with PicFloattoPC. A reply shorter than 8 bytes makes the copy
    ''' loop throw IndexOutOfRangeException.
    ''' </summary>
    Protected Sub ReadRealTimePasticcone(cmd As CALRAVEL.Tasks.TaskCommand, ByRef rt As RealTimePasticcone)
        SimpleReadRequest(VARS_SM1W.VAR_REALTIME_PARAMS, cmd)
        Dim data As Byte() = cmd.RtnArgs.Item(0)
        Dim temp(3) As Byte
        Dim humid(3) As Byte
        For i As Integer = 0 To 3
            temp(i) = data(i)
            humid(i) = data(i + 4)
        Next
        With rt
            .Temperature = CommonSM1W.Value.PicFloattoPC(temp)
            .Humidity = CommonSM1W.Value.PicFloattoPC(humid)
        End With
    End Sub
    ''' <summary>
    ''' The setup value is the first reply byte, so it is always in the range 0 to 255.
    ''' </summary>
    Protected Sub ReadType(cmd As CALRAVEL.Tasks.TaskCommand, ByRef sp As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_SETUP_PARAMS, cmd)
        Dim data As Byte() = cmd.RtnArgs.Item(0)
        sp = data(0)
    End Sub
    ''' <summary>
    ''' Same framing as WriteAddress: the write command for VAR_SETUP_PARAMS, then one byte holding
    ''' setup.
    ''' </summary>
    Protected Sub WriteType(cmd As CALRAVEL.Tasks.TaskCommand, setup As Integer)
        Dim arg As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim dato(0) As Byte
        dato(0) = setup
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_SETUP_PARAMS))
            .Args.Add(dato)
            .DriverRequest(arg)
        End With
    End Sub
    ''' <summary>
    ''' Sends the calibration value as a single byte after the VAR_CALIBRATION_PARAMS write command.
    ''' There is no matching read helper.
    ''' </summary>
    Protected Sub SetCalibration(cmd As CALRAVEL.Tasks.TaskCommand, calibra As Integer)
        Dim arg As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim dato(0) As Byte
        dato(0) = calibra
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS))
            .Args.Add(dato)
            .DriverRequest(arg)
        End With
    End Sub
    ''' <summary>
    ''' TriggerTime is in minutes and is sent as an hours byte followed by a minutes byte. For
    ''' example, 135 becomes {2, 15}. CByte throws OverflowException once the hours pass 255, which
    ''' happens from 15360 minutes upward.
    ''' </summary>
    Protected Sub WriteAvvio(cmd As CALRAVEL.Tasks.TaskCommand, TriggerTime As Integer)
        Dim id As VARS_SM1W = VARS_SM1W.VAR_AVVIO
        Dim arg As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim data() As Byte = {0, TriggerTime Mod 60}
        data(0) = CByte(TriggerTime \ 60) 'in ore
        Dim sndcmd() As Byte = WriteCommands(VARS_SM1W.VAR_AVVIO)
        With cmd
            .Args.Clear()
            .Args.Add(sndcmd)
            .Args.Add(data)
            ' Unlike the other write helpers, this one first gives the command the ProtocolConfig
            ' of the VAR_AVVIO var before it calls the driver.
            .ProtocolConfig = _vars.ItemFromID(id).ProtocolConfig
            .DriverRequest(arg)
        End With
    End Sub
    ''' <summary>
    ''' Reverses the WriteAvvio encoding. For example, the reply bytes {2, 15} give 2 * 60 + 15 =
    ''' 135 minutes.
    ''' </summary>
    Protected Sub ReadAvvio(cmd As CALRAVEL.Tasks.TaskCommand, ByRef TriggerTime As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_AVVIO, cmd)
        Dim rcv As Byte() = cmd.RtnArgs(0)
        TriggerTime = (rcv(0) * 60) + rcv(1)
    End Sub
    ''' <summary>
    ''' Inner loop: each reply longer than 3 bytes is a data chunk, and the first chunk of a block
    ''' also carries the block header. Once a reply of 3 bytes or fewer arrives, the outer loop
    ''' looks at a one-byte status reply. 201 flushes the queued blocks to the file and resets the
    ''' EEPROM, 202 ends the download, and a 255 before the reset starts the download again. Any
    ''' other short reply also ends the loop.
    ''' </summary>
    Protected Sub ReadDataloggerTemp(cmd As CALRAVEL.Tasks.TaskCommand)
        Dim data As Byte() = Nothing
        'NELLA LETTURA DEL DATALOGGER VENGONO LETTI SOLO UNA VOLTA TALI COMANDI
        'Creo un array inizializzandolo col comando letto e aggiungendoci i dati 
        'catturati di volta in volta fino ad avere tutti i dati necessari,dopodichè
        'assegnerò assegnerò ai punti temperatura e umidità i dati letti e resetto les variabili
        'A duecorrispondenti andranno i dati relativi al datalogger
        Dim dati As New List(Of Byte)
        Dim index As Integer
        Dim Start As DateTime 'Time di partenza del DL scaricato.
        Dim EndOfStart As DateTime
        Dim SampleTime As Double 'In Minuti
        Dim num_of_channels As Byte
        Dim method As Byte
        Dim nCampioni As Byte
        Dim block_temperature As DeviceSM1WC309.DLBlockWithMission = Nothing
        Dim block_humidity As DeviceSM1WC309.DLBlockWithMission = Nothing
        Dim q1 As New Queue(Of DeviceSM1WC309.DLBlockWithMission)
        Dim q2 As New Queue(Of DeviceSM1WC309.DLBlockWithMission)
        Dim cont As Integer

        cmd.ToString()

        Dim GetStartTime As Boolean = True
        Dim FirstLetturaEeprom As Boolean = True
        Dim CloseFirstDL As Boolean = False
        ' Counts 255 replies over the whole call and is never reset. The 31st such reply throws,
        ' so no more than 30 of them are tolerated in total.
        Dim intCount As Integer = 0
        Dim exitloop As Boolean

        Do
            ' After the 201 case has set CloseFirstDL, no EEPROM read is made here. The inner loop
            ' then works on the reply that RestartEeprom put in data.
            If CloseFirstDL = False Then
                ReadEEPROM(cmd, FirstLetturaEeprom, data)
                ' WaitOne(0) only tests whether the cancel event is set and does not block. A
                ' cancel therefore takes effect only between device replies.
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_REQUEST_CANCELLED)
                End If
            End If
            'daca arrivano più di 3 byte devo ricostruire la string
            'Il datalogger deve essere sempre scritto nell'EEPROM Locale, al termine dobibbiamo leggerlo e cancellare quanto scarciato dal datalogger
            Do While data.Length > 3
                'controllo i cambiamenti 
                If GetStartTime Then
                    Dim temp As String
                    temp = Now.ToString("yy")
                    If data(2) = Now.Month Then
                        'mesi uguali o scrivo tutto l'anno corrente
                    ElseIf data(2) = 12 Then
                        'caso di gennaio 2010 letto di dicembre 2009
                        temp = Now.AddYears(-1).ToString("yy")
                    End If
                    ' The header carries no year, so the year is 2000 plus the two-digit year
                    ' of the PC clock. A December header read in another month takes the
                    ' previous year. Any other case takes the current year. Invalid header
                    ' fields, such as month 0 or hour 24, make New DateTime throw
                    ' ArgumentOutOfRangeException.
                    Start = New DateTime(CInt("20" & temp), data(2), data(1), data(3), data(4), data(5))
                    ' The sample period in minutes is data(6) plus 60 times data(7). For example,
                    ' bytes 30 and 1 give 90 minutes.
                    SampleTime = data(6) + (60 * data(7)) 'minuti!
                    ' nCampioni is the number of payload bytes in a block. index counts the bytes
                    ' collected so far, and the block is closed once index reaches nCampioni.
                    nCampioni = data(0)
                    ' The low nibble of data(8) is the channel count and the high nibble is the
                    ' method. For example, 0x21 gives 1 channel and method 2, where method 2 means
                    ' interleaved temperature and humidity.
                    num_of_channels = (data(8) Mod 16)
                    method = data(8) \ 16
                    'iniziallizzo offset a blocco vuoto
                    index = 0
                    GetStartTime = False

                    dati.Clear()
                    ' Copies the bytes from index 8 to the end into dati and counts them toward
                    ' index.
                    For i As Integer = 0 To data.Length - 8 - 1
                        dati.Add(data(i + 8))
                    Next
                    index += data.Length - 8
                Else
                    'non ci sono dati da togliere nei campioni successivi al primo definendo il canale 
                    dati.AddRange(data)
                    index += data.Length
                End If
                ' Once the block is complete, GetStartTime is set so that the next chunk is parsed
                ' as a new header. Each sample's timestamp is EndOfStart, which moves forward by
                ' SampleTime. With a 10:00 start and 90 minutes, the samples are stamped 10:00,
                ' 11:30, 13:00 and so on.
                If index >= nCampioni Then
                    'accodo dati in funzione dell'offset.
                    index = 0
                    GetStartTime = True
                    EndOfStart = Start
                    If method = 2 Then
                        ' In method 2, each 8-byte record is a temperature float followed by a
                        ' humidity float. For example, nCampioni = 16 gives cont = 8, so offsets 0
                        ' and 8 produce two pairs. When nCampioni is below 8, cont is negative,
                        ' the loop does not run and nothing is queued.
                        cont = nCampioni - 8
                        block_temperature = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)
                        block_humidity = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)

                        For offset As Integer = 0 To cont Step 8
                            Dim temp(3) As Byte
                            Dim humid(3) As Byte
                            'qui attenzione per fare le letture correggo per 
                            Dim i As Integer
                            For i = 0 To 3
                                temp(i) = dati(i + offset)
                                humid(i) = dati(i + offset + 4)
                            Next
                            Dim t As Single = CommonSM1W.Value.PicFloattoPC(temp)
                            Dim h As Single = CommonSM1W.Value.PicFloattoPC(humid)
                            block_temperature.Enqueue(New StruttureDati.Datalogger.DLEntry(EndOfStart, t))
                            block_humidity.Enqueue(New StruttureDati.Datalogger.DLEntry(EndOfStart, h))
                            EndOfStart = EndOfStart.AddMinutes(SampleTime)
                        Next
                        ' Without a file name, the blocks go directly to the two channel vars.
                        ' With one, they wait in q1 and q2 until the 201 status reply writes them
                        ' to the file.
                        If cont >= 0 Then

                            If mFileName = "" Then
                                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(block_temperature)
                                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(block_humidity)
                            Else
                                q1.Enqueue(block_temperature)
                                q2.Enqueue(block_humidity)
                            End If
                            block_temperature = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)
                            block_humidity = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)
                        End If

                    Else
                        ' For any method other than 2, each 4-byte record holds one temperature
                        ' float. For example, nCampioni = 16 gives cont = 12, so offsets 0, 4, 8
                        ' and 12 produce four samples, all stored only in the CHANNEL1 block.
                        cont = nCampioni - 4
                        block_temperature = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)
                        For offset As Integer = 0 To cont Step 4
                            Dim temp(3) As Byte
                            'qui attenzione per fare le letture correggo per 
                            For i As Integer = 0 To 3
                                temp(i) = dati(i + offset)
                            Next
                            Dim t As Single = CommonSM1W.Value.PicFloattoPC(temp)
                            block_temperature.Enqueue(New StruttureDati.Datalogger.DLEntry(EndOfStart, t))
                            EndOfStart = EndOfStart.AddMinutes(SampleTime)
                        Next

                        If cont >= 0 Then
                            If mFileName = "" Then
                                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(block_temperature)
                            Else
                                q1.Enqueue(block_temperature)
                            End If
                            block_temperature = New DeviceSM1WC309.DLBlockWithMission(Start, SampleTime, num_of_channels)
                        End If
                    End If
                End If
                ' Requests the next chunk. A reply of 3 bytes or fewer ends the inner loop.
                ReadEEPROM(cmd, False, data)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_REQUEST_CANCELLED)
                End If
            Loop

            exitloop = True
            ' exitloop was set to True just above, so a reply longer than one byte, or a single
            ' byte not handled here, ends the download.
            If data.Length = 1 Then
                Select Case data(0)
                    Case 201
                        'dati finiti nella eeprom'
                        If method = 2 Then
                            If q1.Count > 0 Then

                                ' Opening with append set to False replaces any previous contents
                                ' of the file. Each line holds the time, the temperature, the
                                ' humidity and the block's Mission, separated by the current
                                ' culture's list separator.
                                Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(mFileName, False)
                                'control the correspondence of time also 
                                While q1.Count > 0 Or q2.Count > 0
                                    block_temperature = q1.Dequeue
                                    block_humidity = q2.Dequeue
                                    While block_temperature.Count > 0 Or block_humidity.Count > 0
                                        Dim t As StruttureDati.Datalogger.DLEntry = block_temperature.Dequeue
                                        Dim h As StruttureDati.Datalogger.DLEntry = block_humidity.Dequeue
                                        sw.WriteLine(t.Time.ToString("dd/MM/yy HH:mm:ss") & My.Application.Culture.TextInfo.ListSeparator & t.Value.ToString & My.Application.Culture.TextInfo.ListSeparator & h.Value.ToString & My.Application.Culture.TextInfo.ListSeparator & block_temperature.Mission.ToString)
                                    End While
                                End While
                                sw.Close()
                                sw.Dispose()
                            End If
                        Else
                            If q1.Count > 0 Then
                                ' Single-channel form of the same file output: each line holds
                                ' time, temperature and Mission.
                                Dim sw As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(mFileName, False)
                                While q1.Count > 0
                                    block_temperature = q1.Dequeue
                                    While block_temperature.Count > 0
                                        Dim t As StruttureDati.Datalogger.DLEntry = block_temperature.Dequeue
                                        sw.WriteLine(t.Time.ToString("dd/MM/yy HH:mm:ss") & My.Application.Culture.TextInfo.ListSeparator & t.Value.ToString & My.Application.Culture.TextInfo.ListSeparator & block_temperature.Mission.ToString)
                                    End While
                                End While
                                sw.Close()
                                sw.Dispose()
                            End If
                        End If

                        ' Resets the device EEPROM after the flush and carries on with the reply
                        ' placed in data. The next pass then skips ReadEEPROM because CloseFirstDL
                        ' is True.
                        RestartEeprom(cmd, data)
                        exitloop = False
                        CloseFirstDL = True
                    Case 202
                        'fine di un ciclo di download
                        exitloop = True
                    Case 255
                        intCount += 1

                        If intCount > 30 Then
                            Throw New System.Exception("Too Many Polling Interrupts")
                        End If

                        ' A 255 after the EEPROM reset ends the download. A 255 before it throws
                        ' away all progress: the queues are cleared, the header is parsed again,
                        ' and after a 5 second pause the EEPROM is read from the start.
                        If CloseFirstDL Then
                            Dim varid As VARS_SM1W = VARS_SM1W.VAR_DL_CHANNEL1
                            Dim dlVar As CALRAVEL.Vars.Var = _vars.ItemFromID(varid)
                            exitloop = True
                        Else
                            FirstLetturaEeprom = True
                            GetStartTime = True
                            q1.Clear()
                            q2.Clear()
                            exitloop = False
                            System.Threading.Thread.Sleep(5000)
                        End If
                End Select
            End If


        Loop While exitloop = False

        ' Republishes the current values of the channel vars: one var for method 1 and two for
        ' method 2. For any other method value, no var is published.
        If method = 1 Then
            SetVarValuesDL(1)
        ElseIf method = 2 Then
            SetVarValuesDL(2)
        End If

        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_DEVICE_REQUEST_CANCELLED)
        End If
    End Sub
    ''' <summary>
    ''' Each mission item is encoded as 9 bytes: a 1-based index, day, month, hour, minute, then tc
    ''' and life as big-endian 16-bit values. For example, tc = 300 is sent as 1, 44. CByte throws
    ''' if tc or life is 65536 or more.
    ''' </summary>
    Protected Overloads Sub WriteDLTriggerTime(table As PasticconeSetupTable, cmd As CALRAVEL.Tasks.TaskCommand)
        Dim arg As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim cmdData() As Byte = WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)
        Dim tmp As New List(Of Byte)
        Dim num As Byte = 1
        For Each item As PasticconeTableItem In table.Mission
            tmp.Add(num)
            tmp.Add(item.day)
            tmp.Add(item.month)
            tmp.Add(item.hour)
            tmp.Add(item.min)
            tmp.Add(CByte(item.tc \ 256))
            tmp.Add(CByte(item.tc Mod 256))
            tmp.Add(CByte(item.life \ 256))
            tmp.Add(CByte(item.life Mod 256))
            num += 1
        Next
        With cmd
            .Args.Clear()
            .Args.Add(cmdData)
            .Args.Add(tmp.ToArray)
            .DriverRequest(arg)
        End With
    End Sub
    ''' <summary>
    ''' The reply starts with the item count in data(0). Item n reads day, month, hour, minute, tc
    ''' (high byte, low byte) and life (high byte, low byte) at offsets 9n+1 through 9n+8. Num is
    ''' set from the loop counter rather than from the reply. A reply shorter than the count implies
    ''' throws IndexOutOfRangeException.
    ''' </summary>
    Protected Sub ReadTab(cmd As CALRAVEL.Tasks.TaskCommand, ByRef st As PasticconeSetupTable)
        Dim cmdData() As Byte = ReadCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)
        cmd.Args.Clear()
        cmd.Args.Add(cmdData)
        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        Dim data As Byte() = cmd.RtnArgs.Item(0)
        st.Mission = New List(Of PasticconeTableItem)
        For num_dato As Integer = 0 To data(0) - 1
            Dim temp As New PasticconeTableItem
            temp.Num = CByte(num_dato) + 1
            temp.day = data(1 + (num_dato * 9))
            temp.month = data(2 + (num_dato * 9))
            temp.hour = data(3 + (num_dato * 9))
            temp.min = data(4 + (num_dato * 9))
            temp.tc = data(6 + (num_dato * 9)) + (data(5 + (num_dato * 9)) * 256)
            temp.life = data(8 + (num_dato * 9)) + (data(7 + (num_dato * 9)) * 256)
            st.Mission.Add(temp)
        Next
        ' The table trailer follows the last 9-byte item: mission number, state, then a big-endian
        ' 16-bit value. For example, 0x10 0x00 gives 4096, and NumberSamples = (1048576 − 4096) /
        ' 4 = 261120.
        Dim tmp As Integer = CInt(data(0) * 9) + 1
        st.NumberMission = CByte(data(tmp))
        st.State = CByte(data(tmp + 1))
        st.NumberSamples = ((1024 * 1024) - (data(tmp + 2) * 256 + data(tmp + 3))) / 4
    End Sub

    ''' <summary>
    ''' Looks up the vars with IDs 62 and up, one per channel, and passes each var's current Value
    ''' back through SetVarValueByNetRequestEx.
    ''' </summary>
    Private Sub SetVarValuesDL(Channels As Integer)
        For cont As Integer = 0 To Channels - 1
            Dim tmp As CALRAVEL.Vars.Var = _vars.ItemFromID(CShort(cont + 62))
            SetVarValueByNetRequestEx(tmp, tmp.Value)
        Next
    End Sub

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            ' Loads the window type by name from the library file and calls its Init with this
            ' device as both the second and third arguments.
            Dim W As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC309")
            W.Init("", Me, Me)
            Return W
        End Get
    End Property

    ''' <summary>
    ''' Names other than the three handled here return Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WD125"
            Case "AddressDriver"
                Return MyBase.Address
            Case "FileName"
                Return mFileName
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Only "FileName" is stored. A Nothing Value throws NullReferenceException at ToString.
    ''' Setting an empty string switches downloads back to delivering blocks directly to the channel
    ''' vars.
    ''' </summary>
    Public Overrides Sub SetLogVar(Name As String, Value As Object)
        If Name = "FileName" Then
            mFileName = Value.ToString

        End If

    End Sub

    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        ' Any failure, including an unknown var name, returns Nothing. The datalogger channels and
        ' the write-only vars are not in the list, so they also return Nothing.
        Try
            Dim var As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
            Select Case var.Address.EnumID
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, _
                     VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, _
                     VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO
                    Select Case PropName
                        Case "VarMon"
                            Return CShort(var.VarMon)
                        Case "Value"
                            ' These two values are objects rather than plain values, so they are
                            ' turned into a byte array with BinSerializeEx. ExecuteVarWrite
                            ' reverses this with BytesToObject for the trigger table.
                            If var.Address.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME Or var.Address.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS Then
                                Return BinSerializeEx.ObjectToBytes(var.Value)
                            Else
                                Return var.Value
                            End If
                        Case "PolledValueAcquired"
                            Return var.PolledValueAcquired
                        Case "Interval"
                            Return var.Interval
                        Case "ValueIsValid"
                            Return var.ValueIsValid
                        Case Else
                            Return Nothing
                    End Select
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' Empty override, so property writes are ignored.
    ''' </summary>
    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
    End Sub
    Public Overrides Function ExecuteVarRead(VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
        ' Only CHANNEL1 among the datalogger channels can be read here. Its read goes through
        ' ReadVar as a cyclic task that also fills CHANNEL2. Unlisted vars return Nothing without
        ' starting a task.
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, _
                 VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_AVVIO
                Return var.Read(New Collections.ArrayList)
        End Select
        Return Nothing
    End Function
    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_DL_RESET_EEPROM, _
                 VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO
                Dim args As New ArrayList
                ' For the trigger table, Value must be the byte array produced by GetVarProp. Any
                ' other type makes CType throw InvalidCastException.
                If var.Address.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME Then
                    args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    args.Add(Value)
                End If
                Return var.Write(args)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Every var takes its settings from the driver's DefaultShortOperation config. DTR and RTS are
    ''' turned on in the port settings before any var is created.
    ''' </summary>
    Protected Overrides Sub CreateVars(TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim VC As New CALRAVEL.Vars.VarConfig
        With Parent.Parent.Driver
            Dim pco As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultShortOperation
            Dim pcl As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultLongOperation

            Dim na As CALRAVEL.Nodes.Drivers.NetConfig
            'ora che ho un protocolconfig standard posso fare le mie regolazioni
            'pco
            '--------------------
            na = TheVarAddress.NetConfig
            na.Port.DTREnabled = True
            na.Port.RTSEnabled = True
            TheVarAddress.NetConfig = na
            'Vars  gestite dal driver generico
            If Not TheVarAddress.NetConfig.Simulating Then
                ' The same TheVarAddress is pointed at each var's ID and EnumID just before each
                ' Add call. VarConfig keeps its most recent value, so setting DataloggerSupported
                ' to True further down affects only the two channel vars added after it.
                Dim newVar As CALRAVEL.Vars.Var
                VC.DataloggerSupported = False
                TheVarAddress.VarConfig = VC
                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(pco)

                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                ' These behaviour flags are set var by var: VAR_FIRMWARE_VERSION,
                ' VAR_REALTIME_PARAMS and VAR_ANALOG_INPUT get none, and only setup and
                ' calibration also poll after a write.
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(pco)
                TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(pco)
                TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_AFTER_WRITE Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_AFTER_WRITE)
                TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_DL_RESET_EEPROM.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_DL_RESET_EEPROM
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)

                'Vars gestite dalla DL
                VC.DataloggerSupported = True
                TheVarAddress.VarConfig = VC
                TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                ' The channel vars accept only cyclic requests. This matches ReadVar, which
                ' creates only TA_READ_MULTIPLE_POLL_CYCLE tasks for them.
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_ACCEPT_ONLY_CICLIC Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
                TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(pco)
                CType(newVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_ACCEPT_ONLY_CICLIC Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)

                ' Returns here so that the simulated vars below are created only when Simulating
                ' is True.
                Exit Sub
            End If

            VC.DataloggerSupported = False
            TheVarAddress.VarConfig = VC
            'Variabili con valore "conosciuto" 
            Dim simVar As CALRAVEL.Simulate.Vars.SimVarAnalog
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            simVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            CType(simVar, CALRAVEL.Vars.Var).ProtocolConfig.GetValuesFrom(pco)
            _vars.Add(CType(simVar, CALRAVEL.Vars.Var))
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            simVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            CType(simVar, CALRAVEL.Vars.Var).ProtocolConfig.GetValuesFrom(pco)
            _vars.Add(CType(simVar, CALRAVEL.Vars.Var))
            TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
            simVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            CType(simVar, CALRAVEL.Vars.Var).ProtocolConfig.GetValuesFrom(pco)
            _vars.Add(CType(simVar, CALRAVEL.Vars.Var))
            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            simVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            CType(simVar, CALRAVEL.Vars.Var).ProtocolConfig.GetValuesFrom(pco)
            _vars.Add(CType(simVar, CALRAVEL.Vars.Var))
            ' simVar at this point is the calibration var, so these behaviour flags apply only to
            ' it.
            CType(simVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_POLL_BEFORE_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_AUTOREAD_CHECK_POLL_ACQUISITION)
        End With
    End Sub

End Class
