Imports ZabutLegacy
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Colombella
Imports ZabutLegacy.Adranon

Imports System
Imports System.Data
Imports System.Collections
Imports System.Collections.Generic
Imports System.Threading
Imports System.IO.Ports

Imports StruttureDati
Imports StruttureDati.Datalogger

Imports CALRAVEL
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Collections
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Devices.Collections
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Frames
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Events
Imports CALRAVEL.Globals
Imports TaskCommand = CALRAVEL.Tasks.TaskCommand
Imports Task = CALRAVEL.Tasks.Task

Public Class DeviceSM1WEASYLINK
    Inherits DeviceSM1W

    ''' <summary>
    ''' _FirstDowload makes ReadDataloggerTemp skip its first download for channel variables other
    ''' than VAR_DL_CHANNEL4 and only republish two channels; ReadVar and ExecuteVarRead clear it
    ''' when a download is explicitly requested. _FirstTime lets NetRequest latch, on the first
    ''' datalogger request, which channel ID drives later downloads.
    ''' </summary>
    Protected _FirstDowload As Boolean = True, _FirstTime As Boolean = True
    ''' <summary>
    ''' VarIDDL holds the channel ID latched through _FirstTime; datalogger requests for any other
    ''' ID then return at once, so a single variable triggers the download that fills all channels.
    ''' ReadDataloggerTemp hands its blocks straight to the variables only while mFileName is empty.
    ''' GetLogVar reports mFromFile under "FromFile".
    ''' </summary>
    Protected VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE, mFromFile As Boolean = False, mFileName As String = ""
    ''' <summary>
    ''' Filled from the simulation settings file in CreateVars when the port is simulating.
    ''' </summary>
    Protected SerialNumber As String = "", Trigger As Double = 0

    ''' <summary>
    ''' Milliseconds that ReadDataloggerTemp sleeps (20 s) after a polling interrupt arrives while
    ''' data is awaited, before it asks for the header again.
    ''' </summary>
    Protected Const WAITING_TIME As Integer = 20000
    ''' <summary>
    ''' Number of consecutive connection reports that may omit this device before SetDeviceConnected
    ''' marks it absent. With 2, a match sets mConnDelay to 0, the next two misses raise it to 1 and
    ''' then 2 while the device stays connected, and the third miss finds 2 &gt;= 2 and reports it
    ''' disconnected.
    ''' </summary>
    Protected Const CONNECTED_DELAY As Integer = 2
    ''' <summary>
    ''' Starting at CONNECTED_DELAY rather than 0 means a device that has never been matched is
    ''' reported absent on its very first miss.
    ''' </summary>
    Protected mConnDelay As Integer = CONNECTED_DELAY
    ''' <summary>
    ''' Last connection state decided by SetDeviceConnected. NetRequest uses it to skip time,
    ''' status, gateway and datalogger reads while _ConnVar is in VARMON_RESET, and
    ''' GetDeviceConnected returns it.
    ''' </summary>
    Protected mDeviceConnected As Boolean = False
    Protected mDeviceConnectedTimeStamp As Date = Now
    ''' <summary>
    ''' Address of the device that last passed a connection table to its siblings. While it holds
    ''' another device's address, VAR_DEVICE_CONNECTED requests on this device skip the table read,
    ''' so only one device polls the table.
    ''' </summary>
    Protected mDeviceConnectedFirstReadAddress As String = ""

    ''' <summary>
    ''' The VAR_DEVICE_CONNECTED variable, stored by CreateVars. Its VarMon value decides whether
    ''' connection gating applies in NetRequest.
    ''' </summary>
    Protected _ConnVar As Var
    ''' <summary>
    ''' Last realtime block decoded from a status frame in NetRequest. It stays Nothing until the
    ''' first such read, and in that case MissionInProgress and MissionToDownload both answer False.
    ''' </summary>
    Protected _status As RealTimeEL
    ''' <summary>
    ''' VarRealTime latches the first variable other than VAR_REALTIME_PARAMS that asks for realtime
    ''' data; -1 means none yet. VersionOld records which layout the device answered with: 132- or
    ''' 72-byte replies set it, 170- or 110-byte replies clear it, and WritePrinterdata picks its
    ''' frame size from it.
    ''' </summary>
    Protected VarRealTime As Integer = -1, VersionOld As Boolean = False
    ''' <summary>
    ''' When set, ReadDataLogger starts a new mission after a download if the device reports state
    ''' 0. Init loads it from the settings, and SetLogVar changes it and stores it back.
    ''' </summary>
    Protected _AutomaticMission As Boolean = False

    ''' <summary>
    ''' Samples held by one flash page. ReadDataLogger divides the flash sample count by this value
    ''' to find how many pages to read.
    ''' </summary>
    Protected Const PAGE_SAMPLES As Integer = 12
    ''' <summary>
    ''' Bytes per sample in a page reply. DecodeSamples reads sample i starting at i * 20, so a full
    ''' page of 12 samples covers 240 bytes.
    ''' </summary>
    Protected Const SAMPLE_SIZE As Integer = 20
    ''' <summary>
    ''' Page number that ReadFlashPage sends to fetch the RAM samples instead of a flash page; it
    ''' goes out as the two bytes 16 and 0.
    ''' </summary>
    Protected Const RAM_PAGE As UShort = 4096US


    ''' <summary>
    ''' Reports whether two read tasks belong together. Both must be realtime reads or both
    ''' datalogger reads; a realtime read is never linked to a datalogger read. Equal variable IDs
    ''' are always linked. Otherwise two realtime reads are linked when both IDs fall in one group:
    ''' current, lux and channels 1, 2 and 5 to 10, which NetRequest fills from one status frame;
    ''' analog input, device connected and gateway address; or status and realtime params. Channels
    ''' 3 and 4 link only to themselves.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As Task, task2 As Task) As Boolean

        Select Case task1.Command.Action

            Case TASK_ACTION.READ_VAR, TASK_ACTION.READ_VAR_NET_REQUEST_ONLY
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ_VAR, TASK_ACTION.READ_VAR_NET_REQUEST_ONLY
                        Dim id1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim id2 As VARS_SM1W = task2.Command.Var.Address.EnumID

                        If id1 = id2 Then
                            Return True
                        Else
                            Select Case id1
                                Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7,
                                    VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX
                                    Select Case id2
                                        Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7,
                                    VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX
                                            Return True
                                    End Select
                                Case VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_DEVICE_CONNECTED, VARS_SM1W.VAR_GATEWAY_ADDRESS
                                    Select Case id2
                                        Case VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_DEVICE_CONNECTED, VARS_SM1W.VAR_GATEWAY_ADDRESS
                                            Return True
                                    End Select
                                Case VARS_SM1W.VAR_STATUS, VARS_SM1W.VAR_REALTIME_PARAMS
                                    Select Case id2
                                        Case VARS_SM1W.VAR_STATUS, VARS_SM1W.VAR_REALTIME_PARAMS
                                            Return True
                                    End Select
                            End Select
                        End If
                End Select
            ' Downloads follow the same rule, but only the channel, current and lux group counts
            ' here; any other pair of different IDs is not linked.
            Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.READ_DATALOGGER_NET_REQUEST_ONLY
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.READ_DATALOGGER_NET_REQUEST_ONLY
                        Dim id1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim id2 As VARS_SM1W = task2.Command.Var.Address.EnumID

                        If id1 = id2 Then
                            Return True
                        Else
                            Select Case id1
                                Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7,
                                    VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX
                                    Select Case id2
                                        Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7,
                                    VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX
                                            Return True
                                    End Select
                            End Select
                        End If
                End Select
        End Select

        Return False

    End Function

    ''' <summary>
    ''' Turns a read of a supported variable into a normal-priority TaskSM1W, queues it through
    ''' TaskAdd and returns the async handle. The action chosen decides which NetRequest branch runs
    ''' later: READ_VAR for realtime values, READ_DATALOGGER for downloads. Any ID not listed, such
    ''' as VAR_MODEL or VAR_GATEWAY_ADDRESS, throws CALRAVELException with invalid parameters.
    ''' </summary>
    Protected Overrides Function ReadVar(theVar As Var, args As ArrayList) As TaskAsyncResult

        Select Case theVar.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_PACCHETTI_RICEVUTI,
                 VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_FIXED_MODE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_REALTIME_PARAMS,
                 VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_MISSION_PROPERTIES,
                 VARS_SM1W.VAR_DEVICE_CONNECTED, VARS_SM1W.VAR_STATUS

                Dim theTask As New Tasks.TaskSM1W(TASK_ACTION.READ_VAR, _parent.Parent.Driver, Me, theVar, args)
                Return MyBase.TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)
            ' For these channels the first argument chooses the action. True asks for a download
            ' and also clears _FirstDowload; a missing, False or unconvertible argument asks for
            ' the realtime value. ExecuteVarRead passes an empty list, so its requests always take
            ' the realtime read here.
            Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL3,
                 VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7, VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10

                Dim firstRound As Boolean = False
                If Not args Is Nothing AndAlso args.Count > 0 Then
                    Try
                        ' If CBool cannot convert the first argument, the exception is swallowed
                        ' and the argument counts as False.
                        If CBool(args(0)) Then firstRound = True
                    Catch ex As Exception
                    End Try
                End If

                Dim theTask As Tasks.TaskSM1W
                If firstRound Then
                    _FirstDowload = False
                    theTask = New Tasks.TaskSM1W(TASK_ACTION.READ_DATALOGGER, _parent.Parent.Driver, Me, theVar, args)
                Else
                    theTask = New Tasks.TaskSM1W(TASK_ACTION.READ_VAR, _parent.Parent.Driver, Me, theVar, args)
                End If

                Return MyBase.TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            ' VAR_DL_CHANNEL4 is always queued as a download, whatever args holds.
            Case VARS_SM1W.VAR_DL_CHANNEL4
                Dim theTask = New Tasks.TaskSM1W(TASK_ACTION.READ_DATALOGGER, _parent.Parent.Driver, Me, theVar, args)

                Return MyBase.TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"ReadVar undefined Var"})

        End Select

    End Function

    ''' <summary>
    ''' Queues a normal-priority WRITE_VAR task for the listed variables. The value to write travels
    ''' in args, and NetRequest reads it back from Args(0). Any other ID throws before anything is
    ''' queued.
    ''' </summary>
    Protected Overrides Function WriteVar(theVar As Var, args As ArrayList) As TaskAsyncResult

        Select Case theVar.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_IS_FIRST_TIME, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_FIXED_MODE,
                 VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS, VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_AVVIO,
                 VARS_SM1W.VAR_MISSION_PROPERTIES, VARS_SM1W.VAR_SENSOR_TYPE

                Dim theTask As New Tasks.TaskSM1W(TASK_ACTION.WRITE_VAR, _parent.Parent.Driver, Me, theVar, args)
                Return MyBase.TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"WriteVar - invalid variable"}) 'solleva l'eccezione perchè la variabile che si vuole scrivere non è nella lista

        End Select

    End Function

    Protected Overrides Sub VarIsChanged(theVar As Var, reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Carries out a queued task. The action selects realtime reads, datalogger downloads or
    ''' writes, and the variable's EnumID selects the helper that talks to the device. Each branch
    ''' fills a local from the reply and publishes it with SetVarValueByNetRequestEx, sometimes
    ''' under a different ID than the one requested. Unknown actions or IDs throw CALRAVELException.
    ''' Exceptions from the helpers propagate unless the branch catches them.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As TaskCommandEventArgs)

        Dim cmd As TaskCommand = args.Command
        Select Case cmd.Action

            Case TASK_ACTION.READ_VAR, TASK_ACTION.READ_VAR_NET_REQUEST_ONLY 'azioni per rendere le variabili
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_MODEL
                        Dim myID As String = String.Empty
                        ReadModel(cmd, myID)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myID)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim myFirmware As String = String.Empty
                        ReadFirmware(cmd, myFirmware)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myFirmware)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim mySerial As String = String.Empty
                        ReadSerialNumber(cmd, mySerial)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, mySerial)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim myAddr As Integer = 0
                        ReadAddr(cmd, myAddr)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myAddr)
                    Case VARS_SM1W.VAR_DL_TIME
                        ' When the connection variable is in VARMON_RESET and the device is marked
                        ' absent, the device is not queried and the PC clock is published as the
                        ' logger time instead.
                        Dim doIt As Boolean = False
                        If _ConnVar.VarMon = VAR_MON.VARMON_RESET Then
                            If mDeviceConnected Then doIt = True
                        Else
                            doIt = True
                        End If

                        If doIt = True Then
                            Dim myDate As Date
                            ReadDLTime(cmd, myDate)
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, myDate)
                        Else
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, Now)
                        End If
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim myVal As Double
                        ReadDLTriggerTime(cmd, myVal)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myVal)
                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim myCh As Integer = 0
                        ReadSchannel(cmd, myCh)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myCh)
                    Case VARS_SM1W.VAR_PACCHETTI_RICEVUTI
                        Dim myCh As Integer = 0
                        ReadSignal(cmd, myCh)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, myCh)
                    Case VARS_SM1W.VAR_MISSION_PROPERTIES
                        ' The variable's current object is reused when it has the right type;
                        ' otherwise a new one is started. ReadMissionProprieties then overwrites
                        ' all seven of its fields from the reply before it is published.
                        Dim Mp As ELMissionProprities = TryCast(cmd.Var.Value, ELMissionProprities)
                        If Mp Is Nothing Then Mp = New ELMissionProprities()
                        ReadMissionProprieties(cmd, Mp)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_PROPERTIES, Mp)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' Printer data is reused the same way. If the reply length matches neither
                        ' known layout, ReadPrinterdata leaves the object as it was, and that
                        ' object is what gets published.
                        Dim Pr As ELPrinter = TryCast(cmd.Var.Value, ELPrinter)
                        If Pr Is Nothing Then Pr = New ELPrinter()

                        ReadPrinterdata(cmd, Pr)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, Pr)
                    Case VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_DEVICE_CONNECTED
                        ' VAR_ANALOG_INPUT always reads the table. VAR_DEVICE_CONNECTED reads it
                        ' only while no device has passed a table on yet, or when this device did
                        ' so last. Otherwise the request ends with no device exchange and nothing
                        ' is published.
                        If cmd.Var.Address.EnumID <> VARS_SM1W.VAR_DEVICE_CONNECTED OrElse
                            mDeviceConnectedFirstReadAddress = "" OrElse
                            mDeviceConnectedFirstReadAddress = MyBase.Address Then
                            Dim myVal() As Byte = TryCast(cmd.Var.Value, Byte())

                            If myVal Is Nothing Then
                                myVal = New List(Of Byte)().ToArray()
                            End If
                            ' A failed table read is swallowed. myVal then keeps what it held
                            ' before, either the variable's previous table or the empty array, and
                            ' the pass to the siblings below runs on that.
                            Try
                                ReadTab(cmd, myVal)
                            Catch ex As Exception

                            End Try

                            If Not myVal Is Nothing AndAlso myVal.Length > 0 Then


                                ' Each table byte is the address of a device seen as connected.
                                ' Every sibling in the parent collection gets the matching byte as
                                ' text, or "-1" when its address is missing. Example: with table
                                ' {3, 7}, the sibling "7" receives "7" and marks itself connected,
                                ' while sibling "5" receives "-1" and counts a miss. This device's
                                ' address is passed along so each sibling records who read the
                                ' table.
                                For Each node As Device In MyBase.Parent
                                    Dim conn As Integer = -1
                                    For myContI = 0 To myVal.Length - 1
                                        If node.Address = myVal(myContI).ToString() Then
                                            conn = myVal(myContI)
                                            Exit For
                                        End If
                                    Next
                                    node.SetDeviceConnected(conn.ToString(), MyBase.Address)
                                Next
                            Else
                                ' If the table is missing or empty, every sibling counts a miss.
                                For Each node As Device In MyBase.Parent
                                    node.SetDeviceConnected("-1", MyBase.Address)
                                Next
                            End If

                            ' ReadTab leaves myVal as Nothing when the reply itself is Nothing; an
                            ' empty array is published in that case.
                            If myVal Is Nothing Then
                                myVal = New List(Of Byte)().ToArray
                            End If

                            ' The table is published under VAR_ANALOG_INPUT even when
                            ' VAR_DEVICE_CONNECTED was requested. The connection flag itself is
                            ' published by SetDeviceConnected on each node it reaches.
                            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, myVal)
                            Exit Sub
                        End If

                    Case VARS_SM1W.VAR_FIXED_MODE
                        Dim mode As Boolean = False
                        ReadFixedMode(cmd, mode)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, mode)
                    Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL3,
                         VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7, VARS_SM1W.VAR_DL_CHANNEL8,
                         VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_STATUS

                        ' In simulation the whole realtime branch is skipped and no value is
                        ' published.
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            ' One variable is elected to drive realtime polling: the first ID
                            ' other than VAR_REALTIME_PARAMS to arrive. Later requests for other
                            ' IDs return without a device exchange, because the status read done
                            ' for the elected ID publishes all of them. Example: VAR_DL_CHANNEL1
                            ' arrives first and is latched; a later VAR_LUX request exits at once,
                            ' while VAR_REALTIME_PARAMS requests still read.
                            If VarRealTime = -1 Then
                                If cmd.Var.Address.EnumID <> VARS_SM1W.VAR_REALTIME_PARAMS Then VarRealTime = cmd.Var.Address.EnumID
                            ElseIf VarRealTime <> cmd.Var.Address.EnumID And cmd.Var.Address.EnumID <> VARS_SM1W.VAR_REALTIME_PARAMS Then
                                Exit Sub 'a causa dei parametri che sono immessi come variabili ma non sono realtime
                            End If

                            Dim myRt As RealTimeEL = TryCast(cmd.Var.Value, RealTimeEL)
                            If myRt Is Nothing Then myRt = New RealTimeEL()

                            ' Only VAR_STATUS is subject to connection gating. When gated off it
                            ' does nothing at all, so the previously published status stays.
                            Dim doIt As Boolean = False
                            If cmd.Var.Address.EnumID = VARS_SM1W.VAR_STATUS Then
                                If _ConnVar.VarMon = VAR_MON.VARMON_RESET Then
                                    If mDeviceConnected Then doIt = True
                                Else
                                    doIt = True
                                End If
                            Else
                                doIt = True
                            End If

                            If doIt = True Then
                                ' If the status read fails on a VAR_STATUS request, the state of
                                ' the last decoded block is republished and the request ends. For
                                ' every other ID a failed read propagates.
                                If cmd.Var.Address.EnumID = VARS_SM1W.VAR_STATUS Then
                                    Try
                                        ReadStatus(cmd, myRt)
                                    Catch ex As Exception
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_STATUS, _status.State)
                                        Exit Sub
                                    End Try
                                Else
                                    ReadStatus(cmd, myRt)
                                End If

                                ' _status is replaced before anything is published, so
                                ' MissionInProgress and MissionToDownload see the new counts and
                                ' state.
                                _status = myRt

                                ' The whole block and its state byte are always published,
                                ' whichever ID was requested.
                                MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, myRt)
                                MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_STATUS, myRt.State)
                                ' Only a channel, lux or current request also spreads the last
                                ' sample over the channel variables. A non-EST sample goes to
                                ' channel 1 (Data0), channel 2 (Data1), channel 3 (the mission
                                ' state), lux (Data2) and current (battery level). An EST sample's
                                ' six values go to channels 5 to 10 in order.
                                If cmd.Var.Address.EnumID <> VARS_SM1W.VAR_REALTIME_PARAMS And cmd.Var.Address.EnumID <> VARS_SM1W.VAR_STATUS Then
                                    If myRt.LastSample.SensorType <> SENSOR_TYPE.ST_EST Then

                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL1, myRt.LastSample.Data0)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL2, myRt.LastSample.Data1)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL3, myRt.State)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_LUX, myRt.LastSample.Data2)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CURRENT, myRt.LastSample.BattLevel)
                                    Else

                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL5, myRt.LastSample.Data0)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL6, myRt.LastSample.Data1)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL7, myRt.LastSample.Data2)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL8, myRt.LastSample.Data3)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL9, myRt.LastSample.Data4)
                                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_CHANNEL10, myRt.LastSample.Data5)

                                    End If
                                End If
                            End If
                        End If
                    ' Publishes the number that follows "COM" in the parent address, or 0 when
                    ' gating applies. The device is not queried either way.
                    Case VARS_SM1W.VAR_GATEWAY_ADDRESS
                        Dim doIt As Boolean = False
                        If _ConnVar.VarMon = VAR_MON.VARMON_RESET Then
                            If mDeviceConnected Then doIt = True
                        Else
                            doIt = True
                        End If

                        If doIt = True Then
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, GetNodeAddress())
                        Else
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, 0)
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"undefined Var"}) 'produce eccezioni sulle variabili non definite

                End Select
            ' Handles download requests for any channel, current or lux ID. When gating applies,
            ' the requested variable is set to 0 and nothing is downloaded.
            Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.READ_DATALOGGER_NET_REQUEST_ONLY 'azioni per scaricare il datalogger 
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4,
                         VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7, VARS_SM1W.VAR_DL_CHANNEL8,
                         VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10, VARS_SM1W.VAR_LUX

                        Dim doIt As Boolean = False
                        If _ConnVar.VarMon = VAR_MON.VARMON_RESET Then
                            If mDeviceConnected Then doIt = True
                        Else
                            doIt = True
                        End If

                        If doIt = True Then
                            ' The first download request latches its ID in VarIDDL. Later requests
                            ' for a different ID return at once, so only one variable drives
                            ' ReadDataLogger, which fills all channels itself.
                            If _FirstTime Then
                                _FirstTime = False
                                VarIDDL = cmd.Var.Address.EnumID
                            Else
                                If VarIDDL <> cmd.Var.Address.EnumID Then Exit Sub
                            End If

                            ReadDataLogger(cmd)

                        Else
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, 0)

                        End If
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"undefined Var"}) 'produce eccezioni sulle variabili non definite
                End Select

            ' Each write takes its value from Args(0) and sends it. The same value is then
            ' published as the variable's new value, but only if sending did not throw.
            Case TASK_ACTION.WRITE_VAR
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_SERIAL_NUMBER 'scritture delle variabili
                        ' In simulation a serial number write is dropped without sending or
                        ' publishing.
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            Dim mySerial As String = CType(cmd, TaskCommand).Args(0).ToString
                            WriteSerialNumber(cmd, mySerial)
                            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, mySerial)
                        End If
                    Case VARS_SM1W.VAR_ADDRESS
                        ' Args(0) is converted implicitly. A value that cannot become an Integer
                        ' throws InvalidCastException before anything is sent.
                        Dim myAddr As Integer = CType(cmd, TaskCommand).Args(0)
                        WriteAddr(cmd, myAddr)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, myAddr)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim theDate As Date = CType(cmd, TaskCommand).Args(0)
                        WriteDLTime(theDate, cmd)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, theDate)
                    Case VARS_SM1W.VAR_AVVIO
                        ' TriggerTime must be read from Args(0) before any helper runs, because
                        ' EraseFlash and WriteAvvio clear and refill cmd.Args.
                        Dim TriggerTime As Byte = CType(cmd, TaskCommand).Args(0)

                        ' A fresh status decides the start sequence. In state 0, RAM and flash are
                        ' erased only when they hold samples, and the clock is set to PC time
                        ' before the start command. In any other state the start command is sent
                        ' directly. Both the start byte and the published VAR_AVVIO value come
                        ' from Args(0).
                        Dim _val As New RealTimeEL()
                        ReadStatus(cmd, _val)
                        If _val.State = 0 Then 'allora posso effettuare una nuova missione 
                            If _val.RamSamples > 0 Then
                                EraseRam(cmd)
                            End If

                            If _val.FlashSamples > 0 Then
                                EraseFlash(cmd)
                            End If
                            WriteDLTime(Now, cmd)
                        End If
                        WriteAvvio(cmd, TriggerTime)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, TriggerTime)
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim theVal As Double = CType(cmd, TaskCommand).Args(0)
                        WriteDLTriggerTime(theVal, cmd)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, theVal)
                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim control As Integer = CType(cmd, TaskCommand).Args(0)
                        WriteSchannel(cmd, control)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SCHANNEL, control)
                    Case VARS_SM1W.VAR_CHANNELS
                        Dim channel As Integer = CType(cmd, TaskCommand).Args(0)
                        Writechannel(cmd, channel)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CHANNELS, channel)
                    Case VARS_SM1W.VAR_IS_FIRST_TIME
                        Dim avvio As Boolean = CType(cmd, TaskCommand).Args(0)
                        WriteFirst(cmd, avvio)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_IS_FIRST_TIME, avvio)
                    Case VARS_SM1W.VAR_MISSION_PROPERTIES
                        ' A value that is not mission properties, including Nothing, is replaced
                        ' by a default object, and that default is what gets written to the
                        ' device.
                        Dim Mp As ELMissionProprities = TryCast(CType(cmd, TaskCommand).Args(0), ELMissionProprities)
                        If Mp Is Nothing Then Mp = New ELMissionProprities()
                        WriteMissionProprieties(cmd, Mp)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_PROPERTIES, Mp)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim Pr As ELPrinter = TryCast(CType(cmd, TaskCommand).Args(0), ELPrinter)
                        If Pr Is Nothing Then Pr = New ELPrinter()
                        WritePrinterdata(cmd, Pr)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, Pr)
                    Case VARS_SM1W.VAR_LUX
                        Dim offSet As Integer = CType(cmd, TaskCommand).Args(0)
                        WriteOffSet(cmd, offSet)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_LUX, offSet)
                    Case VARS_SM1W.VAR_FIXED_MODE
                        Dim fixed As Boolean = CType(cmd, TaskCommand).Args(0)
                        WriteFixedMode(cmd, fixed)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_FIXED_MODE, fixed)
                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        Dim SensorType As Byte = CType(cmd, TaskCommand).Args(0)
                        WriteSensorType(cmd, SensorType)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SENSOR_TYPE, SensorType)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim calibration As Integer = CType(cmd, TaskCommand).Args(0)
                        WriteCalibr(cmd, calibration)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, calibration)
                    Case VARS_SM1W.VAR_INPUTBIT_1
                        ' Args(0) must be a Byte array of at least two bytes; WriteEst sends only
                        ' the first two.
                        Dim EST() As Byte = CType(cmd, TaskCommand).Args(0)
                        WriteEst(cmd, EST)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_1, EST)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"Net Request undefined Var"}) 'produce eccezioni sulle variabili non definite
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_PARAMETERS, {"undefined Action"}) 'produce eccezioni sulle azioni non definite
        End Select

    End Sub


    ''' <summary>
    ''' Downloads a datalogger in a framed exchange. Each pass asks for a header, then keeps reading
    ''' frames and acknowledges each with a running counter, until a short frame says the data
    ''' ended, the clock was synchronised or the device interrupted for polling. A header carries
    ''' the start time, the sample interval, the channel kind and the data length. Data bytes
    ''' collect in Block until that length is reached; the block is then split into 4-byte floats,
    ''' timed from the start at the interval, and queued on the variables with IDs 62 and 63. A
    ''' cancelled command throws OPERATION_ABORTED after each read.
    ''' </summary>
    Protected Overridable Sub ReadDataloggerTemp(cmd As TaskCommand)

        Dim Buffer() As Byte = Nothing
        Dim Block(245) As Byte
        Dim currStart As Date
        Dim triggerTime As Double
        Dim Ch0, Ch1 As Byte
        Dim LineCounter As Byte
        Dim DLChStorage_temp As DLBlock = Nothing, DLChStorage_hum As DLBlock = Nothing 'conterrà il datalogger scomposto
        Dim queueTemp As New Queue(Of DLBlock), queueHum As New Queue(Of DLBlock)
        Dim theEnd As Integer
        Dim reqHead As Boolean = True 'se è una richiesta di header è true allora fa false con un byte broadcast, se è un frame acknowledgment da false allora senza mandare niente legge i (dati) e lo mette nell'area disponibile
        Dim reqAck As Boolean = True 'serve a sapere se deve scrivere l'ack come risposta
        Dim reqInterr As Boolean = False 'serve a capire se viene inviato un ack come risposta all' interruzione
        Dim expAck As Byte = 0 'serve a sapere se l'acknowledgment inviato è quello giusto
        Dim interruzioni As Integer = 0
        Dim fine As Boolean

        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_DL_CHANNEL4
                'a questo punto non viene fatto niente
            Case Else 'se la variabile invocata è una normale variabile faccio solo il DL
                ' Except for VAR_DL_CHANNEL4, the first call only republishes two channels and
                ' returns; downloading starts on the next call.
                If _FirstDowload = True Then
                    _FirstDowload = False
                    SetVarValuesDL(2) 'questa istruzione fa si che venga fatta partire la prima volta una lettura del datalogger
                    Exit Sub
                End If
        End Select

        Dim s_log As String = ""
        Do
            ' After an end-of-data frame, Buffer is handed to the clock write and reqInterr is
            ' set, so the next pass inspects Buffer as it stands instead of reading again.
            If reqInterr = False Then
                If Log = True Then
                    s_log = "Easylink comando read "
                    If reqHead = True Then
                        s_log = s_log + "VAR_DL_EEPROM"
                    Else
                        s_log = s_log + "VAR_DL_EEPROM_ACK"
                    End If
                    s_log = s_log + vbNewLine
                    ' Log lines go to a text file in the assembly's folder, named after the parent
                    ' address with "à" replaced by "_" and ":" by "-".
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                End If
                ' reqHead is True here on every pass, so this read always asks for a header.
                ' expAck is 0 at this point on the first pass and after an interrupt.
                ReadEEPROM(cmd, reqHead, expAck, Buffer)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_ABORTED)
                End If

            End If

            ' Frames longer than three bytes carry data. A one-byte frame is a control code
            ' handled after this loop, and a frame of zero, two or three bytes ends the download.
            While Buffer.Length > 3
                'aggiunge i byte letti al datalogger
                If reqAck = True Then 'se è un frame di header
                    ' reqAck True means this frame is a header. A header needs at least nine bytes
                    ' and must carry no more data than Block can hold.
                    If Buffer.Length < 9 OrElse Buffer.Length - 9 > Block.Length Then
                        Throw New Exception("Invalid Datalogger Frame")
                    End If
                    currStart = Now
                    Dim YY As String = currStart.ToString("yy")
                    ' The frame carries no year, so the year is taken from the PC clock. A
                    ' December frame read in another month is dated last year.
                    If Buffer(1) <> CByte(Now.Month) Then 'controllo per eventuale connessione durante il cambio mese
                        If Buffer(1) = 12 Then
                            YY = Now.AddYears(-1).ToString("yy")
                        End If
                    End If
                    ' Header layout: [0] day, [1] month, [2] hour, [3] minute, [4] second.
                    currStart = New Date(CInt("20" & YY), Buffer(1), Buffer(0), Buffer(2), Buffer(3), Buffer(4))
                    ' [5] holds minutes and [6] hours of the sample interval, converted here to
                    ' seconds. [5]=5 and [6]=0 give 300 s; [5]=0 and [6]=1 give 3600 s. An
                    ' interval of 0 becomes 30 s.
                    triggerTime = Buffer(5) * 60 + Buffer(6) * 3600
                    If triggerTime = 0 Then triggerTime = 30

                    ' [7] selects the block layout, with 1 meaning temperature and humidity pairs.
                    ' [8] is the number of data bytes to collect across this header and the frames
                    ' that follow it.
                    Ch0 = Buffer(7) 'channel_type
                    Ch1 = Buffer(8) 'DataBytes
                    If Ch1 > Block.Length Then
                        Throw New Exception("Invalid Datalogger Frame")
                    End If

                    If Log = True Then
                        s_log = "Easylink ricevuto header"
                        s_log = s_log + " startLoggingTime=" + currStart.ToString("dd/MM/yy HH:mm:ss")
                        s_log = s_log + " triggerTime=" + triggerTime.ToString
                        s_log = s_log + " sensor_type=" + Ch0.ToString
                        s_log = s_log + " DataBytes=" + Ch1.ToString
                        s_log = s_log + vbNewLine
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                    End If

                    reqAck = False
                    LineCounter = 0
                    ' The data bytes after the header begin the block; LineCounter tracks how many
                    ' bytes are already in.
                    For i = 0 To Buffer.Length - 9 - 1 'prendo i bytes
                        Block(i) = Buffer(9 + i)
                    Next

                    LineCounter += Buffer.Length - 9

                    ' Every data frame received raises the acknowledgement counter that the next
                    ' ReadEEPROM receives.
                    expAck = expAck + 1
                Else
                    ' A continuation frame is appended at LineCounter, and refused if it would
                    ' overrun Block.
                    If CInt(LineCounter) + Buffer.Length > Block.Length Then
                        Throw New Exception("Invalid Datalogger Frame")
                    End If
                    For i = 0 To Buffer.Length - 1 'prendo i bytes
                        Block(i + LineCounter) = Buffer(i)
                    Next
                    LineCounter += Buffer.Length
                    expAck = expAck + 1
                End If

                If Log = True Then
                    s_log = s_log + "Easylink DataBytes=" + Ch1.ToString + " BufferCounter=" + LineCounter.ToString
                    s_log = s_log + vbNewLine
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                End If

                ' Once the block is complete, the state returns to expecting a header with counter
                ' 0, and the data is decoded. Decoding stops at Ch1, so any bytes beyond it in the
                ' last frame are not used.
                If LineCounter >= Ch1 Then 'se legge un header scompone anche il frame
                    LineCounter = 0 'resetto il contatore che indica in quale punto del buffer sono arrivato a scrivere i dati
                    reqAck = True 'setto la prossima richiesta come richiesta per leggere l'header
                    expAck = 0 'resetto il contatore delle ack perchè è stata ripristinata la richiesta dell'header
                    Dim tamp As Date = currStart

                    ' Channel type 1: every 8 bytes hold two floats, temperature then humidity.
                    ' theEnd = Ch1 - 8 is the offset of the last pair. With Ch1 = 24 the offsets
                    ' are 0, 8 and 16, giving three pairs timed at start, start + T and start +
                    ' 2T. If Ch1 is below 8, theEnd is negative, the loop is skipped and nothing
                    ' is queued.
                    If Ch0 = 1 Then
                        theEnd = Ch1 - 8
                        DLChStorage_temp = New DLBlock(currStart, triggerTime)
                        DLChStorage_hum = New DLBlock(currStart, triggerTime)
                        If Log = True Then
                            s_log = "Easylink ricevuti dati "
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                        For j As Integer = 0 To theEnd Step 8

                            Dim array_temp(3) As Byte
                            Dim array_hum(3) As Byte

                            For i = 0 To 3
                                array_temp(i) = Block(j + i)
                                array_hum(i) = Block(j + i + 4)
                            Next

                            Dim valueTemp As Single = BitConverter.ToSingle(array_temp, 0)
                            Dim valueHum As Single = BitConverter.ToSingle(array_hum, 0)
                            If Log = True Then
                                s_log = " Temp=" + valueTemp.ToString("0.00")
                                s_log = s_log + " Hum=" + valueHum.ToString("0.00")
                                LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                            End If

                            DLChStorage_temp.Enqueue(New DLEntry(tamp, valueTemp))
                            DLChStorage_hum.Enqueue(New DLEntry(tamp, valueHum))
                            tamp = tamp.AddSeconds(triggerTime)

                        Next
                        If Log = True Then
                            s_log = vbNewLine
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                        If theEnd >= 0 Then
                            If mFileName = "" Then
                                ' Blocks go to the variables with IDs 62 and 63 when no file name
                                ' is set; otherwise they are kept in the local queues.
                                CType(_vars.ItemFromID(62), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_temp)
                                CType(_vars.ItemFromID(63), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_hum)
                            Else
                                queueTemp.Enqueue(DLChStorage_temp)
                                queueHum.Enqueue(DLChStorage_hum)
                            End If


                            ' Fresh blocks replace the ones just handed over, so later decoding
                            ' never adds to a block already queued.
                            DLChStorage_temp = New DLBlock(currStart, triggerTime)
                            DLChStorage_hum = New DLBlock(currStart, triggerTime)
                        End If

                    Else
                        ' Any other type holds one float every 4 bytes. With Ch1 = 12, the offsets
                        ' 0, 4 and 8 give three values. Only the variable with ID 62 receives
                        ' them.
                        theEnd = Ch1 - 4
                        DLChStorage_temp = New DLBlock(currStart, triggerTime)
                        If Log = True Then
                            s_log = "Easylink ricevuti dati "
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                        For j As Integer = 0 To theEnd Step 4

                            Dim array_temp(3) As Byte

                            For i = 0 To 3
                                array_temp(i) = Block(j + i)
                            Next

                            Dim value As Single = BitConverter.ToSingle(array_temp, 0)

                            If Log = True Then
                                s_log = " Temp=" + value.ToString("0.00")
                                LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                            End If
                            DLChStorage_temp.Enqueue(New DLEntry(tamp, value))
                            tamp = tamp.AddSeconds(triggerTime)

                        Next
                        If Log = True Then
                            s_log = vbNewLine
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                        If theEnd >= 0 Then
                            If mFileName = "" Then CType(_vars.ItemFromID(62), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_temp) Else queueTemp.Enqueue(DLChStorage_temp)

                            DLChStorage_temp = New DLBlock(currStart, triggerTime)
                        End If

                    End If
                End If

                If Log = True Then
                    s_log = "Easylink comando read VAR_DL_EEPROM_ACK"
                    s_log = s_log + vbNewLine
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                End If
                ' Requests the next frame and acknowledges with expAck; cancellation is checked
                ' after every read.
                ReadEEPROM(cmd, False, expAck, Buffer)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_ABORTED)
                End If
            End While

            'in questo punto si può verificare la fine dei dati o l'interruzione per il polling o un arrivo di sincronizzazione
            fine = True
            ' Single-byte control codes: 201 ends the data, 202 confirms the clock sync, and 255
            ' is a polling interrupt. Any other single byte leaves fine True and ends the loop.
            If Buffer.Length = 1 Then 'interruzione o fine dati
                Select Case Buffer(0)
                    Case 201 'fine dati

                        If Log = True Then
                            s_log = "Easylink ricevuto dati terminati"
                            s_log = s_log + vbNewLine
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If

                        ' Except for VAR_DL_CHANNEL4, the end of data is followed by writing the
                        ' PC time to the logger. The loop then runs again on whatever Buffer holds
                        ' after that write, and a 202 there ends it.
                        If cmd.Var.Address.EnumID <> VARS_SM1W.VAR_DL_CHANNEL4 Then

                            If Log = True Then
                                s_log = "Easylink comando write VAR_DL_TIME"
                                s_log = s_log + vbNewLine
                                LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                            End If

                            WriteDLTime(System.DateTime.Now, cmd, Buffer) 'tutte le condizioni sono verificate allora scrive il tempo sul datalogger
                            fine = False
                            reqInterr = True
                        End If
                    Case 202
                        If Log = True Then
                            s_log = "Easylink ricevuto sincronizzazione avvenuta"
                            s_log = s_log + vbNewLine
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                    Case 255 'se è arrivata un'interruzione
                        If Log = True Then
                            s_log = "Easylink ricevuta interruzione per polling"
                            s_log = s_log + vbNewLine
                            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                        End If
                        'ferma l'esecuzione per raggiungimento del numero massimo delle interruzioni
                        interruzioni = interruzioni + 1
                        ' More than 30 interrupts in one download throws, so a device that keeps
                        ' interrupting cannot hold the task without end.
                        If interruzioni > 30 Then
                            Throw New Exception("Too Many Polling Interrupts")
                        End If

                        ' An interrupt while data is awaited restarts from the header with a zero
                        ' counter, after waiting WAITING_TIME. An interrupt after the clock write
                        ' instead leaves fine True and ends the loop.
                        If reqInterr = False Then 'se riceve un'interruzione mentre legge l'header
                            reqHead = True
                            fine = False
                            reqAck = True
                            expAck = 0
                            System.Threading.Thread.Sleep(WAITING_TIME)
                        End If
                End Select
            End If

        Loop While Not fine


        ' Republishes the channels. Channel type 3 counts as one channel; every other type,
        ' including the 0 left when no header arrived, counts as two.
        Select Case Ch0
            Case 1, 2
                SetVarValuesDL(2)
            Case 3
                SetVarValuesDL(1)
            Case Else
                SetVarValuesDL(2)
        End Select

        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_OPERATION_ABORTED)
        End If

    End Sub
    ''' <summary>
    ''' Downloads the stored samples. It reads the status to learn how many samples are in flash and
    ''' in RAM, drains flash page by page when it holds any, and otherwise drains the RAM page.
    ''' Decoded samples are queued on the channel variables through EnqueueSamples, and what was
    ''' read is then erased. When nothing is stored, it only republishes the channels for the
    ''' reported sensor type. RAM is read only on a call that finds flash empty. Finally, with
    ''' automatic missions enabled and the device in state 0, a new mission is started.
    ''' </summary>
    Protected Overridable Sub ReadDataLogger(cmd As TaskCommand)

        'leggo lo status
        Dim _val As New RealTimeEL()
        Dim s_log As String = ""
        If Log = True Then
            s_log = "Easylink comando read status"
            s_log = s_log + vbNewLine
            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
        End If

        ReadStatus(cmd, _val)

        If Log = True Then
            s_log = "Ram samples: " & _val.RamSamples & ", Flash samples: " & _val.FlashSamples
            s_log = s_log + vbNewLine
            LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
        End If

        'vedo se ho campioni in ram o flash
        If _val.RamSamples > 0 Or _val.FlashSamples > 0 Then
            Dim LastPageRead As UShort = 0

            'se ho campioni in flash
            If _val.FlashSamples > 0 Then

                'calcolo le pagine da leggere
                Dim Pages As Integer = _val.FlashSamples \ PAGE_SAMPLES
                ' Pages ends up as the index of the last page to read, and ReminderSamples as the
                ' number of samples on that page. Example: 30 samples give pages 0 and 1 full and
                ' page 2 with 6. With 24 samples, 24 \ 12 = 2 with remainder 0, which is corrected
                ' to a last page of 1 holding 12.
                Dim ReminderSamples As Integer = _val.FlashSamples Mod PAGE_SAMPLES
                If ReminderSamples = 0 Then
                    ReminderSamples = PAGE_SAMPLES
                    Pages -= 1
                End If

                'leggo dalla tabella Params l'ultima pagina di flash letta
                '(nel caso si ripassi su questo device e le pagine di flash non fossero state ancora cancellate)
                LastPageRead = _parent.Parent.Settings.GetVal(Address, "LastPage", 0)

                'controllo che LastPageRead sia <= Pages
                If LastPageRead > Pages Then
                    ' The page index saved in the parent's settings lets an interrupted download
                    ' resume. An index beyond the last page is reset to 0, both here and in the
                    ' settings.
                    LastPageRead = 0

                    _parent.Parent.Settings.SetVal(Address, "LastPage", 0)
                End If

                If Log = True Then
                    s_log = "Ultima pagina letta: " & LastPageRead & ", pagine da leggere: " & Pages
                    s_log = s_log + vbNewLine
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                End If

                'Leggo tutte le pagine di flash
                While LastPageRead <= Pages

                    'se non è un dispositivo online esco
                    If Not _parent.Parent.Online Then Exit Sub

                    If Log = True Then
                        s_log = "Lettura flash pagina " & LastPageRead
                        s_log = s_log + vbNewLine
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s_log)
                    End If

                    'Leggo la pagina
                    Dim Resp() As Byte = Nothing
                    ' Each page is read by its index. If the reply is Nothing, decoding is skipped
                    ' but the index still advances, so that page is not retried. Going offline
                    ' ends the call without erasing, and the saved index lets the next call
                    ' resume.
                    ReadFlashPage(cmd, LastPageRead, Resp)

                    'se ho ricevuto qualcosa
                    If Not Resp Is Nothing Then

                        'decodifico i campioni
                        Dim ReadSamples As Integer = 0
                        ' Only the last page holds ReminderSamples; every earlier page is full.
                        If LastPageRead = Pages Then
                            ReadSamples = ReminderSamples
                        Else
                            ReadSamples = PAGE_SAMPLES
                        End If
                        ' DecodeSamples can return fewer samples than requested when some of them
                        ' fail to decode.
                        Dim LstSmpls As List(Of SamplePacket) = DecodeSamples(Resp, ReadSamples)

                        'li metto in coda nelle variabili
                        EnqueueSamples(LstSmpls, _val.TriggerTimeSec)
                    End If

                    'incremento contatore pagine
                    LastPageRead += 1

                    'nella tabella Params incremento il numero di pagine lette
                    _parent.Parent.Settings.SetVal(Address, "LastPage", LastPageRead)

                    'se non è un dispositivo online esco
                    If Not _parent.Parent.Online Then Exit Sub


                    ' Right after the increment, once the index has reached Pages, the status is
                    ' read again so that samples logged during the download extend the loop.
                    ' Example: with Pages = 2, the index becomes 2 after page 1 and the status is
                    ' re-read. With counts unchanged, page 2 is read, the index becomes 3, and the
                    ' loop ends after one more unchanged status.
                    If LastPageRead >= Pages Then

                        'rileggo lo status per controllare se è finita la missione
                        'e se sono stati aggiunti nuovi campioni
                        Dim tmpSmpls As UShort = _val.FlashSamples
                        _val = New RealTimeEL()
                        ReadStatus(cmd, _val)

                        ' When the flash count has changed, the page count is recomputed the same
                        ' way. If it shrank below the current index, the index is pulled back to
                        ' the new last page, so that page is read again.
                        If tmpSmpls <> _val.FlashSamples Then

                            'ricalcolo le pagine da leggere
                            Pages = _val.FlashSamples \ PAGE_SAMPLES
                            ReminderSamples = _val.FlashSamples Mod PAGE_SAMPLES
                            If ReminderSamples = 0 Then
                                ReminderSamples = PAGE_SAMPLES
                                Pages -= 1
                            End If

                            'controllo che LastPageRead sia <= Pages
                            If LastPageRead > Pages Then
                                LastPageRead = Pages

                                _parent.Parent.Settings.SetVal(Address, "LastPage", LastPageRead)
                            End If
                        End If
                    End If
                End While
                ' With flash fully read, the saved index is reset and the flash erased, so the
                ' next download starts from page 0 of fresh data.
                _parent.Parent.Settings.SetVal(Address, "LastPage", 0)
                EraseFlash(cmd)

            ElseIf _val.RamSamples > 0 Then

                'Leggere sempre 1 pagina
                Dim n As Integer = 0
                ' RAM is a single page read repeatedly. Each pass decodes the whole page from its
                ' first sample, for the current RAM count, and then re-reads the status; the loop
                ' repeats only while the count keeps growing. Example: 5 samples are decoded, the
                ' status then reports 7, so a second pass decodes all 7, and a stable count ends
                ' the loop.
                While _val.RamSamples > n
                    Dim Resp() As Byte = Nothing
                    ReadFlashPage(cmd, RAM_PAGE, Resp)
                    'se ho ricevuto qualcosa
                    If Not Resp Is Nothing Then

                        'decodifico i campioni
                        Dim LstSmpls As List(Of SamplePacket) = DecodeSamples(Resp, _val.RamSamples)

                        'li metto in coda e nelle variabili
                        EnqueueSamples(LstSmpls, _val.TriggerTimeSec)
                    End If

                    'rileggo lo status per controllare se sono stati aggiunti nuovi campioni
                    n = _val.RamSamples
                    _val = New RealTimeEL()
                    ReadStatus(cmd, _val)
                End While

                'EraseRam
                EraseRam(cmd)

                'aggiorno ora
                If (_val.LastSample.TimeStamp < Now.AddMinutes(-5)) Or
                    (_val.LastSample.TimeStamp > Now.AddMinutes(5)) Then

                    ' After RAM is erased, the logger clock is rewritten only when its last
                    ' sample's timestamp is more than 5 minutes before or after the PC clock.
                    WriteDLTime(Now, cmd)
                End If
            End If

        Else

            'se non ho campioni nella pagina di Ram
            Select Case _val.SensorType
                ' With nothing stored, the channels are republished with their current values: six
                ' for EST, one for PT100 and two otherwise.
                Case SENSOR_TYPE.ST_EST
                    SetVarValuesDL(6)
                Case SENSOR_TYPE.ST_URT, SENSOR_TYPE.ST_DS18
                    SetVarValuesDL(2)
                Case SENSOR_TYPE.ST_PT100
                    SetVarValuesDL(1)
                Case Else
                    SetVarValuesDL(2)
            End Select
        End If

        ' The automatic restart uses the status read last. RAM and flash are erased when that
        ' status reports samples; then the clock is set and the mission started with byte 1, which
        ' is also published as VAR_AVVIO.
        If _AutomaticMission = True And _val.State = 0 Then

            If _val.RamSamples > 0 Then
                EraseRam(cmd)
            End If

            If _val.FlashSamples > 0 Then
                EraseFlash(cmd)
            End If

            'scrive la data ed avvia la missione
            WriteDLTime(Now, cmd)
            WriteAvvio(cmd, 1)
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, 1)
        End If

    End Sub

    ''' <summary>
    ''' Splits a page reply into Samples records of SAMPLE_SIZE bytes each, with sample i starting
    ''' at i * 20. Bytes 0 to 5 hold the year after 2000, month, day, hour, minute and second; byte
    ''' 6 holds the sensor type and byte 7 the battery level. The remaining twelve bytes depend on
    ''' the type. A sample whose bytes run past the reply or form an invalid date is dropped by the
    ''' catch, so the list can be shorter than Samples but stays in page order.
    ''' </summary>
    Protected Function DecodeSamples(ByVal b() As Byte, ByVal Samples As Integer) As List(Of SamplePacket)
        Dim LstSmpls As New List(Of SamplePacket)

        'scompattamento dati
        For i As Integer = 0 To Samples - 1
            Try
                Dim Smp As New SamplePacket

                Dim ArrUShrt(6) As UShort

                'TimeStamp
                Smp.TimeStamp = New Date(2000 + b(0 + i * SAMPLE_SIZE), b(1 + i * SAMPLE_SIZE), b(2 + i * SAMPLE_SIZE), b(3 + i * SAMPLE_SIZE), b(4 + i * SAMPLE_SIZE), b(5 + i * SAMPLE_SIZE))

                'SensorType
                Dim sensorType As Byte = b(6 + i * SAMPLE_SIZE)
                ' For non-EST sensors, bytes 8–11 and 12–15 are floats read with BitConverter in
                ' the host's byte order. Bytes 16–17 are a count, low byte first; byte 18 is a
                ' second battery level and byte 19 an error code. An EST sensor instead fills
                ' bytes 8–19 with six 16-bit values.
                Smp.SensorType = sensorType

                'BatteryLevel
                Smp.BattLevel = b(7 + i * SAMPLE_SIZE)

                'Se non è collegato un EST scompatto singolo
                If Smp.SensorType <> SENSOR_TYPE.ST_EST Then

                    'Temperatura (indice 0)
                    Smp.Data0 = BitConverter.ToSingle(b, 8 + i * SAMPLE_SIZE)

                    'Umidità (indice 1)
                    Smp.Data1 = BitConverter.ToSingle(b, 12 + i * SAMPLE_SIZE)

                    'Contatore impulsi u1 (pioggia o vento)
                    Smp.Data2 = b(16 + i * SAMPLE_SIZE) + (b(17 + i * SAMPLE_SIZE) * 256)
                    'convertire in precipitazione
                    Smp.Data2 = Smp.Data2 * 0.0030518
                    ' The count is scaled by 0.0030518 and capped at 100. Raw 1000 gives 3.0518;
                    ' raw 40000 gives 122.07, which is stored as 100.
                    If Smp.Data2 > 100 Then Smp.Data2 = 100

                    'Livello batteria secondario (byte 18)
                    Smp.Data3 = b(18 + i * SAMPLE_SIZE)

                    'Errore (byte 19)
                    Smp.Error = b(19 + i * SAMPLE_SIZE)

                Else
                    'Se invece è collegato un EST
                    Dim j As Integer = 0
                    ' Reads six UInt16 values at offsets 8, 10, and so on up to 18, while j runs
                    ' from 0 to 5.
                    Do
                        ArrUShrt(j) = BitConverter.ToUInt16(b, 8 + j * 2 + i * SAMPLE_SIZE)
                        j += 1
                    Loop Until j > 5

                    ' EST values are stored in tenths: raw 253 becomes 25.3 after the divisions
                    ' below.
                    Smp.Data0 = ArrUShrt(0)
                    Smp.Data1 = ArrUShrt(1)
                    Smp.Data2 = ArrUShrt(2)
                    Smp.Data3 = ArrUShrt(3)
                    Smp.Data4 = ArrUShrt(4)
                    Smp.Data5 = ArrUShrt(5)

                    'divido i valori per 10
                    Smp.Data0 = Smp.Data0 / 10
                    Smp.Data1 = Smp.Data1 / 10
                    Smp.Data2 = Smp.Data2 / 10
                    Smp.Data3 = Smp.Data3 / 10
                    Smp.Data4 = Smp.Data4 / 10
                    Smp.Data5 = Smp.Data5 / 10
                End If

                'Aggiungo Smp alla lista
                LstSmpls.Add(Smp)
            Catch ex As Exception

            End Try
        Next

        'return della lista dei campioni decodificati
        Return LstSmpls
    End Function

    ''' <summary>
    ''' Groups decoded samples into one block per channel. Every block starts at the first sample's
    ''' timestamp with triggerTime as its interval, while each entry keeps its own sample timestamp.
    ''' EST samples fill six blocks. URT and DS18 samples fill temperature, humidity, battery and
    ''' the count value; other types fill all of these except humidity. Which blocks reach the
    ''' variables, and how many channels are then republished, is decided by the first sample's
    ''' sensor type alone. An empty list does nothing.
    ''' </summary>
    Protected Sub EnqueueSamples(ByVal s As List(Of SamplePacket), ByVal triggerTime As UInt32)
        If s.Count > 0 Then
            'recupero data e ora del primo campione
            Dim currStart As Date = s(0).TimeStamp

            Dim DLChStorage_temp As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_hum As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_Rain As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_Lux As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_SHT11 As New DLBlock(currStart, triggerTime)

            'EST
            Dim DLChStorage_EST_temp As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_EST_tempGa1 As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_EST_tempGa2 As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_EST_tempGa3 As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_EST_tempGa4 As New DLBlock(currStart, triggerTime)
            Dim DLChStorage_EST_tempGa5 As New DLBlock(currStart, triggerTime)

            For Each Smp As SamplePacket In s
                'Accodo le Variabili
                If Smp.SensorType = SENSOR_TYPE.ST_EST Then 'se il sensore è EST
                    DLChStorage_EST_temp.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data0))
                    DLChStorage_EST_tempGa1.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data1))
                    DLChStorage_EST_tempGa2.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data2))
                    DLChStorage_EST_tempGa3.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data3))
                    DLChStorage_EST_tempGa4.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data4))
                    DLChStorage_EST_tempGa5.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data5))
                Else

                    If (Smp.SensorType = SENSOR_TYPE.ST_URT) Or (Smp.SensorType = SENSOR_TYPE.ST_DS18) Then
                        DLChStorage_temp.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data0))
                        DLChStorage_hum.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data1))
                        DLChStorage_SHT11.Enqueue(New DLEntry(Smp.TimeStamp, Smp.BattLevel))
                        DLChStorage_Lux.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data2))
                    Else
                        DLChStorage_temp.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data0))
                        DLChStorage_SHT11.Enqueue(New DLEntry(Smp.TimeStamp, Smp.BattLevel))
                        DLChStorage_Lux.Enqueue(New DLEntry(Smp.TimeStamp, Smp.Data2))
                    End If

                End If
            Next

            'Setto il valore alle variabili associate
            If s(0).SensorType = SENSOR_TYPE.ST_EST Then
                ' EST blocks go to channels 5 to 10. Otherwise temperature goes to channel 1,
                ' battery to VAR_CURRENT and the count value to VAR_LUX, with humidity on channel
                ' 2 only for URT and DS18.
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL5), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_temp)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL6), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_tempGa1)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL7), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_tempGa2)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL8), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_tempGa3)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL9), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_tempGa4)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL10), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_EST_tempGa5)
            Else
                CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_temp)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_CURRENT), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_SHT11)
                CType(_vars.ItemFromID(VARS_SM1W.VAR_LUX), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_Lux)

                If (s(0).SensorType = SENSOR_TYPE.ST_URT) Or (s(0).SensorType = SENSOR_TYPE.ST_DS18) Then
                    CType(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2), Internal.iVarToDriver).EnqueueDataLoggerBlock(DLChStorage_hum)
                End If
            End If


            ' Republishes as many leading channels as the sensor provides, matching the no-samples
            ' case in ReadDataLogger.
            Select Case s(0).SensorType
                Case SENSOR_TYPE.ST_EST 'nel caso ci sia un EST collegato
                    SetVarValuesDL(6)
                Case SENSOR_TYPE.ST_URT, SENSOR_TYPE.ST_DS18
                    SetVarValuesDL(2)
                Case SENSOR_TYPE.ST_PT100
                    SetVarValuesDL(1)
                Case Else
                    SetVarValuesDL(2)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Erasing RAM is a plain request with no data. It runs after the RAM page has been decoded and
    ''' before a new mission is started.
    ''' </summary>
    Protected Sub EraseRam(ByVal cmd As TaskCommand)
        SimpleReadRequest(VARS_SM1W.VAR_ERASE_RAM, cmd)
    End Sub

    ''' <summary>
    ''' The flash erase is built by hand instead of through SimpleReadRequest, so the read timeout
    ''' can be raised to 10 s first. The raised value is left on cmd's ProtocolConfig afterwards.
    ''' </summary>
    Protected Sub EraseFlash(ByVal cmd As TaskCommand)
        'devo cambiare i parametri di EraseFlash perchè impiega più tempo del solito
        cmd.Args.Clear()
        cmd.Args.Add(ReadCommands(VARS_SM1W.VAR_ERASE_FLASH))
        cmd.ProtocolConfig.Timeouts.ReadTimeoutMsecs = 10000 '10 sec
        cmd.DriverRequest(New TaskCommandEventArgs(cmd))
    End Sub

    ''' <summary>
    ''' Forces every datalogger-related variable to republish its current value. The first Channels
    ''' IDs counting up from VAR_DL_CHANNEL1 are found by enum arithmetic, so the channel IDs must
    ''' stay consecutive. Channels 5 to 10, VAR_CURRENT and VAR_LUX are always forced afterwards.
    ''' Example: Channels = 2 forces channels 1 and 2 plus that fixed set; 6 forces channels 1 to 6,
    ''' so 5 and 6 are forced twice.
    ''' </summary>
    Protected Sub SetVarValuesDL(ByVal Channels As Integer)
        For i As Integer = 0 To Channels - 1
            Dim tmpVar As Var = _vars.ItemFromID(CShort(i + VARS_SM1W.VAR_DL_CHANNEL1))
            Dim myVal As Object = tmpVar.Value

            MyBase.SetVarValueByNetRequestExByForce(tmpVar, myVal)
        Next

        Dim ch5 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL5)
        Dim myVal5 As Object = ch5.Value
        MyBase.SetVarValueByNetRequestExByForce(ch5, myVal5)

        Dim ch6 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL6)
        Dim myVal6 As Object = ch6.Value
        MyBase.SetVarValueByNetRequestExByForce(ch6, myVal6)

        Dim ch7 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL7)
        Dim myVal7 As Object = ch7.Value
        MyBase.SetVarValueByNetRequestExByForce(ch7, myVal7)

        Dim ch8 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL8)
        Dim myVal8 As Object = ch8.Value
        MyBase.SetVarValueByNetRequestExByForce(ch8, myVal8)

        Dim ch9 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL9)
        Dim myVal9 As Object = ch9.Value
        MyBase.SetVarValueByNetRequestExByForce(ch9, myVal9)

        Dim ch10 As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL10)
        Dim myVal10 As Object = ch10.Value
        MyBase.SetVarValueByNetRequestExByForce(ch10, myVal10)

        Dim chCurrent As Var = _vars.ItemFromID(VARS_SM1W.VAR_CURRENT)
        Dim myValCurrent As Object = chCurrent.Value
        MyBase.SetVarValueByNetRequestExByForce(chCurrent, myValCurrent)

        Dim chLux As Var = _vars.ItemFromID(VARS_SM1W.VAR_LUX)
        Dim myValLux As Object = chLux.Value
        MyBase.SetVarValueByNetRequestExByForce(chLux, myValLux)


    End Sub
    ''' <summary>
    ''' Sends the page index as two bytes, high byte first, and returns the first return argument as
    ''' the raw page. Page 3 goes out as {0, 3}, and RAM_PAGE 4096 as {16, 0}. The command's
    ''' argument list is overwritten.
    ''' </summary>
    Protected Sub ReadFlashPage(ByVal cmd As TaskCommand, ByVal Page As UShort, ByRef Resp() As Byte)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim page_read(1) As Byte
        page_read(0) = Page \ 256
        page_read(1) = Page Mod 256

        With cmd
            .Args.Clear()
            .Args.Add(ReadCommands(VARS_SM1W.VAR_GET_FLASH_PAGE))
            .Args.Add(page_read)
        End With
        cmd.DriverRequest(_tce)

        Resp = cmd.RtnArgs(0)
    End Sub

    Protected Overridable Sub ReadRealTimeEL(ByVal cmd As TaskCommand, ByRef rt As RealTimeEL)

    End Sub

    ''' <summary>
    ''' Requests the status frame and decodes it into rt. Callers that need counts or state read
    ''' them from rt afterwards.
    ''' </summary>
    Protected Overridable Sub ReadStatus(cmd As TaskCommand, ByRef rt As RealTimeEL)

        Dim _val() As Byte

        SimpleReadRequest(VARS_SM1W.VAR_STATUS, cmd)
        _val = cmd.RtnArgs(0)
        DecodeStatus(rt, _val)

    End Sub
    ''' <summary>
    ''' Fills rt from the status frame at fixed offsets. In order: model, two firmware bytes,
    ''' channel, address, first flag, installation mode, signal, ten serial characters, the 4-byte
    ''' trigger interval in seconds, state, sensor type and connection status, followed by the last
    ''' sample from offset 25. The frame length selects the tail: 132 bytes is the older threshold
    ''' and report layout and sets VersionOld, while 170 bytes is the newer one. Other lengths leave
    ''' the tail and VersionOld untouched, and a frame shorter than 57 bytes throws.
    ''' </summary>
    Protected Sub DecodeStatus(ByRef rt As RealTimeEL, ByVal bytesReceived() As Byte)
        Dim spool_frames(6) As UShort

        With rt
            .Model = bytesReceived(0)
            .RevFirmware(0) = bytesReceived(1)
            .RevFirmware(1) = bytesReceived(2)
            .Channel = bytesReceived(3)
            .Address = bytesReceived(4)
            .First = bytesReceived(5)
            .InstallationMode = bytesReceived(6)
            .RSSI = bytesReceived(7)
            ' RSSI is rescaled as byte / 25 * 100, so 50 becomes 200.
            .RSSI = .RSSI / 25
            .RSSI *= 100
            ' The serial characters are appended to whatever SerialNumber already holds, one Chr
            ' per byte.
            For i = 8 To 17
                .SerialNumber += Chr(bytesReceived(i))
            Next
            .TriggerTimeSec = BitConverter.ToUInt32(bytesReceived, 18)  '4 bytes
            .State = bytesReceived(22)
            .SensorType = bytesReceived(23)
            .ConnectionStatus = bytesReceived(24)
            .LastSample.TimeStamp = New Date(2000 + bytesReceived(25), bytesReceived(26), bytesReceived(27), bytesReceived(28), bytesReceived(29), bytesReceived(30)) '6 bytes
            .LastSample.SensorType = bytesReceived(31)                          '1 byte
            .LastSample.BattLevel = bytesReceived(32)                           '1 byte

            ' Bytes 51 to 56 are read before the sample data even though they come after it in the
            ' frame.
            .PT100 = BitConverter.ToSingle(bytesReceived, 51)                   '4 bytes
            .NegOffset = bytesReceived(55)                                      '1 byte
            .PTOffset = bytesReceived(56)                                       '1 byte

            'dati in funzione del sensore selezionato
            If .LastSample.SensorType <> SENSOR_TYPE.ST_EST Then
                ' The data layout follows the last sample's sensor type, not the device's
                ' SensorType. Non-EST: floats at 33 and 37, a scaled count at 41–42 capped at 100,
                ' then bytes 43 and 44. EST: six UInt16 values at 33 to 43, kept raw here, unlike
                ' DecodeSamples, which divides them by 10.
                .LastSample.Data0 = BitConverter.ToSingle(bytesReceived, 33)    '4 bytes
                .LastSample.Data1 = BitConverter.ToSingle(bytesReceived, 37)    '4 bytes
                .LastSample.Data2 = bytesReceived(41) + (bytesReceived(42) * 256)
                .LastSample.Data2 = .LastSample.Data2 * 0.0030518
                If .LastSample.Data2 > 100 Then .LastSample.Data2 = 100        'contatore impulsi pioggia +vento     '2 byte
                .LastSample.Data3 = bytesReceived(43)
                .LastSample.Error = bytesReceived(44)
            Else
                spool_frames(0) = BitConverter.ToUInt16(bytesReceived, 33)
                spool_frames(1) = BitConverter.ToUInt16(bytesReceived, 35)
                spool_frames(2) = BitConverter.ToUInt16(bytesReceived, 37)
                spool_frames(3) = BitConverter.ToUInt16(bytesReceived, 39)
                spool_frames(4) = BitConverter.ToUInt16(bytesReceived, 41)
                spool_frames(5) = BitConverter.ToUInt16(bytesReceived, 43)

                .LastSample.Data0 = spool_frames(0)
                .LastSample.Data1 = spool_frames(1)
                .LastSample.Data2 = spool_frames(2)
                .LastSample.Data3 = spool_frames(3)
                .LastSample.Data4 = spool_frames(4)
                .LastSample.Data5 = spool_frames(5)
            End If
            ' These are the sample counters that ReadDataLogger and MissionToDownload rely on: RAM
            ' at 45, flash at 47 and the error count at 49, two bytes each.
            .RamSamples = BitConverter.ToUInt16(bytesReceived, 45)               '2 byte
            .FlashSamples = BitConverter.ToUInt16(bytesReceived, 47)               '2 byte
            .ErrorCount = BitConverter.ToUInt16(bytesReceived, 49)
            ' A 132-byte frame ends with two alarm thresholds and their settings for each value,
            ' followed by the DataReport fields from offset 93.
            If bytesReceived.Count = 132 Then
                VersionOld = True
                .Threshold.BattLevelAl1 = bytesReceived(57)                         '1 byte
                .Threshold.BattLevelAl2 = bytesReceived(58)                         '1 byte
                .Threshold.BattLevelAl1Settings = bytesReceived(59)                 '1 byte
                .Threshold.BattLevelAl2Settings = bytesReceived(60)                 '1 byte

                .Threshold.Dato0Al1 = BitConverter.ToSingle(bytesReceived, 61)      '4 bytes
                .Threshold.Dato0Al2 = BitConverter.ToSingle(bytesReceived, 65)      '4 bytes
                .Threshold.Dato0Al1Settings = bytesReceived(69)                     '1 byte
                .Threshold.Dato0Al2Settings = bytesReceived(70)                     '1 byte

                .Threshold.Dato1Al1 = BitConverter.ToSingle(bytesReceived, 71)      '4 bytes
                .Threshold.Dato1Al2 = BitConverter.ToSingle(bytesReceived, 75)      '4 bytes
                .Threshold.Dato1Al1Settings = bytesReceived(79)                     '1 byte
                .Threshold.Dato1Al2Settings = bytesReceived(80)                     '1 byte

                .Threshold.Dato2Al1 = BitConverter.ToUInt16(bytesReceived, 81)       '2 bytes
                .Threshold.Dato2Al2 = BitConverter.ToUInt16(bytesReceived, 83)       '2 bytes
                .Threshold.Dato2Al1Settings = bytesReceived(85)                      '1 byte
                .Threshold.Dato2Al2Settings = bytesReceived(86)                      '1 byte

                .Threshold.Dato3Al1 = BitConverter.ToUInt16(bytesReceived, 87)       '2 bytes
                .Threshold.Dato3Al2 = BitConverter.ToUInt16(bytesReceived, 89)       '2 bytes
                .Threshold.Dato3Al1Settings = bytesReceived(91)                     '1 byte
                .Threshold.Dato3Al2Settings = bytesReceived(92)                     '1 byte

                .DataReport.BattLevelMax = bytesReceived(93)                        '1 byte
                .DataReport.BattLevelMin = bytesReceived(94)                        '1 byte
                .DataReport.BattLevelMed = bytesReceived(95)                        '1 byte
                .DataReport.Data0Max = BitConverter.ToSingle(bytesReceived, 96)     '4 bytes
                .DataReport.Data0Min = BitConverter.ToSingle(bytesReceived, 100)    '4 bytes
                .DataReport.Data0Med = BitConverter.ToSingle(bytesReceived, 104)    '4 bytes
                .DataReport.Data1Max = BitConverter.ToSingle(bytesReceived, 108)    '4 bytes
                .DataReport.Data1Min = BitConverter.ToSingle(bytesReceived, 112)    '4 bytes
                .DataReport.Data1Med = BitConverter.ToSingle(bytesReceived, 116)    '4 bytes
                .DataReport.Data2Max = BitConverter.ToUInt16(bytesReceived, 120)   '2 bytes
                .DataReport.Data2Min = BitConverter.ToUInt16(bytesReceived, 122)   '2 bytes
                .DataReport.Data2Med = BitConverter.ToUInt16(bytesReceived, 124)   '2 bytes
                .DataReport.Data3Max = BitConverter.ToUInt16(bytesReceived, 126)   '2 bytes
                .DataReport.Data3Min = BitConverter.ToUInt16(bytesReceived, 128)   '2 bytes
                .DataReport.Data3Med = BitConverter.ToUInt16(bytesReceived, 130)   '2 bytes
            ElseIf bytesReceived.Count = 170 Then
                VersionOld = False
                .Threshold.BattLevelAl1 = bytesReceived(57)                         '1 byte
                .Threshold.BattLevelAl2 = bytesReceived(58)                         '1 byte
                .Threshold.BattLevelAl1Back = bytesReceived(59)                     '1 byte
                .Threshold.BattLevelAl2Back = bytesReceived(60)                     '1 byte
                .Threshold.BattLevelAl1Settings = bytesReceived(61)                 '1 byte
                .Threshold.BattLevelAl2Settings = bytesReceived(62)                 '1 byte
                .Threshold.BattLevelAl1Count = bytesReceived(63)                    '1 byte
                .Threshold.BattLevelAl2Count = bytesReceived(64)                    '1 byte

                .Threshold.Dato0Al1 = BitConverter.ToSingle(bytesReceived, 65)      '4 bytes
                .Threshold.Dato0Al2 = BitConverter.ToSingle(bytesReceived, 69)      '4 bytes
                .Threshold.Dato0Al1Back = BitConverter.ToSingle(bytesReceived, 73)  '4 bytes
                .Threshold.Dato0Al2Back = BitConverter.ToSingle(bytesReceived, 77)  '4 bytes
                .Threshold.Dato0Al1Settings = bytesReceived(81)                     '1 byte
                .Threshold.Dato0Al2Settings = bytesReceived(82)                     '1 byte
                .Threshold.Dato0Al1Count = bytesReceived(83)                        '1 byte
                .Threshold.Dato0Al2Count = bytesReceived(84)                        '1 byte

                .Threshold.Dato1Al1 = BitConverter.ToSingle(bytesReceived, 85)      '4 bytes
                .Threshold.Dato1Al2 = BitConverter.ToSingle(bytesReceived, 89)      '4 bytes
                .Threshold.Dato1Al1Back = BitConverter.ToSingle(bytesReceived, 93)  '4 bytes
                .Threshold.Dato1Al2Back = BitConverter.ToSingle(bytesReceived, 97)  '4 bytes
                .Threshold.Dato1Al1Settings = bytesReceived(101)                     '1 byte
                .Threshold.Dato1Al2Settings = bytesReceived(102)                     '1 byte
                .Threshold.Dato1Al1Count = bytesReceived(103)                       '1 byte
                .Threshold.Dato1Al2Count = bytesReceived(104)                       '1 byte

                .Threshold.Dato2Al1 = BitConverter.ToUInt16(bytesReceived, 105)      '2 bytes
                .Threshold.Dato2Al2 = BitConverter.ToUInt16(bytesReceived, 107)       '2 bytes
                .Threshold.Dato2Al1Back = BitConverter.ToUInt16(bytesReceived, 109) '2 bytes
                .Threshold.Dato2Al2Back = BitConverter.ToUInt16(bytesReceived, 111) '2 bytes
                .Threshold.Dato2Al1Settings = bytesReceived(113)                      '1 byte
                .Threshold.Dato2Al2Settings = bytesReceived(114)                      '1 byte
                .Threshold.Dato2Al1Count = bytesReceived(115)                        '1 byte
                .Threshold.Dato2Al2Count = bytesReceived(116)                        '1 byte

                .Threshold.Dato3Al1 = BitConverter.ToUInt16(bytesReceived, 117)       '2 bytes
                .Threshold.Dato3Al2 = BitConverter.ToUInt16(bytesReceived, 119)       '2 bytes
                .Threshold.Dato3Al1Back = BitConverter.ToUInt16(bytesReceived, 121) '2 bytes
                .Threshold.Dato3Al2Back = BitConverter.ToUInt16(bytesReceived, 123) '2 bytes
                .Threshold.Dato3Al1Settings = bytesReceived(125)                     '1 byte
                .Threshold.Dato3Al2Settings = bytesReceived(126)                     '1 byte
                .Threshold.Dato3Al1Count = bytesReceived(127)                       '1 byte
                .Threshold.Dato3Al2Count = bytesReceived(128)                       '1 byte

                .DataReport.BattLevelMax = bytesReceived(129)                        '1 byte
                .DataReport.BattLevelMin = bytesReceived(130)                        '1 byte
                .DataReport.BattLevelMed = bytesReceived(131)                        '1 byte
                .DataReport.Data0Max = BitConverter.ToSingle(bytesReceived, 132)     '4 bytes
                .DataReport.Data0Min = BitConverter.ToSingle(bytesReceived, 136)    '4 bytes
                .DataReport.Data0Med = BitConverter.ToSingle(bytesReceived, 140)    '4 bytes
                .DataReport.Data1Max = BitConverter.ToSingle(bytesReceived, 144)    '4 bytes
                .DataReport.Data1Min = BitConverter.ToSingle(bytesReceived, 148)    '4 bytes
                .DataReport.Data1Med = BitConverter.ToSingle(bytesReceived, 152)    '4 bytes
                .DataReport.Data2Max = BitConverter.ToUInt16(bytesReceived, 156)   '2 bytes
                .DataReport.Data2Min = BitConverter.ToUInt16(bytesReceived, 158)   '2 bytes
                .DataReport.Data2Med = BitConverter.ToUInt16(bytesReceived, 160)   '2 bytes
                .DataReport.Data3Max = BitConverter.ToUInt16(bytesReceived, 162)   '2 bytes
                .DataReport.Data3Min = BitConverter.ToUInt16(bytesReceived, 164)   '2 bytes
                .DataReport.Data3Med = BitConverter.ToUInt16(bytesReceived, 166)   '2 bytes
                .nStampe = BitConverter.ToUInt16(bytesReceived, 168)   '2 bytes
            End If
        End With
    End Sub


#Region "Mission setup"
    ''' <summary>
    ''' Reads seven bytes in order. Any non-zero byte becomes True, while Alarm_time and Sensibility
    ''' are copied as raw bytes.
    ''' </summary>
    Protected Sub ReadMissionProprieties(ByVal cmd As TaskCommand, ByRef Mp As ELMissionProprities)
        SimpleReadRequest(VARS_SM1W.VAR_MISSION_PROPERTIES, cmd)

        Dim _val() As Byte = cmd.RtnArgs(0)
        With Mp
            .Door = ByteToBool(_val(0))
            .Alarm_delay = ByteToBool(_val(1))
            .Alarm_time = _val(2)
            .BuzzerEn = ByteToBool(_val(3))
            .Sensibility = _val(4)
            .EraseFlash = ByteToBool(_val(5))
            .Rollover = ByteToBool(_val(6))
        End With
    End Sub

    ''' <summary>
    ''' Packs the same seven fields in the same order, with Booleans as 0 or 1, and sends them with
    ''' the write command.
    ''' </summary>
    Protected Sub WriteMissionProprieties(ByVal cmd As TaskCommand, ByRef Mp As ELMissionProprities)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(6) As Byte


        _val(0) = BoolToByte(Mp.Door)
        _val(1) = BoolToByte(Mp.Alarm_delay)
        _val(2) = Mp.Alarm_time
        _val(3) = BoolToByte(Mp.BuzzerEn)
        _val(4) = Mp.Sensibility
        _val(5) = BoolToByte(Mp.EraseFlash)
        _val(6) = BoolToByte(Mp.Rollover)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_MISSION_PROPERTIES))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub

#End Region
#Region "printer params"

    ''' <summary>
    ''' Reads the thresholds and two 15-character texts. A 72-byte reply is the older layout, with
    ''' texts at 36 and 51, and sets VersionOld. A 110-byte reply is the newer one, with back and
    ''' count fields and texts at 72 and 87, and clears it. Any other length leaves Pr and
    ''' VersionOld unchanged. The texts are appended to whatever Text1 and Text2 already hold.
    ''' </summary>
    Protected Overridable Sub ReadPrinterdata(ByVal cmd As TaskCommand, ByRef Pr As ELPrinter)
        SimpleReadRequest(VARS_SM1W.VAR_OUT_PARAMS, cmd)

        Dim _val() As Byte = cmd.RtnArgs(0)
        Dim tmpAsciText1(15) As Byte
        Dim tmpAsciText2(15) As Byte

        If _val.Count = 72 Then
            VersionOld = True
            With Pr
                .Threshold.BattLevelAl1 = _val(0)               '1 byte
                .Threshold.BattLevelAl2 = _val(1)               '1 byte
                .Threshold.BattLevelAl1Settings = _val(2)       '1 byte
                .Threshold.BattLevelAl2Settings = _val(3)       '1 byte

                .Threshold.Dato0Al1 = BitConverter.ToSingle(_val, 4)    '4 bytes
                .Threshold.Dato0Al2 = BitConverter.ToSingle(_val, 8)    '4 bytes
                .Threshold.Dato0Al1Settings = _val(12)                  '1 byte
                .Threshold.Dato0Al2Settings = _val(13)                  '1 byte

                .Threshold.Dato1Al1 = BitConverter.ToSingle(_val, 14)   '4 bytes
                .Threshold.Dato1Al2 = BitConverter.ToSingle(_val, 18)   '4 bytes
                .Threshold.Dato1Al1Settings = _val(22)                  '1 byte
                .Threshold.Dato1Al2Settings = _val(23)                  '1 byte

                .Threshold.Dato2Al1 = BitConverter.ToUInt16(_val, 24)    '2 bytes
                .Threshold.Dato2Al2 = BitConverter.ToUInt16(_val, 26)    '2 bytes
                .Threshold.Dato2Al1Settings = _val(28)                  '1 byte
                .Threshold.Dato2Al2Settings = _val(29)                  '1 byte

                .Threshold.Dato3Al1 = BitConverter.ToUInt16(_val, 30)    '2 bytes
                .Threshold.Dato3Al2 = BitConverter.ToUInt16(_val, 32)    '2 bytes
                .Threshold.Dato3Al1Settings = _val(34)                  '1 byte
                .Threshold.Dato3Al2Settings = _val(35)                  '1 byte

                For i = 0 To 14
                    tmpAsciText1(i) = _val(36 + i)
                    tmpAsciText2(i) = _val(51 + i)
                    .Text1 += Chr(tmpAsciText1(i))
                    .Text2 += Chr(tmpAsciText2(i))
                Next
            End With
        ElseIf _val.Count = 110 Then
            VersionOld = False
            With Pr
                .Threshold.BattLevelAl1 = _val(0)               '1 byte
                .Threshold.BattLevelAl2 = _val(1)               '1 byte
                .Threshold.BattLevelAl1Back = _val(2)           '1 byte
                .Threshold.BattLevelAl2Back = _val(3)           '1 byte
                .Threshold.BattLevelAl1Settings = _val(4)       '1 byte
                .Threshold.BattLevelAl2Settings = _val(5)       '1 byte
                .Threshold.BattLevelAl1Count = _val(6)          '1 byte
                .Threshold.BattLevelAl2Count = _val(7)          '1 byte

                .Threshold.Dato0Al1 = BitConverter.ToSingle(_val, 8)   '4 bytes
                .Threshold.Dato0Al2 = BitConverter.ToSingle(_val, 12)   '4 bytes
                .Threshold.Dato0Al1Back = BitConverter.ToSingle(_val, 16)   '4 bytes
                .Threshold.Dato0Al2Back = BitConverter.ToSingle(_val, 20)   '4 bytes
                .Threshold.Dato0Al1Settings = _val(24)                  '1 byte
                .Threshold.Dato0Al2Settings = _val(25)                  '1 byte
                .Threshold.Dato0Al1Count = _val(26)                     '1 byte
                .Threshold.Dato0Al2Count = _val(27)                     '1 byte

                .Threshold.Dato1Al1 = BitConverter.ToSingle(_val, 28)   '4 bytes
                .Threshold.Dato1Al2 = BitConverter.ToSingle(_val, 32)   '4 bytes
                .Threshold.Dato1Al1Back = BitConverter.ToSingle(_val, 36)   '4 bytes
                .Threshold.Dato1Al2Back = BitConverter.ToSingle(_val, 40)   '4 bytes
                .Threshold.Dato1Al1Settings = _val(44)                  '1 byte
                .Threshold.Dato1Al2Settings = _val(45)                  '1 byte
                .Threshold.Dato1Al1Count = _val(46)                     '1 byte
                .Threshold.Dato1Al2Count = _val(47)                     '1 byte

                .Threshold.Dato2Al1 = BitConverter.ToUInt16(_val, 48)    '2 bytes
                .Threshold.Dato2Al2 = BitConverter.ToUInt16(_val, 50)    '2 bytes
                .Threshold.Dato2Al1Back = BitConverter.ToUInt16(_val, 52)    '2 bytes
                .Threshold.Dato2Al2Back = BitConverter.ToUInt16(_val, 54)    '2 bytes
                .Threshold.Dato2Al1Settings = _val(56)                  '1 byte
                .Threshold.Dato2Al2Settings = _val(57)                  '1 byte
                .Threshold.Dato2Al1Count = _val(58)                     '1 byte
                .Threshold.Dato2Al2Count = _val(59)                     '1 byte

                .Threshold.Dato3Al1 = BitConverter.ToUInt16(_val, 60)    '2 bytes
                .Threshold.Dato3Al2 = BitConverter.ToUInt16(_val, 62)    '2 bytes
                .Threshold.Dato3Al1Back = BitConverter.ToUInt16(_val, 64)    '2 bytes
                .Threshold.Dato3Al2Back = BitConverter.ToUInt16(_val, 66)    '2 bytes
                .Threshold.Dato3Al1Settings = _val(68)                  '1 byte
                .Threshold.Dato3Al2Settings = _val(69)                  '1 byte
                .Threshold.Dato3Al1Count = _val(70)                     '1 byte
                .Threshold.Dato3Al2Count = _val(71)                     '1 byte


                ' Bytes 102 to 109 of the newer reply are not decoded here, while WritePrinterdata
                ' writes its eight enable bytes at those offsets.
                For i = 0 To 14
                    tmpAsciText1(i) = _val(72 + i)
                    tmpAsciText2(i) = _val(87 + i)
                    .Text1 += Chr(tmpAsciText1(i))
                    .Text2 += Chr(tmpAsciText2(i))
                Next

            End With
        End If

    End Sub

    ''' <summary>
    ''' Builds the threshold frame in the layout VersionOld names and sends it with the printer
    ''' write command. The older layout is 66 bytes; the newer one is 110 bytes and adds back and
    ''' count fields plus eight enable bytes at the end. VersionOld is set only by a status or
    ''' printer read, so one of those must come first, or the newer layout is sent. Floats and
    ''' 16-bit values are split with BitConverter.GetBytes in the host's byte order.
    ''' </summary>
    Protected Overridable Sub WritePrinterdata(ByVal cmd As TaskCommand, ByRef Pr As ELPrinter)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim b0(), b1(), b2(), b3(), b4(), b5(), b6(), b7(), b8(), b9(), b10(), b11(), b12(), b13(), b14(), b15() As Byte

        Dim tmpAsciText1(15 - 1) As Byte
        Dim tmpAsciText2(15 - 1) As Byte

        Dim _val() As Byte

        If VersionOld = True Then
            _val = New Byte(65) {}

            With Pr
                _val(0) = .Threshold.BattLevelAl1               '1 byte
                _val(1) = .Threshold.BattLevelAl2               '1 byte
                _val(2) = .Threshold.BattLevelAl1Settings       '1 byte
                _val(3) = .Threshold.BattLevelAl2Settings       '1 byte

                ' Multi-byte values are converted first and copied into place by the loops further
                ' down.
                b0 = BitConverter.GetBytes(.Threshold.Dato0Al1)     '4 bytes
                b1 = BitConverter.GetBytes(.Threshold.Dato0Al2)     '4 bytes
                _val(12) = .Threshold.Dato0Al1Settings              '1 byte
                _val(13) = .Threshold.Dato0Al2Settings              '1 byte

                b4 = BitConverter.GetBytes(.Threshold.Dato1Al1)     '4 bytes
                b5 = BitConverter.GetBytes(.Threshold.Dato1Al2)     '4 bytes
                _val(22) = .Threshold.Dato1Al1Settings              '1 byte
                _val(23) = .Threshold.Dato1Al2Settings              '1 byte

                b8 = BitConverter.GetBytes(.Threshold.Dato2Al1)     '2 bytes
                b9 = BitConverter.GetBytes(.Threshold.Dato2Al2)     '2 bytes
                _val(28) = .Threshold.Dato2Al1Settings              '1 byte
                _val(29) = .Threshold.Dato2Al2Settings              '1 byte

                b12 = BitConverter.GetBytes(.Threshold.Dato3Al1)     '2 bytes
                b13 = BitConverter.GetBytes(.Threshold.Dato3Al2)     '2 bytes
                _val(34) = .Threshold.Dato3Al1Settings              '1 byte
                _val(35) = .Threshold.Dato3Al2Settings              '1 byte


                ' In the older layout, floats sit at 4, 8, 14 and 18, and 16-bit values at 24, 26,
                ' 30 and 32, the same offsets ReadPrinterdata decodes.
                For i = 0 To 3
                    _val(4 + i) = b0(i)                     '4 bytes
                    _val(8 + i) = b1(i)                     '4 bytes
                    _val(14 + i) = b4(i)                    '4 bytes
                    _val(18 + i) = b5(i)                    '4 bytes
                Next
                For i = 0 To 1
                    _val(24 + i) = b8(i)                     '2 bytes
                    _val(26 + i) = b9(i)                     '2 bytes
                    _val(30 + i) = b12(i)                    '2 bytes
                    _val(32 + i) = b13(i)                    '2 bytes
                Next

                ' Texts are padded to 15 characters and only the first 15 are sent. A character
                ' whose Asc code falls outside 0 to 255 makes the byte assignment throw.
                Dim myText = FillText(Pr.Text1)
                Dim myText2 = FillText(Pr.Text2)

                For i = 0 To 15 - 1
                    tmpAsciText1(i) = Asc(myText(i))
                    tmpAsciText2(i) = Asc(myText2(i))

                    _val(i + 36) = tmpAsciText1(i)
                    _val(i + 51) = tmpAsciText2(i)
                Next

            End With
        Else
            _val = New Byte(109) {}

            With Pr
                _val(0) = .Threshold.BattLevelAl1               '1 byte
                _val(1) = .Threshold.BattLevelAl2               '1 byte
                _val(2) = .Threshold.BattLevelAl1Back           '1 byte
                _val(3) = .Threshold.BattLevelAl2Back           '1 byte
                _val(4) = .Threshold.BattLevelAl1Settings       '1 byte
                _val(5) = .Threshold.BattLevelAl2Settings       '1 byte
                _val(6) = .Threshold.BattLevelAl1Count          '1 byte
                _val(7) = .Threshold.BattLevelAl2Count          '1 byte

                b0 = BitConverter.GetBytes(.Threshold.Dato0Al1)     '4 bytes
                b1 = BitConverter.GetBytes(.Threshold.Dato0Al2)     '4 bytes
                b2 = BitConverter.GetBytes(.Threshold.Dato0Al1Back) '4 bytes
                b3 = BitConverter.GetBytes(.Threshold.Dato0Al2Back) '4 bytes
                _val(24) = .Threshold.Dato0Al1Settings              '1 byte
                _val(25) = .Threshold.Dato0Al2Settings              '1 byte
                _val(26) = .Threshold.Dato0Al1Count                 '1 byte
                _val(27) = .Threshold.Dato0Al2Count                 '1 byte

                b4 = BitConverter.GetBytes(.Threshold.Dato1Al1)     '4 bytes
                b5 = BitConverter.GetBytes(.Threshold.Dato1Al2)     '4 bytes
                b6 = BitConverter.GetBytes(.Threshold.Dato1Al1Back) '4 bytes
                b7 = BitConverter.GetBytes(.Threshold.Dato1Al2Back) '4 bytes
                _val(44) = .Threshold.Dato1Al1Settings              '1 byte
                _val(45) = .Threshold.Dato1Al2Settings              '1 byte
                _val(46) = .Threshold.Dato1Al1Count                 '1 byte
                _val(47) = .Threshold.Dato1Al2Count                 '1 byte

                b8 = BitConverter.GetBytes(.Threshold.Dato2Al1)     '2 bytes
                b9 = BitConverter.GetBytes(.Threshold.Dato2Al2)     '2 bytes
                b10 = BitConverter.GetBytes(.Threshold.Dato2Al1Back) '2 bytes
                b11 = BitConverter.GetBytes(.Threshold.Dato2Al2Back) '2 bytes
                _val(56) = .Threshold.Dato2Al1Settings              '1 byte
                _val(57) = .Threshold.Dato2Al2Settings              '1 byte
                _val(58) = .Threshold.Dato2Al1Count                 '1 byte
                _val(59) = .Threshold.Dato2Al2Count                 '1 byte

                b12 = BitConverter.GetBytes(.Threshold.Dato3Al1)     '2 bytes
                b13 = BitConverter.GetBytes(.Threshold.Dato3Al2)     '2 bytes
                b14 = BitConverter.GetBytes(.Threshold.Dato3Al1Back) '2 bytes
                b15 = BitConverter.GetBytes(.Threshold.Dato3Al2Back) '2 bytes
                _val(68) = .Threshold.Dato3Al1Settings              '1 byte
                _val(69) = .Threshold.Dato3Al2Settings              '1 byte
                _val(70) = .Threshold.Dato3Al1Count                 '1 byte
                _val(71) = .Threshold.Dato3Al2Count                 '1 byte

                ' In the newer layout, floats sit at 8 to 40 in steps of 4 and 16-bit values at 48
                ' to 66 in steps of 2, matching ReadPrinterdata.
                For i = 0 To 3
                    _val(8 + i) = b0(i)                     '4 bytes
                    _val(12 + i) = b1(i)                     '4 bytes
                    _val(16 + i) = b2(i)                     '4 bytes
                    _val(20 + i) = b3(i)                     '4 bytes
                    _val(28 + i) = b4(i)                     '4 bytes
                    _val(32 + i) = b5(i)                     '4 bytes
                    _val(36 + i) = b6(i)                     '4 bytes
                    _val(40 + i) = b7(i)                     '4 bytes
                Next
                For i = 0 To 1
                    _val(48 + i) = b8(i)                     '2 bytes
                    _val(50 + i) = b9(i)                     '2 bytes
                    _val(52 + i) = b10(i)                    '2 bytes
                    _val(54 + i) = b11(i)                    '2 bytes
                    _val(60 + i) = b12(i)                    '2 bytes
                    _val(62 + i) = b13(i)                    '2 bytes
                    _val(64 + i) = b14(i)                    '2 bytes
                    _val(66 + i) = b15(i)                    '2 bytes
                Next

                Dim myText = FillText(Pr.Text1)
                Dim myText2 = FillText(Pr.Text2)

                For i = 0 To 15 - 1
                    tmpAsciText1(i) = Asc(myText(i))
                    tmpAsciText2(i) = Asc(myText2(i))

                    _val(i + 72) = tmpAsciText1(i)
                    _val(i + 87) = tmpAsciText2(i)
                Next
                _val(102) = Pr.Tmax_en
                _val(103) = Pr.Tmax_led_en
                _val(104) = Pr.Tmin_en
                _val(105) = Pr.Tmin_led_en
                _val(106) = Pr.Hmax_en
                _val(107) = Pr.Hmax_led_en
                _val(108) = Pr.Hmin_en
                _val(109) = Pr.Hmin_led_en
            End With
        End If
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub

    ''' <summary>
    ''' Right-pads with spaces to 15 characters: "ab" becomes "ab" followed by 13 spaces, while a
    ''' longer string is returned unchanged.
    ''' </summary>
    Protected Function FillText(ByVal s As String) As String

        Dim result = s
        If result.Length < 15 Then

            While result.Length < 15
                result = result & " "
            End While
        End If

        Return result
    End Function
#End Region
    ''' <summary>
    ''' Any non-zero byte is True, so a stored 2 reads as True and BoolToByte writes it back as 1.
    ''' </summary>
    Private Function ByteToBool(ByVal b As Byte) As Boolean
        Select Case b
            Case 0
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Function BoolToByte(ByVal b As Boolean) As Byte
        Select Case b
            Case False
                Return 0
            Case Else
                Return 1
        End Select
    End Function
    ''' <summary>
    ''' Returns the first reply byte as the address; WriteAddr is its counterpart.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As TaskCommand, ByRef Addr As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)

        Dim _val() As Byte = cmd.RtnArgs(0)

        Addr = _val(0)
    End Sub

    ''' <summary>
    ''' Sends the address as one byte. A value outside 0 to 255 makes CByte throw OverflowException
    ''' before anything is sent.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As TaskCommand, ByVal Addr As Integer)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte

        _val(0) = CByte(Addr)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub

    ''' <summary>
    ''' Sends the start command with one data byte. It borrows the protocol settings of the
    ''' VAR_AVVIO variable and raises their read timeout to at least 5000 ms. Both NetRequest and
    ''' the automatic restart in ReadDataLogger start missions through this method.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As TaskCommand, ByVal TriggerTime As Byte)
        Dim tmpCommand As VARS_SM1W = VARS_SM1W.VAR_AVVIO
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte
        _val(0) = TriggerTime

        Dim _var() As Byte = WriteCommands(VARS_SM1W.VAR_AVVIO)

        With cmd
            .Args.Clear()
            .Args.Add(_var)
            .Args.Add(_val)

            ' 20130403 Necessario in quanto in ExecuteVarWrite non ho tcmd.PortIndex utile
            ' per reperire il ProtocolConfig corretto (uno a caso...)
            .ProtocolConfig = _vars.ItemFromID(tmpCommand).ProtocolConfig
            ' 20130403 Aumento il Read Timeout
            With .ProtocolConfig
                If .Timeouts.ReadTimeoutMsecs < 5000 Then .Timeouts.ReadTimeoutMsecs = 5000
            End With
        End With

        cmd.DriverRequest(_tce)
    End Sub
    ''' <summary>
    ''' Sends the sensor type as a single byte with the sensor-type write command.
    ''' </summary>
    Protected Sub WriteSensorType(ByVal cmd As TaskCommand, ByVal SensorType As Byte)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim SensorTypeRCBuf() As Byte = New Byte(0) {}
        SensorTypeRCBuf(0) = SensorType

        Dim _var() As Byte = WriteCommands(VARS_SM1W.VAR_SENSOR_TYPE)

        With cmd
            .Args.Clear()
            .Args.Add(_var)
            .Args.Add(SensorTypeRCBuf)
        End With
        cmd.DriverRequest(_tce)
    End Sub
    ''' <summary>
    ''' Returns the first reply byte; WriteSchannel is its counterpart.
    ''' </summary>
    Protected Sub ReadSchannel(ByVal cmd As TaskCommand, ByRef Schannel As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)

        Dim _val() As Byte = cmd.RtnArgs(0)

        Schannel = _val(0)
    End Sub
    ''' <summary>
    ''' Single-byte write; CByte throws OverflowException for values outside 0 to 255.
    ''' </summary>
    Protected Sub WriteSchannel(ByVal cmd As TaskCommand, ByVal Schannel As Integer)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte

        _val(0) = CByte(Schannel)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_SCHANNEL))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub
    ''' <summary>
    ''' The same single-byte write, sent with the VAR_CHANNELS command; values outside 0 to 255 make
    ''' CByte throw.
    ''' </summary>
    Protected Sub Writechannel(ByVal cmd As TaskCommand, ByVal channelS As Integer)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte

        _val(0) = CByte(channelS)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_CHANNELS))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub
    ''' <summary>
    ''' Sends the offset with the VAR_LUX write command; values outside 0 to 255 make CByte throw.
    ''' </summary>
    Protected Sub WriteOffSet(ByVal cmd As TaskCommand, ByVal Offset As Integer)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte

        _val(0) = CByte(Offset)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_LUX))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)
    End Sub

    ''' <summary>
    ''' A one-byte reply of 255 yields 0, and any other one-byte reply leaves tension as the caller
    ''' passed it. A longer reply gives a float from its first four bytes in host byte order; a
    ''' reply of two or three bytes throws.
    ''' </summary>
    Protected Overridable Sub Readbattery(ByVal cmd As TaskCommand, ByRef tension As Single)

        SimpleReadRequest(VARS_SM1W.VAR_CURRENT, cmd)

        Dim b(3), _val() As Byte
        Dim test As Single = 0

        _val = cmd.RtnArgs(0)
        If _val.Length = 1 Then
            Select Case _val(0)
                Case 255
                    tension = test
                    Exit Sub
            End Select
        Else
            For i = 0 To 3
                b(i) = _val(i)
            Next

            tension = BitConverter.ToSingle(b, 0)
            test = tension
        End If
    End Sub

    ''' <summary>
    ''' A one-byte reply of 255 yields 0, and other one-byte replies leave lux unchanged. Otherwise
    ''' the first two bytes, low byte first, are scaled by 0.0030518 and capped at 100: bytes 0x10
    ''' and 0x27 make 10000, which gives 30.518.
    ''' </summary>
    Protected Sub Readluxsensor(ByVal cmd As TaskCommand, ByRef lux As Single)
        SimpleReadRequest(VARS_SM1W.VAR_LUX, cmd)

        Dim _val() As Byte

        _val = cmd.RtnArgs(0)

        Dim test As Single = 0
        If _val.Length = 1 Then
            Select Case _val(0)
                Case 255
                    lux = test
                    Exit Sub
            End Select
        Else
            lux = _val(0) + _val(1) * 256
            lux = lux * 0.0030518
            If lux > 100 Then lux = 100

            test = lux
        End If

    End Sub

    ''' <summary>
    ''' Returns the first reply byte of the received-packets read.
    ''' </summary>
    Protected Sub ReadSignal(ByVal cmd As TaskCommand, ByRef Power As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_PACCHETTI_RICEVUTI, cmd)

        Dim _val() As Byte

        _val = cmd.RtnArgs(0)

        Power = _val(0)

    End Sub

    ''' <summary>
    ''' Sends 1 or 0 using a fixed two-byte command instead of WriteCommands, with the protocol
    ''' settings of the VAR_IS_FIRST_TIME variable.
    ''' </summary>
    Protected Sub WriteFirst(ByVal cmd As TaskCommand, ByVal avvio As Boolean)
        Dim tmpCommand As VARS_SM1W = VARS_SM1W.VAR_IS_FIRST_TIME

        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim avv(0) As Byte

        If avvio Then
            avv(0) = 1
        Else
            avv(0) = 0
        End If

        Dim _var() As Byte = {&H6, &HB}

        With cmd
            .Args.Clear()
            .Args.Add(_var)
            .Args.Add(avv)

            ' 20130403 Necessario in quanto in ExecuteVarWrite non ho tcmd.PortIndex utile
            ' per reperire il ProtocolConfig corretto (uno a caso...)
            .ProtocolConfig = _vars.ItemFromID(tmpCommand).ProtocolConfig
        End With
        cmd.DriverRequest(_tce)
    End Sub

    ''' <summary>
    ''' Sends 1 or 0 with the protocol settings of the VAR_FIXED_MODE variable; ReadFixedMode reads
    ''' it back.
    ''' </summary>
    Protected Sub WriteFixedMode(ByVal cmd As TaskCommand, ByVal fisso As Boolean)
        Dim tmpCommand As VARS_SM1W = VARS_SM1W.VAR_FIXED_MODE

        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim avv(0) As Byte

        If fisso Then
            avv(0) = 1
        Else
            avv(0) = 0
        End If

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_FIXED_MODE))
            .Args.Add(avv)

            ' 20130403 Necessario in quanto in ExecuteVarWrite non ho tcmd.PortIndex utile
            ' per reperire il ProtocolConfig corretto (uno a caso...)
            .ProtocolConfig = _vars.ItemFromID(tmpCommand).ProtocolConfig
        End With
        cmd.DriverRequest(_tce)
    End Sub
    ''' <summary>
    ''' A reply byte of 5 means not fixed. Otherwise any non-zero byte is True, so 2 reads as fixed.
    ''' </summary>
    Protected Sub ReadFixedMode(ByVal cmd As TaskCommand, ByRef Fixed As Boolean)
        SimpleReadRequest(VARS_SM1W.VAR_FIXED_MODE, cmd)
        Dim _val() As Byte = cmd.RtnArgs(0)
        If _val(0) = 5 Then
            Fixed = False
        Else
            Fixed = CBool(_val(0))
        End If
    End Sub

    ''' <summary>
    ''' Reads the connection table with the analog-input read command, an empty second argument and
    ''' a byte 1. The raw reply, which may be Nothing or empty, is returned through Tab; NetRequest
    ''' treats each of its bytes as the address of a connected device.
    ''' </summary>
    Protected Sub ReadTab(ByVal cmd As TaskCommand, ByRef Tab() As Byte)

        With cmd
            .Args.Clear()
            .Args.Add(ReadCommands(VARS_SM1W.VAR_ANALOG_INPUT))
            .Args.Add(Nothing)
            .Args.Add(CByte(1))
        End With
        cmd.DriverRequest(New TaskCommandEventArgs(cmd))

        Dim _val() As Byte = cmd.RtnArgs(0)
        Tab = _val

    End Sub

    ''' <summary>
    ''' Called for each sibling when a table is passed on. SerialNumber is the matching byte as
    ''' text, or "-1"; DeviceAddress is the device that read the table. A match with this device's
    ''' address connects it at once and resets the miss count. A miss keeps it connected until
    ''' CONNECTED_DELAY misses in a row, then disconnects it. While connected, the gateway address
    ''' is published as the number after "COM"; otherwise it is 0.
    ''' </summary>
    Public Overrides Sub SetDeviceConnected(SerialNumber As String, DeviceAddress As String)

        mDeviceConnectedTimeStamp = Now
        mDeviceConnectedFirstReadAddress = DeviceAddress

        If MyBase.Address = SerialNumber Then
            mConnDelay = 0
            mDeviceConnected = True
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DEVICE_CONNECTED, True)
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_GATEWAY_ADDRESS, GetNodeAddress())
        ElseIf mConnDelay >= CONNECTED_DELAY Then
            mDeviceConnected = False
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DEVICE_CONNECTED, False)
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_GATEWAY_ADDRESS, 0)
        Else
            mConnDelay += 1
            mDeviceConnected = True
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DEVICE_CONNECTED, True)
            MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_GATEWAY_ADDRESS, GetNodeAddress())
        End If

    End Sub


    ''' <summary>
    ''' Returns the state last set by SetDeviceConnected, without querying the device.
    ''' </summary>
    Public Overloads Overrides Function GetDeviceConnected() As Boolean
        Return mDeviceConnected
    End Function

    ''' <summary>
    ''' Takes the text between the first and second "COM" in the parent address and converts it to
    ''' Integer: "COM4" splits into "" and "4", giving 4. The address must contain "COM" followed by
    ''' digits.
    ''' </summary>
    Private Function GetNodeAddress() As Integer
        Dim separator(0) As String
        separator(0) = "COM"
        Dim strs = _parent.Parent.Address.Split(separator, System.StringSplitOptions.None)

        Return strs(1)
    End Function

    ''' <summary>
    ''' Reads six reply bytes: year after 2000, month, day, hour, minute and second. Bytes that form
    ''' an invalid date make the Date constructor throw.
    ''' </summary>
    Protected Overrides Sub ReadDLTime(cmd As TaskCommand, ByRef theDateTime As Date)

        SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)

        Dim _val() As Byte = cmd.RtnArgs(0)

        theDateTime = New Date(2000 + _val(0), _val(1), _val(2), _val(3), _val(4), _val(5))
    End Sub

    ''' <summary>
    ''' Sends a three-byte frame holding the first two bytes of EST followed by a zero; EST must
    ''' have at least two bytes.
    ''' </summary>
    Protected Sub WriteEst(cmd As TaskCommand, EST() As Byte)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(2) As Byte

        _val(0) = EST(0)
        _val(1) = EST(1)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_INPUTBIT_1))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub
    ''' <summary>
    ''' Single-byte calibration write; CByte throws OverflowException for values outside 0 to 255.
    ''' </summary>
    Protected Sub WriteCalibr(cmd As TaskCommand, Calibration As Integer)
        Dim _tce As New TaskCommandEventArgs(cmd)

        Dim _val(0) As Byte

        _val(0) = CByte(Calibration)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS))
            .Args.Add(_val)
        End With
        cmd.DriverRequest(_tce)

    End Sub

#Region "Logging"
    ''' <summary>
    ''' Exposes a few device settings by name; any unknown name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "FromFile"
                Return mFromFile
            Case "DeviceModel"
                Return "SM1WEASYLINK"
            Case "AddressDriver"
                Return MyBase.Address
            Case "VersionOld"
                Return VersionOld
            Case "AutomaticMission"
                Return _AutomaticMission
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Only AutomaticMission can be set. The value is converted to Boolean and stored in the
    ''' parent's settings under this device's address, where Init reloads it.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        Select Case Name
            Case "AutomaticMission"
                _AutomaticMission = Value
                _parent.Parent.Settings.SetVal(Address, "AutomaticMission", _AutomaticMission)
        End Select
    End Sub
#End Region
#Region "Public properties"
    ''' <summary>
    ''' Looks a variable up by name and returns one of its properties. Only the listed IDs answer;
    ''' all others, and any exception, return Nothing. The structured values of realtime params,
    ''' mission properties and printer data are serialised with ObjectToBytes, the form that
    ''' ExecuteVarWrite turns back into objects with BytesToObject.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim myVar As Var = Vars.ItemFromID(VarName)

            Select Case CType(myVar.Address.EnumID, VARS_SM1W)

                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_PACCHETTI_RICEVUTI, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME,
                    VARS_SM1W.VAR_FIXED_MODE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL,
                    VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_MISSION_PROPERTIES
                    Select Case PropName
                        Case "VarMon"
                            Return CShort(myVar.VarMon)
                        Case "Value"
                            If CType(myVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_REALTIME_PARAMS Or
                                CType(myVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_MISSION_PROPERTIES Or
                                CType(myVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_OUT_PARAMS Then
                                Return ObjectToBytes(myVar.Value)
                            Else
                                Return myVar.Value
                            End If
                        Case "PolledValueAcquired"
                            Return myVar.PolledValueAcquired
                        Case "Interval"
                            Return myVar.Interval
                        Case "ValueIsValid"
                            Return myVar.ValueIsValid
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
    ''' Only VarMon and Interval of VAR_DL_TIME can be set. Other variables or properties, and
    ''' conversion errors, are ignored without notice.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try
            Dim myVar As Var = Vars.ItemFromID(VarName)

            Select Case myVar.Address.EnumID
                Case VARS_SM1W.VAR_DL_TIME
                    Select Case PropName
                        Case "VarMon"
                            myVar.VarMon = CShort(Value)
                        Case "Interval"
                            myVar.Interval = CDbl(Value)
                    End Select
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts an asynchronous read of a variable by name with an empty argument list; unlisted IDs
    ''' return Nothing. A datalogger channel clears _FirstDowload before it is read.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Dim myVar As Var = Vars.ItemFromID(VarName)
        Select Case CType(myVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_PACCHETTI_RICEVUTI, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME,
                    VARS_SM1W.VAR_FIXED_MODE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS,
                    VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_MISSION_PROPERTIES
                Return myVar.Read(New ArrayList)

            Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4, VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_DL_CHANNEL6,
                    VARS_SM1W.VAR_DL_CHANNEL7, VARS_SM1W.VAR_DL_CHANNEL8, VARS_SM1W.VAR_DL_CHANNEL9, VARS_SM1W.VAR_DL_CHANNEL10
                _FirstDowload = False
                Return myVar.Read(New ArrayList)

            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Starts an asynchronous write by name, with the value as the only argument. Mission
    ''' properties and printer data arrive serialised and are turned back into objects first.
    ''' Unlisted IDs return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim myVar As Var = Vars.ItemFromID(VarName)

        Select Case CType(myVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_IS_FIRST_TIME, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_FIXED_MODE,
                    VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS, VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_AVVIO,
                    VARS_SM1W.VAR_MISSION_PROPERTIES, VARS_SM1W.VAR_SENSOR_TYPE
                Dim L As New ArrayList
                If CType(myVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_MISSION_PROPERTIES Or CType(myVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_OUT_PARAMS Then
                    L.Add(BytesToObject(Value))
                Else
                    L.Add(Value)
                End If
                Return myVar.Write(L)
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Mission status comes from reading VAR_REALTIME_PARAMS, whose status read in NetRequest
    ''' refreshes _status.
    ''' </summary>
    Public Overrides Function ReadMissionStatus() As TaskAsyncResult
        Return ExecuteVarRead("VAR_REALTIME_PARAMS")
    End Function

    ''' <summary>
    ''' State 1 in the last decoded block means a mission is running.
    ''' </summary>
    Public Overrides Function MissionInProgress() As Boolean
        If _status Is Nothing Then
            Return False
        Else
            If _status.State = 1 Then Return True Else Return False
        End If
    End Function

    ''' <summary>
    ''' True when the last decoded block reported samples in RAM or in flash.
    ''' </summary>
    Public Overrides Function MissionToDownload() As Boolean
        If _status Is Nothing Then
            Return False
        Else
            If _status.RamSamples > 0 Or _status.FlashSamples > 0 Then Return True Else Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing; this method queues no erase.
    ''' </summary>
    Public Overrides Function ClearMemory() As TaskAsyncResult
        Return Nothing
    End Function
#End Region

    Protected Overrides Function ClientListenerInstance(configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the device window from the UI library on every access and initialises it with this
    ''' device.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance As iDeviceWindow
        Get
            Dim _device As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WEASYLINK")
            _device.Init("", Me, Me)
            Return _device
        End Get
    End Property

    ''' <summary>
    ''' Creates every variable of the device in the var collection, reusing TheVarAddress and
    ''' changing only ID and EnumID before each Add. Short operations first get at least 300 ms
    ''' between requests and a 5000 ms read timeout, and every variable copies those settings.
    ''' Variables created before DataloggerSupported is switched on have no datalogger; current, lux
    ''' and the ten channels have one. When simulating, stored datalogger blocks and identity values
    ''' are loaded from the simulation file.
    ''' </summary>
    Protected Overrides Sub CreateVars(TheVarAddress As VarAddress)

        Dim _var As Var
        Dim _cfg As VarConfig

        _cfg = New VarConfig

        With _parent.Parent.Driver

            With .DefaultShortOperation
                ' 20130403 Aumento a 300 il timeout minimo tra le comunicazioni ...
                If .Timeouts.BetweenRequestsMsecs < 300 Then .Timeouts.BetweenRequestsMsecs = 300
                '..e anche il valore minimo per i timeout di lettura
                If .Timeouts.ReadTimeoutMsecs < 5000 Then .Timeouts.ReadTimeoutMsecs = 5000
            End With

            With .DefaultLongOperation

            End With

            ' 20130207 Linee di controllo del modem...
            Dim myNetConfig As NetConfig = TheVarAddress.NetConfig
            ' DTR and RTS are enabled on the port before any variable is added with this net
            ' config.
            With myNetConfig
                .Port.DTREnabled = True
                .Port.RTSEnabled = True
            End With
            TheVarAddress.NetConfig = myNetConfig

            ' Impostazione di varconfig per tutti i device SM1W -------
            _cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = _cfg

            ' VAR_FIRMWARE_VERSION 

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_SERIAL_NUMBER

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_AVVIO

            TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_ADDRESS

            TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_DL_TIME

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_DL_TRIGGERTIME

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)
            ' VAR_RF_CHANNEL
            TheVarAddress.ID = VARS_SM1W.VAR_RF_CHANNEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RF_CHANNEL

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_SCHANNEL


            TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)
            'VAR_CHANNELS
            TheVarAddress.ID = VARS_SM1W.VAR_CHANNELS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CHANNELS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_REALTIME_PARAMS

            TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_STATUS

            TheVarAddress.ID = VARS_SM1W.VAR_STATUS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_STATUS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_PACCHETTI_RICEVUTI

            TheVarAddress.ID = VARS_SM1W.VAR_PACCHETTI_RICEVUTI.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_PACCHETTI_RICEVUTI

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_IS_FIRST_TIME

            TheVarAddress.ID = VARS_SM1W.VAR_IS_FIRST_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_IS_FIRST_TIME

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_MISSION_PROPERTIES

            TheVarAddress.ID = VARS_SM1W.VAR_MISSION_PROPERTIES.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_MISSION_PROPERTIES

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_OUT_PARAMS

            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_FIXED_MODE

            TheVarAddress.ID = VARS_SM1W.VAR_FIXED_MODE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIXED_MODE

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_ANALOG_INPUT

            TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_DEVICE_CONNECTED
            TheVarAddress.ID = VARS_SM1W.VAR_DEVICE_CONNECTED.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DEVICE_CONNECTED

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' Kept for the connection gating in NetRequest, which reads its VarMon.
            _ConnVar = _var

            ' VAR_GATEWAY_ADDRESS
            TheVarAddress.ID = VARS_SM1W.VAR_GATEWAY_ADDRESS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_GATEWAY_ADDRESS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            ' VAR_SENSOR_TYPE
            TheVarAddress.ID = VARS_SM1W.VAR_SENSOR_TYPE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SENSOR_TYPE

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_INPUTBIT_1

            TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_1.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_1

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'VAR_CALIBRATION_PARAMS
            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            'Variabili con supporto al datalogger
            _cfg.DataloggerSupported = True
            ' Variables added from this point on carry datalogger support.
            TheVarAddress.VarConfig = _cfg

            ' VAR_CURRENT
            TheVarAddress.ID = VARS_SM1W.VAR_CURRENT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CURRENT

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)

            ' VAR_LUX
            TheVarAddress.ID = VARS_SM1W.VAR_LUX.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_LUX

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED)

            ' VAR_DL_CHANNEL1
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            ' Channel variables are also marked as not yet downloaded.
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)
            ' VAR_DL_CHANNEL2
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_CHANNEL3
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL3.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL3

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_CHANNEL4
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL4.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL4

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_CHANNEL5

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL5.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL5

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_channel6

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL6.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL6

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_ channel 7

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL7.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL7

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_ channel 8

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL8.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL8

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_ channel 9

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL9.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL9

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' VAR_DL_ channel 10

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL10.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL10

            _var = _vars.Add(Me, TheVarAddress)
            _var.ProtocolConfig.GetValuesFrom(.DefaultShortOperation)
            CType(_var, Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED Or VAR_VALUE_BEHAVIOUR.VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED)

            ' Simulation loads a serialised container from the simulating settings file and queues
            ' its blocks on the variables with IDs 62 and 63. Any failure is ignored and leaves
            ' those variables without blocks.
            If TheVarAddress.NetConfig.Simulating Then
                Try
                    Try
                        Dim c310_container As New C310_Container
                        c310_container = BytesToObject(My.Computer.FileSystem.ReadAllBytes(TheVarAddress.NetConfig.SimulatingSettings))

                        Dim var_log_temp As Internal.iVarToDriver = _vars.ItemFromID(62)
                        If c310_container.LogTemp.Count > 0 Then
                            For i = 0 To c310_container.LogTemp.Count - 1
                                var_log_temp.EnqueueDataLoggerBlock(c310_container.LogTemp(i))
                            Next
                        End If

                        Dim var_log_hum As Internal.iVarToDriver = _vars.ItemFromID(63)
                        If c310_container.LogHum.Count > 0 Then
                            For i = 0 To c310_container.LogHum.Count - 1
                                var_log_hum.EnqueueDataLoggerBlock(c310_container.LogHum(i))
                            Next
                        End If

                        SerialNumber = c310_container.SerialNumber
                        Trigger = c310_container.Trigger
                    Catch ex As Exception
                    End Try
                Catch ex As Exception
                End Try
            End If
        End With

    End Sub


    ''' <summary>
    ''' Sets the device identity and forces the port settings by port type: 4800 baud, 8 data bits,
    ''' no parity and one stop bit on serial and ACH_CS ports, and 9600 baud on USB CDC; other types
    ''' are left untouched. It then hands the address to InitBase. AutomaticMission is reloaded from
    ''' the parent's settings after InitBase and defaults to False.
    ''' </summary>
    Public Overrides Sub Init(TheParent As Global.CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)
        _deviceType = DEVICE_TYPE.DT_SM1WEASYLINK
        _deviceModel = DEVICE_MODEL_SM1W.DM_EASYLINK.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_EASYLINK
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim myNetConfig As NetConfig = TheVarAddress.NetConfig

        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_ACH_CS Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL_COM Then
            myNetConfig.Port.Settings = New COMMSettings(4800, 8, Parity.None, StopBits.One).ToString()
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_USB_CDC Then
            myNetConfig.Port.Settings = New COMMSettings(9600, 8, Parity.None, StopBits.One).ToString()
        End If

        TheVarAddress.NetConfig = myNetConfig
        MyBase.InitBase(TheParent, TheVarAddress)
        Name = "Smart1 EASYLINK" & TheVarAddress.FullFriendlyAddress
        'reload settings
        _AutomaticMission = _parent.Parent.Settings.GetVal(Address, "AutomaticMission", False)
    End Sub

    Protected Overrides Sub Terminate()
    End Sub

End Class
