' Connects one wired Smart1 URT485 device on a serial line to the CALRAVEL device model. It
' exposes the device's identity, sensor, calibration and datalogger values as Var objects. ReadVar
' and WriteVar turn each variable request into a queued TaskSM1W, and ReadTasksAreLinked tells the
' queue which reads one exchange can serve. NetRequest later runs each task against the driver,
' decodes the reply (sensor values arrive as PIC-format floats converted through CommonSM1W.value)
' and stores results with SetVarValueByNetRequestEx. Datalogger memory is walked block by block in
' ReadDataloggerTemp and fed into the channel variables with IDs 62 and 63. Init must fix the
' serial settings before InitBase, and CreateVars builds the real or simulated variable set.
Imports CALRAVEL.Tasks
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Drivers
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Devices
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Vars.Classes
Imports CALRAVEL.Services.Core
Imports CALRAVEL.Generic
Imports System.Threading
Imports CALRAVEL.Devices.DevicesSM1WURT485
Imports StruttureDati.Datalogger
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports TaskCommand = CALRAVEL.Tasks.TaskCommand

Public Class DeviceSM1WURT485
    Inherits DeviceSM1W


    'declare flag da Initbase
    Private _FirstDowload As Boolean = True
    ''' <summary>
    ''' _FirstTime is True until the first datalogger channel poll reaches NetRequest; from then on
    ''' VarIDDL decides which channel's polls trigger a download.
    ''' </summary>
    Private _FirstTime As Boolean = True
    ''' <summary>
    ''' Holds VAR_NONE until the first datalogger poll, then keeps the id of that first channel for
    ''' the life of this object, so polls for the other channel are skipped.
    ''' </summary>
    Private VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE

    ''' <summary>
    ''' Decoded datalogger blocks are enqueued into the channel variables only while this is empty.
    ''' When it holds text, ReadDataloggerTemp still walks and decodes the memory but does not
    ''' enqueue the blocks.
    ''' </summary>
    Protected mFileName As String = ""

    ''' <summary>
    ''' Milliseconds (20 s) that ReadDataloggerTemp sleeps before restarting a download after a
    ''' single-byte &amp;HFF reply.
    ''' </summary>
    Private Const WAITING_TIME As Integer = 20000

    ''' <summary>
    ''' Tells the task queue whether two read tasks can be served together. For the monitor/read
    ''' actions, two tasks on the same variable are linked, and so are any two from the listed
    ''' sensor and status variables. For the polled-value and var-monitor actions, the same variable
    ''' or the two datalogger channels are linked. Every other pair, including a monitor task paired
    ''' with a polled-value task, returns False. Example: READ_VAR on VAR_URT_TEMPERATURE with
    ''' ADD_OR_SUBSTITUTE_VAR_MON on VAR_URT_DEWPOINT is linked, which fits NetRequest refreshing
    ''' all four URT values from one request.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, TASK_ACTION.READ_VAR
                Select Case task2.Command.Action
                    Case TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, TASK_ACTION.READ_VAR
                        Dim id1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim id2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                        If id1 = id2 Then Return True
                        Select Case id1
                            ' Both ids must come from this same list; a listed id paired with an
                            ' unlisted one falls through to False.
                            Case VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED,
                                 VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, VARS_SM1W.VAR_URT_TEMPERATURE,
                                 VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, VARS_SM1W.VAR_URT_DEWPOINT, VARS_SM1W.VAR_URT_HEATHER_STATUS, VARS_SM1W.VAR_URT232_OUT1_PARAMS,
                                 VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING, VARS_SM1W.VAR_CO2, VARS_SM1W.VAR_PUMP
                                Select Case id2
                                    Case VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED,
                                         VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, VARS_SM1W.VAR_URT_TEMPERATURE,
                                         VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, VARS_SM1W.VAR_URT_DEWPOINT, VARS_SM1W.VAR_URT_HEATHER_STATUS, VARS_SM1W.VAR_URT232_OUT1_PARAMS,
                                         VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING, VARS_SM1W.VAR_CO2, VARS_SM1W.VAR_PUMP
                                        Return True
                                End Select

                        End Select
                End Select
            ' The two channels are grouped because NetRequest downloads for one channel id only,
            ' the first one polled, and that single download republishes both channel variables.
            Case TASK_ACTION.GET_SINGLE_POLLED_VALUE, TASK_ACTION.VAR_MON
                Select Case task2.Command.Action
                    Case TASK_ACTION.GET_SINGLE_POLLED_VALUE, TASK_ACTION.VAR_MON
                        Dim id1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim id2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                        If id1 = id2 Then Return True
                        Select Case id1
                            Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                Select Case id2
                                    Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                        Return True
                                End Select

                        End Select
                End Select
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Queues an asynchronous read task at NORMAL priority and returns its TaskAsyncResult; the
    ''' device exchange itself happens later in NetRequest. Each listed variable is queued as
    ''' ADD_OR_SUBSTITUTE_VAR_MON, except the two datalogger channels. Those are queued as
    ''' GET_SINGLE_POLLED_VALUE so they take the download path. Any other id throws NOT_SUPPORTED
    ''' before anything is queued.
    ''' </summary>
    Protected Overrides Function ReadVar(var As Var, args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        ' Every task is bound to the driver two levels up the parent chain, the same driver
        ' CreateVars takes its protocol defaults from.
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_FIRMWARE_VERSION
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_INPUTBIT_1
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_IS_FIRST_TIME
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_TIME
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_TRIGGERTIME
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_METEO_OW_WIND_SPEED
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_METEO_CSDX_PRESSURE
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT_TEMPERATURE
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT_DEWPOINT
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT_HEATHER_STATUS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_REALTIME_PARAMS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_SETUP_PARAMS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_ADDRESS
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_AVVIO 'ah ah ah che furbo
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_CO2
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_PUMP
                task = New TaskSM1W(TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            ' A polled-value task reaches the GET_SINGLE_POLLED_VALUE branch of NetRequest, which
            ' runs ReadDataloggerTemp instead of a single register read.
            Case VARS_SM1W.VAR_DL_CHANNEL1
                task = New TaskSM1W(TASK_ACTION.GET_SINGLE_POLLED_VALUE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_CHANNEL2
                task = New TaskSM1W(TASK_ACTION.GET_SINGLE_POLLED_VALUE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Queues a VAR_WRITE task at NORMAL priority and hands the args list to the task unchanged;
    ''' NetRequest later takes the new value from its first element. Ids not listed throw
    ''' NOT_SUPPORTED, so a variable must appear both here and in the VAR_WRITE branch of NetRequest
    ''' to be writable.
    ''' </summary>
    Protected Overrides Function WriteVar(var As Var, args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_INPUTBIT_1
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_IS_FIRST_TIME
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_TIME
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_TRIGGERTIME
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_OUT_PARAMS
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_ADDRESS
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_AVVIO
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_PUMP
                task = New TaskSM1W(TASK_ACTION.VAR_WRITE, Me.Parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(task, TASK_PRIORITY.NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "WriteVar - invalid variable")
        End Select
    End Function

    ''' <summary>
    ''' This override does nothing; variable values are set from NetRequest.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs a queued task on the worker side. It branches first on the action and then on the
    ''' variable id, performs the device exchange through the helpers below, and stores the result
    ''' with SetVarValueByNetRequestEx. Any action or id not handled here throws NOT_SUPPORTED. The
    ''' DirectCast requires args.Command to be a TaskCommand and throws InvalidCastException
    ''' otherwise.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As TaskCommand = DirectCast(args.Command, TaskCommand)
        Select Case cmd.Action
            Case TASK_ACTION.ADD_OR_SUBSTITUTE_VAR_MON, TASK_ACTION.READ_VAR
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        ' Identity strings and the address are read into locals through the
                        ' helpers' ByRef parameters and only then published.
                        Dim strValue As String = String.Empty
                        ReadModel(cmd, strValue)
                        SetVarValueByNetRequestEx(cmd.Var, strValue)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim strValue As String = String.Empty
                        ReadFirmware(cmd, strValue)
                        SetVarValueByNetRequestEx(cmd.Var, strValue)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim strValue As String = String.Empty
                        ReadSerialNumber(cmd, strValue)
                        SetVarValueByNetRequestEx(cmd.Var, strValue)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim value As Integer = 0
                        ReadAddr(cmd, value)
                        SetVarValueByNetRequestEx(cmd.Var, value)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim value As Date
                        ReadDLTime(cmd, value)
                        SetVarValueByNetRequestEx(cmd.Var, value)
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim value As Double
                        ReadDLTriggerTime(cmd, value)
                        SetVarValueByNetRequestEx(cmd.Var, value)

                    ' One request answers all four URT values, so a task for any one of them
                    ' refreshes all four variables at once. Dew point is not read from the device;
                    ' ReadOgniC computes it from the decoded temperature and humidity.
                    Case VARS_SM1W.VAR_URT_TEMPERATURE, VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, VARS_SM1W.VAR_URT_DEWPOINT, VARS_SM1W.VAR_URT_HEATHER_STATUS
                        Dim Temperature, RelativeHumidity, DewPoint As Single
                        Dim HeatherStatus As Boolean
                        ReadOgniC(cmd, Temperature, RelativeHumidity, DewPoint, HeatherStatus)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, Temperature)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, RelativeHumidity)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_DEWPOINT, DewPoint)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_HEATHER_STATUS, HeatherStatus)

                    ' In simulation nothing is read and the variable keeps its value. If the
                    ' variable already holds a RealTimeURT, that object is reused and updated in
                    ' place by ReadRealTimeURT; otherwise a new one is filled.
                    Case VARS_SM1W.VAR_REALTIME_PARAMS
                        If Not CBool(cmd.Var.Address.NetConfig.Simulating) Then
                            Dim Temp As RealTimeURT = TryCast(cmd.Var.Value, RealTimeURT)
                            If Temp Is Nothing Then Temp = New RealTimeURT
                            ReadRealTimeURT(cmd, Temp)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, Temp)
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "undefined Var")
                End Select
            Case TASK_ACTION.GET_SINGLE_POLLED_VALUE, TASK_ACTION.VAR_MON
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    ' The first channel polled fixes VarIDDL for the life of this object. Polls
                    ' for the other channel leave through Exit Select without touching the device,
                    ' so one download runs per poll cycle instead of one per channel.
                    Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                        If _FirstTime = True Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1W)

                        Else
                            If VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1W) Then

                            Else
                                Exit Select
                            End If
                        End If

                        ' Reached on the very first channel poll and on each later poll of the
                        ' channel stored in VarIDDL.
                        ReadDataloggerTemp(cmd)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "undefined Var")
                End Select
            ' Each write first converts cmd.Args(0) to the variable's type, because the helper
            ' then clears cmd.Args and rebuilds it for the driver. The converted value is stored
            ' as the new variable value once the helper returns. A failed CInt, CDate, CDbl, CBool
            ' or DirectCast conversion throws out of this method.
            Case TASK_ACTION.VAR_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' In simulation the serial-number write is skipped entirely and the
                        ' variable is left unchanged.
                        If Not CBool(cmd.Var.Address.NetConfig.Simulating) Then
                            Dim value As String = cmd.Args(0).ToString
                            WriteSerialNumber(cmd, value)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, value)
                        End If
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim value As Integer = CInt(cmd.Args(0))
                        WriteAddr(cmd, value)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, value)
                    Case VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
                        Dim value As Integer = CInt(cmd.Args(0))
                        Writezero(cmd, value)
                        ' Writezero does not send this value to the device, but the converted
                        ' argument is still stored as the variable value.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, value)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim value As Date = CDate(cmd.Args(0))
                        WriteDLTime(value, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, value)
                    Case VARS_SM1W.VAR_AVVIO ' Dio ce la mandi buona
                        Dim value As Integer = CInt(cmd.Args(0))
                        WriteAvvio(cmd, value)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, value)
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim value As Double
                        value = CDbl(cmd.Args(0))
                        WriteDLTriggerTime(value, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, value)
                    Case VARS_SM1W.VAR_IS_FIRST_TIME
                        Dim value As Boolean
                        value = CBool(cmd.Args(0))
                        WriteFirst(cmd, value)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_IS_FIRST_TIME, value)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim value As Boolean
                        ' The Boolean becomes a one-byte payload in WriteMinMax, 1 for True and 0
                        ' for False.
                        value = CBool(cmd.Args(0))
                        WriteMinMax(cmd, value)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, value)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim value As PressureCalib
                        ' The argument must already be a PressureCalib object; ExecuteVarWrite
                        ' rebuilds it from serialized bytes before queueing, so callers going
                        ' through that method pass bytes.
                        value = DirectCast(cmd.Args(0), PressureCalib)
                        WriteCalib(cmd, value)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, value)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NOT_SUPPORTED, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Reads the URT sensor frame with one SimpleReadRequest and decodes the byte array left in
    ''' cmd.RtnArgs(0). Bytes 0–3 are the temperature and bytes 4–7 the relative humidity, each a
    ''' 4-byte PIC float converted by PicFloattoPC, and byte 8 is the heater flag. The frame must
    ''' therefore be at least 9 bytes long. Dew point is derived by DewPointOf from the two decoded
    ''' values.
    ''' </summary>
    Private Sub ReadOgniC(ByVal cmd As TaskCommand, ByRef temperature As Single, ByRef relativeHumidity As Single, ByRef dewPoint As Single, ByRef heatherStatus As Boolean)
        Dim TempTab(3) As Byte
        Dim HumTab(3) As Byte
        SimpleReadRequest(VARS_SM1W.VAR_URT_TEMPERATURE, cmd)

        Dim obj As Byte() = DirectCast(cmd.RtnArgs(0), Byte())
        For i As Integer = 0 To 3
            TempTab(i) = obj(i)
            HumTab(i) = obj(i + 4)
        Next

        With CommonSM1W.value
            temperature = .PicFloattoPC(TempTab)
            relativeHumidity = .PicFloattoPC(HumTab)
            .DewPointOf(relativeHumidity, temperature, dewPoint)
        End With

        ' Any nonzero byte means heater on: 0 gives False, while 1 or 255 gives True.
        heatherStatus = (obj(8) <> 0)

    End Sub

    ''' <summary>
    ''' Decodes the real-time frame into rt: bytes 0–3 are temperature and bytes 4–7 humidity as PIC
    ''' floats, byte 8 is State, byte 9 is First and byte 10, when present, is Type. The caller's
    ''' object is filled field by field, so NetRequest sees the update in the object it passed.
    ''' </summary>
    Protected Sub ReadRealTimeURT(ByVal cmd As TaskCommand, ByRef rt As RealTimeURT)
        SimpleReadRequest(VARS_SM1W.VAR_REALTIME_PARAMS, cmd)
        Dim Obj As Byte() = DirectCast(cmd.RtnArgs(0), Byte())
        Dim TempTab(3) As Byte
        Dim HumTab(3) As Byte
        For i As Integer = 0 To 3
            TempTab(i) = Obj(i)
            HumTab(i) = Obj(4 + i)
        Next
        ' Shorter frames carry no type byte. A 10-byte frame leaves Type at 0, while an 11-byte
        ' frame takes it from byte 10.
        If Obj.Length > 10 Then rt.Type = Obj(10) Else rt.Type = 0
        With rt
            .State = Obj(8)
            .First = Obj(9)
            .Temperature = CommonSM1W.value.PicFloattoPC(TempTab)
            .Humidity = CommonSM1W.value.PicFloattoPC(HumTab)
        End With

    End Sub


    ''' <summary>
    ''' Downloads datalogger memory and turns it into timestamped samples for the channel variables.
    ''' ReadEEPROM delivers packets in Data. The first packet of a block starts with an 8-byte
    ''' header: day, month, hour, minute, second, sample step in minutes, block type and block
    ''' length. Later packets are raw payload appended to DataLoggerBuffer until the block length is
    ''' reached, and each complete block is decoded into DLBlock queues. A one-byte reply ends the
    ''' packet loop and decides whether the download ends, resumes or restarts. Cancellation is
    ''' checked after every read and at the end, and throws CANCELED.
    ''' </summary>
    Private Sub ReadDataloggerTemp(ByVal cmd As TaskCommand)
        Dim tt As String = cmd.ToString
        Dim Data() As Byte = Nothing 'dati di 4 bytes per volta
        Dim DataLoggerBuffer(0 To 255) As Byte 'Byte di memoria che Raccoglierà 256byte di DataLogger
        Dim tempo As DateTime 'varibile data dell'ora
        Dim Passo As Double 'qua lo uso nell'ora
        Dim Meteo As DLBlock = Nothing
        Dim Astro As DLBlock = Nothing
        Dim StrA As String
        Dim Length As Byte
        Dim TipoBlocco As Byte 'Data(6) del primo pacchetto del blocco
        Dim LunghezzaBlocco As Byte 'Data(7) = Datalogger Block Length
        Dim Cominciare As Boolean = True
        Dim FirstRead As Boolean = True
        Dim Interrupted As Boolean = False 'lo metto false e lo setto opportunamente nel ciclo
        Dim BlockCounter As Byte = 0
        Dim LoopedInGettingParameters As Integer = 0

        ' The first call on this object only republishes the current values of the two channel
        ' variables and returns; downloading starts with the next poll.
        If _FirstDowload = True Then
            _FirstDowload = False
            Me.SetVarValuesDL(2) ' setta 2 variabili
            Exit Sub
        End If

        Dim stop_do As Boolean
        Do
            ' After a &HC9 reply the loop re-enters at the label without a new ReadEEPROM, so the
            ' packet loop resumes with Data as it stands after WriteDLTime.
            If Interrupted = True Then
                GoTo qua  'forse qua sono passato attraverso la Polling Interrupted
            End If

            ' FirstRead is True on entry and again after an &HFF restart; every read inside the
            ' packet loop passes False.
            ReadEEPROM(cmd, FirstRead, BlockCounter, Data)

            If cmd.Cancel.WaitOne(0, False) Then
                Throw New CALRAVELException(CALRAVEL_ERR.CANCELED)
            End If

qua:
            '----------------------------------------------------------------------------------------------

            Do While Data.Length > 3 'ho un leggi
                ' Cominciare marks that this packet opens a new block and carries the 8-byte
                ' header; it is set again each time a block completes.
                If Cominciare = True Then
                    tempo = DateAndTime.Now
                    ' The header carries no year, so the current two-digit year is prefixed with
                    ' "20". When the block month is 12 and the current month is not, the previous
                    ' year is used instead. Example: polled in January, a December header gets
                    ' last year's digits, giving last December rather than a date eleven months
                    ' ahead.
                    StrA = tempo.ToString("yy")
                    If Data(1) <> DateAndTime.Now.Month Then
                        If Data(1) = 12 Then
                            tempo = DateAndTime.Now
                            tempo = tempo.AddYears(-1)
                            StrA = tempo.ToString("yy")
                        End If
                    End If
                    ' The header order follows the DateTime constructor: Data(0) day, Data(1)
                    ' month, Data(2) hour, Data(3) minute, Data(4) second. A field out of range
                    ' makes the constructor throw ArgumentOutOfRangeException.
                    tempo = New DateTime(CInt("20" & StrA), Data(1), Data(0), Data(2), Data(3), Data(4))
                    ' The step arrives in minutes and is kept in seconds for AddSeconds. A header
                    ' value of 5 gives 300 seconds between samples, and 0 falls back to 30
                    ' seconds.
                    Passo = CDbl(Data(5) * 60)
                    If Passo = 0 Then Passo = 30
                    TipoBlocco = Data(6)
                    LunghezzaBlocco = Data(7)
                    Cominciare = False
                    Length = 0
                    ' Payload after the header goes to the start of the buffer. For a 20-byte
                    ' first packet, bytes 8–19 land in buffer positions 0–11 and Length becomes
                    ' 12.
                    For i As Integer = 0 To Data.Length - 8 - 1
                        DataLoggerBuffer(i) = Data(8 + i)
                    Next
                    Length += Data.Length - 8
                    ' BlockCounter counts the packets of the current block and is passed to each
                    ' ReadEEPROM; it returns to 0 when a block completes or a download restarts.
                    BlockCounter += 1
                Else
                    ' Later packets are appended at the current Length; the buffer has 256 bytes,
                    ' positions 0 to 255.
                    For i As Integer = 0 To Data.Length - 1
                        DataLoggerBuffer(i + Length) = Data(i)
                    Next
                    Length += Data.Length
                    BlockCounter += 1
                End If
                ' Once the collected payload reaches the block length from the header, the block
                ' is decoded and the state is reset, so the next packet is read as a new header.
                If Length >= LunghezzaBlocco Then
                    'scrittura dati nelle tabelle e le metto in quelle che poi visualizzerò e salverò
                    Length = 0 ' riazzero il Lenght
                    Cominciare = True 'è la variabile magica
                    BlockCounter = 0
                    'rimetto 8 pezzi
                    Dim ora As Date = tempo
                    ' Type 1 blocks hold 8 bytes per sample, a temperature float followed by a
                    ' humidity float, split into two DLBlock queues that share the start time and
                    ' step. Example: block length 32 gives End_ 24 and samples at offsets 0, 8, 16
                    ' and 24. They are stamped at the start time and then at one, two and three
                    ' steps later.
                    If TipoBlocco = 1 Then
                        Dim End_ As Integer = LunghezzaBlocco - 8
                        Meteo = New DLBlock(tempo, Passo)
                        Astro = New DLBlock(tempo, Passo)
                        For i As Integer = 0 To End_ Step 8
                            Dim TempTab(3) As Byte
                            Dim HumTab(3) As Byte
                            For i1 As Integer = 0 To 3
                                TempTab(i1) = DataLoggerBuffer(i + i1)
                                HumTab(i1) = DataLoggerBuffer(i + i1 + 4)
                            Next

                            Dim Temperature As Single = CommonSM1W.value.PicFloattoPC(TempTab)
                            Dim Humidity As Single = CommonSM1W.value.PicFloattoPC(HumTab)

                            ' Both queues get the same timestamp for a sample; ora advances by the
                            ' step only after both entries are added.
                            Meteo.Enqueue(New DLEntry(ora, Temperature))
                            Astro.Enqueue(New DLEntry(ora, Humidity))
                            ora = ora.AddSeconds(Passo)
                        Next
                        ' End_ is negative when the block length is below 8, and then no sample
                        ' was decoded and nothing is enqueued. Temperatures go to the variable
                        ' with ID 62 and humidities to ID 63, the same IDs SetVarValuesDL
                        ' republishes.
                        If End_ >= 0 Then
                            If mFileName = "" Then
                                CType(MyBase.Vars.ItemFromID(62), iVarToDriver).EnqueueDataLoggerBlock(Meteo)
                                CType(MyBase.Vars.ItemFromID(63), iVarToDriver).EnqueueDataLoggerBlock(Astro)
                                Meteo = New DLBlock(tempo, Passo)
                                Astro = New DLBlock(tempo, Passo)
                            End If
                        End If
                    Else
                        ' Any other block type holds one 4-byte temperature float per sample, all
                        ' sent to the variable with ID 62. Example: block length 32 gives End_ 28
                        ' and eight samples at offsets 0, 4 and so on up to 28.
                        Dim End_ As Integer = LunghezzaBlocco - 4
                        Meteo = New DLBlock(tempo, Passo)
                        For i As Integer = 0 To End_ Step 4
                            Dim TempTab(3) As Byte
                            For i1 As Integer = 0 To 3
                                TempTab(i1) = DataLoggerBuffer(i + i1)
                            Next

                            Dim Temperature As Single = CommonSM1W.value.PicFloattoPC(TempTab)

                            Meteo.Enqueue(New DLEntry(ora, Temperature))
                            ora = ora.AddSeconds(Passo)
                        Next
                        If End_ >= 0 Then
                            If mFileName = "" Then CType(MyBase.Vars.ItemFromID(62), iVarToDriver).EnqueueDataLoggerBlock(Meteo)
                            Meteo = New DLBlock(tempo, Passo)
                        End If
                    End If
                End If
                '-------------------------------------------------------------------
                ReadEEPROM(cmd, False, BlockCounter, Data)
                '------------------------------------------------------------------

                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.CANCELED)
                End If
            Loop

            ' A one-byte Data is a status that ends the packet loop. &HC9 rewrites the datalogger
            ' time to now and resumes the download, and &HCA ends it. &HFF is counted and either
            ' ends the download, if an &HC9 was already seen, or restarts it from the first read
            ' after a pause. Any other single byte, or a reply of 0, 2 or 3 bytes, ends the
            ' download normally.
            If Data.Length = 1 Then
                Select Case Data(0)
                    Case &HC9
                        'all'ultimo market della giornata presi i dati deve startare
                        WriteDLTime(DateAndTime.Now, cmd, Data)
                        ' The datalogger time was just set to now with Data passed along, and
                        ' Interrupted makes the next pass skip the opening ReadEEPROM and go
                        ' straight to the label.
                        stop_do = False
                        Interrupted = True
                    Case &HCA 'continuo finchè  c'è la ERROR CONDITION
                        stop_do = True
                    Case &HFF
                        ' The 31st &HFF reply in one download throws a plain Exception; by then
                        ' the restarts have slept 30 × 20 s, about ten minutes.
                        LoopedInGettingParameters += 1
                        If LoopedInGettingParameters > 30 Then
                            Throw New Exception("Too Many Polling Interrupts")
                        End If

                        If Interrupted = True Then
                            Dim ttt As CALRAVEL.Vars.Var = Vars.ItemFromID(62)
                            stop_do = True
                        Else
                            ' A restart resets the block state so the next read is treated as the
                            ' start of a fresh block with its header.
                            FirstRead = True 'sono nella prima read delle due
                            stop_do = False
                            Cominciare = True
                            BlockCounter = 0
                            ' The sleep blocks the task thread for the whole WAITING_TIME;
                            ' cancellation is next checked after the following read.
                            Thread.Sleep(WAITING_TIME) 'cominciando ad avere polling interrupt questo aggiungo
                        End If
                    Case Else
                        stop_do = True
                End Select
            Else
                stop_do = True 'nel caso sono arrivato correttamente alla fine

            End If


        Loop Until stop_do = True


        'devo scrivere nelle variabili
        Select Case TipoBlocco
            ' Republishes the channel values according to the type of the last decoded block: type
            ' 1 refreshes both channels and type 2 the first only. If no block was decoded,
            ' TipoBlocco is still 0 and nothing is republished.
            Case 1
                Me.SetVarValuesDL(2)
            Case 2
                Me.SetVarValuesDL(1)
        End Select

        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.CANCELED)
        End If
    End Sub

    ''' <summary>
    ''' Pushes each channel variable's current Value back through SetVarValueByNetRequestEx,
    ''' starting at ID 62. Channels 2 covers IDs 62 and 63, 1 covers 62 alone, and 0 or less does
    ''' nothing.
    ''' </summary>
    Private Sub SetVarValuesDL(ByVal Channels As Integer)

        For i As Integer = 0 To Channels - 1  'ho un bordello di channels
            Dim var2 As Var = Me.Vars.ItemFromID(CType(CType(62 + i, Integer), Short))
            Me.SetVarValueByNetRequestEx(var2, var2.Value)
        Next

    End Sub


    ''' <summary>
    ''' SimpleReadRequest leaves the reply in cmd.RtnArgs(0) as a byte array. Its first byte becomes
    ''' the address, so the result lies between 0 and 255.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As TaskCommand, ByRef Addr As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        Dim obj As Byte() = DirectCast(cmd.RtnArgs(0), Byte())
        Addr = obj(0)
    End Sub

    ''' <summary>
    ''' Writes a one-byte address; CByte throws OverflowException for values outside 0–255 before
    ''' anything is sent. The event args are built from cmd before cmd.Args is replaced with the
    ''' command bytes and the payload.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As TaskCommand, ByVal Addr As Integer)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim TempTab(0 To 0) As Byte
        TempTab(0) = CByte(Addr)
        With cmd
            With .Args
                ' cmd.Args still holds the caller's value here; clearing it leaves exactly two
                ' entries for the driver, the command bytes from WriteCommands followed by the
                ' payload.
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
                .Add(TempTab)
            End With
            ' When the write fails, the address is read back. If that read succeeds the original
            ' error is rethrown. If the read also fails, no exception leaves this method, and
            ' NetRequest goes on to store the new address.
            Try
                .DriverRequest(args)
            Catch ex As Exception
                Dim AddrError As Boolean = False
                Try
                    ' ReadAddr writes into this method's ByVal copy of Addr, so the read-back
                    ' value does not reach the caller.
                    Me.ReadAddr(cmd, Addr)
                    AddrError = True
                Catch ex1 As Exception

                End Try
                If AddrError = True Then
                    Throw ex
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Sends the pressure-zero command with a single payload byte that is always 0; the zero
    ''' parameter plays no part in the frame.
    ''' </summary>
    Protected Sub Writezero(ByVal cmd As TaskCommand, ByVal zero As Integer)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim TempTab(0 To 0) As Byte
        TempTab(0) = 0
        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO))
                .Add(TempTab)
            End With
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Sends the start command with TriggerTime as a one-byte payload; CByte throws outside 0–255.
    ''' The exchange uses the protocol settings of the VAR_AVVIO variable.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As TaskCommand, ByVal TriggerTime As Integer)
        Dim IdVar As VARS_SM1W = VARS_SM1W.VAR_AVVIO
        Dim args As New TaskCommandEventArgs(cmd)
        Dim TempTab(0 To 0) As Byte
        TempTab(0) = CByte(TriggerTime)
        Dim Comandi() As Byte = WriteCommands(VARS_SM1W.VAR_AVVIO)
        With cmd
            With .Args
                .Clear()
                .Add(Comandi)
                .Add(TempTab)
            End With

        End With

        ' The variable's ProtocolConfig is copied onto cmd before DriverRequest, so this exchange
        ' uses the settings CreateVars copied from DefaultShortOperation for that variable.
        cmd.ProtocolConfig = MyBase.Vars.ItemFromID(IdVar).ProtocolConfig
        cmd.DriverRequest(args)


    End Sub

    ''' <summary>
    ''' Sends the first-time flag as payload 1 or 0. The command bytes are the fixed pair 6, 11
    ''' rather than a WriteCommands lookup, so a change to WriteCommands does not affect this write.
    ''' </summary>
    Protected Sub WriteFirst(ByVal cmd As TaskCommand, ByVal avvio As Boolean)
        Dim IdVar As VARS_SM1W = VARS_SM1W.VAR_IS_FIRST_TIME
        Dim args As New TaskCommandEventArgs(cmd)
        Dim temp() As Byte = Nothing
        Dim TempTab(0 To 0) As Byte
        If avvio = True Then
            TempTab(0) = 1
        Else
            TempTab(0) = 0
        End If
        temp = {6, 11}

        With cmd
            With .Args
                .Clear()
                .Add(temp)
                .Add(TempTab)
            End With
        End With
        cmd.ProtocolConfig = MyBase.Vars.ItemFromID(IdVar).ProtocolConfig
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Same frame shape as WriteFirst, but the command bytes come from WriteCommands for
    ''' VAR_OUT_PARAMS; the payload is 1 for True and 0 for False.
    ''' </summary>
    Protected Sub WriteMinMax(ByVal cmd As TaskCommand, ByVal MinMax As Boolean)
        Dim IdVar As VARS_SM1W = VARS_SM1W.VAR_OUT_PARAMS
        Dim args As New TaskCommandEventArgs(cmd)
        Dim TempTab(0 To 0) As Byte
        If MinMax = True Then
            TempTab(0) = 1
        Else
            TempTab(0) = 0
        End If
        Dim Write As Byte() = Me.WriteCommands(VARS_SM1W.VAR_OUT_PARAMS)
        With cmd
            With .Args
                .Clear()
                .Add(Write)
                .Add(TempTab)
            End With
        End With

        cmd.ProtocolConfig = MyBase.Vars.ItemFromID(IdVar).ProtocolConfig
        cmd.DriverRequest(args)

    End Sub

    ''' <summary>
    ''' Packs a PressureCalib into an 11-byte payload. PMin goes as a PIC float in bytes 0–3, PMax
    ''' in bytes 4–7, Filter as a high byte then low byte in bytes 8–9, and byte 10 stays 0.
    ''' Example: Filter 300 gives 300 \ 256 = 1 and 300 Mod 256 = 44, so bytes 8–9 are 1 and 44. A
    ''' Filter outside 0–65535 makes CByte throw before sending. pr is ByRef but is not modified.
    ''' The method is Overridable, so a derived device can replace the layout.
    ''' </summary>
    Protected Overridable Sub WriteCalib(ByVal cmd As TaskCommand, ByRef pr As PressureCalib)
        Dim IdVar As VARS_SM1W = VARS_SM1W.VAR_CALIBRATION_PARAMS
        Dim args As New TaskCommandEventArgs(cmd)
        Dim TempTab(0 To 10) As Byte
        Dim VarTemp(0 To 3) As Byte
        CommonSM1W.value.SinglePCtoPicFloat(pr.PMin, VarTemp)
        Dim VarHum(0 To 3) As Byte
        CommonSM1W.value.SinglePCtoPicFloat(pr.PMax, VarHum)
        Dim FiltC(0 To 2) As Byte
        For i As Integer = 0 To 3
            TempTab(0 + i) = VarTemp(i)
            TempTab(4 + i) = VarHum(i)
        Next
        TempTab(8) = CByte(pr.Filter \ 256)
        TempTab(9) = CByte(pr.Filter Mod 256)
        Dim Write As Byte() = Me.WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS)
        With cmd
            With .Args
                .Clear()
                .Add(Write)
                .Add(TempTab)
            End With
        End With

        cmd.ProtocolConfig = MyBase.Vars.ItemFromID(IdVar).ProtocolConfig
        cmd.DriverRequest(args)


    End Sub


    ''' <summary>
    ''' Only "DeviceModel" and "AddressDriver" are known, and any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WURT485"
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Setting a log value has no effect on this device.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
    End Sub

    ''' <summary>
    ''' Returns a property of a variable looked up by name, for the listed ids only. Value of the
    ''' real-time and calibration variables is returned as bytes from BinSerializeEx.ObjectToBytes;
    ''' other values are returned as stored. Unknown property names, unlisted variables and any
    ''' exception during lookup all yield Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        Try
            Dim Var As Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(Var.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER,
                     VARS_SM1W.VAR_FIRMWARE_VERSION,
                     VARS_SM1W.VAR_DL_TIME,
                     VARS_SM1W.VAR_DL_TRIGGERTIME,
                     VARS_SM1W.VAR_REALTIME_PARAMS,
                     VARS_SM1W.VAR_CALIBRATION_PARAMS,
                     VARS_SM1W.VAR_ADDRESS,
                     VARS_SM1W.VAR_AVVIO
                    Select Case PropName
                        Case "VarMon"
                            Return CType(Var.VarMon, Int16)
                        Case "Value"
                            If CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_REALTIME_PARAMS Or CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Then
                                Return BinSerializeEx.ObjectToBytes(Var.Value)
                            Else
                                Return Var.Value
                            End If
                        Case "PolledValueAcquired"
                            Return Var.PolledValueAcquired
                        Case "Interval"
                            Return Var.Interval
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
    ''' Only VarMon and Interval of VAR_DL_TIME can be set; other variables and properties are
    ''' ignored. Any exception, including a failed CShort or CDbl conversion, is swallowed with no
    ''' result reported.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try

            Dim Var As Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(Var.Address.EnumID, VARS_SM1W)

                Case VARS_SM1W.VAR_DL_TIME
                    Select Case PropName
                        Case "VarMon"
                            Var.VarMon = CShort(Value)
                        Case "Interval"
                            Var.Interval = CDbl(Value)
                    End Select


            End Select


        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Starts a read by variable name and returns its TaskAsyncResult, or Nothing for ids outside
    ''' the list. Each listed id also has a ReadVar case; the two datalogger channels are included,
    ''' so a named read can start a download.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult

        Dim Var As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER,
                 VARS_SM1W.VAR_FIRMWARE_VERSION,
                 VARS_SM1W.VAR_DL_TIME,
                 VARS_SM1W.VAR_DL_TRIGGERTIME,
                 VARS_SM1W.VAR_REALTIME_PARAMS,
                 VARS_SM1W.VAR_ADDRESS,
                 VARS_SM1W.VAR_DL_CHANNEL1,
                 VARS_SM1W.VAR_DL_CHANNEL2

                Return Var.Read(New ArrayList)

            Case Else

                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Starts a write by variable name, and each listed id also has a WriteVar case. Calibration
    ''' values arrive as bytes and are rebuilt with BinSerializeEx.BytesToObject, mirroring
    ''' GetVarProp, so NetRequest can DirectCast them to PressureCalib. Every other value is passed
    ''' as given. Unlisted ids return Nothing without writing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult

        Dim Var As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER,
                 VARS_SM1W.VAR_IS_FIRST_TIME,
                 VARS_SM1W.VAR_DL_TIME,
                 VARS_SM1W.VAR_DL_TRIGGERTIME,
                 VARS_SM1W.VAR_CALIBRATION_PARAMS,
                 VARS_SM1W.VAR_OUT_PARAMS,
                 VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO,
                 VARS_SM1W.VAR_ADDRESS,
                 VARS_SM1W.VAR_AVVIO
                Dim args As New ArrayList
                If CType(Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Then
                    args.Add(BinSerializeEx.BytesToObject(DirectCast(Value, Byte())))
                Else
                    args.Add(Value)
                End If
                Return Var.Write(args)

            Case Else

                Return Nothing

        End Select


    End Function


    ''' <summary>
    ''' No client listener is provided for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Each Get loads a fresh fSM1WURT485 window from the UI library and initialises it with this
    ''' device before returning it.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim w As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WURT485")
            w.Init(String.Empty, Me, Me)
            Return w
        End Get
    End Property

    ''' <summary>
    ''' Builds the variable set on the shared TheVarAddress, which is changed and passed to
    ''' _vars.Add once per variable. Its ID, EnumID and VarConfig must therefore be set before each
    ''' Add. The port gets DTR and RTS enabled first. In real mode each variable copies the driver's
    ''' DefaultShortOperation settings, and most also get a value behaviour. In simulation four
    ''' SimVarAnalog variables are created instead.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

        With Me
            Dim VarConfig As New CALRAVEL.Vars.VarConfig ' classe per input della configurazione strumento specifico
            With Me.Parent.Parent.Driver
                Dim wiredVar As CALRAVEL.Vars.Var
                Dim ProtocolConfig As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultShortOperation
                Dim ProtocolConfig2 As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultLongOperation
                Dim WNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
                ' NetConfig is changed on a local and assigned back to TheVarAddress, so the
                ' change holds whether NetConfig is a structure or a class.
                WNetConfig.Port.DTREnabled = True
                WNetConfig.Port.RTSEnabled = True
                TheVarAddress.NetConfig = WNetConfig
                If TheVarAddress.NetConfig.Simulating = False Then 'va in versione reale
                    VarConfig.DataloggerSupported = False
                    TheVarAddress.VarConfig = VarConfig ' qua assegno ma ci conta??
                    TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    ' Variables added without a SetVarValueBehaviour call keep their default
                    ' behaviour, as the firmware version and the sensor readings here do.
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    '****
                    '    URT - 1WSM
                    TheVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
                    ' These four URT variables are refreshed together by one ReadOgniC request in
                    ' NetRequest.
                    TheVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_URT_HEATHER_STATUS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_URT_HEATHER_STATUS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    'fino a qua    
                    TheVarAddress.ID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_CO2.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_CO2
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)

                    TheVarAddress.ID = VARS_SM1W.VAR_IS_FIRST_TIME.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_IS_FIRST_TIME
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    ' Calibration and pump values OR together caching and USE_NET_OBJ_SERIALIZER
                    ' into one behaviour value.
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH Or VAR_VALUE_BEHAVIOUR.USE_NET_OBJ_SERIALIZER)

                    TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DECODE_AND_CACHE_VALUE_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_PUMP.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_PUMP
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH Or VAR_VALUE_BEHAVIOUR.USE_NET_OBJ_SERIALIZER)

                    TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_1.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_1
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1_PARAMS
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                    'DAtalogger

                    VarConfig.DataloggerSupported = True
                    ' DataloggerSupported is switched on just before the two channel variables are
                    ' added, and those two take DATALOGGER_VALUES behaviour.
                    TheVarAddress.VarConfig = VarConfig
                    TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DATALOGGER_VALUES)


                    TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
                    wiredVar = _vars.Add(Me, TheVarAddress)
                    wiredVar.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    DirectCast(wiredVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DATALOGGER_VALUES)
                Else  'Situazione Simulazione
                    ' Simulation creates four SimVarAnalog variables: serial number, firmware
                    ' version, VAR_PRESSURE (not created in real mode) and calibration. Only
                    ' calibration gets cached behaviour.
                    VarConfig.DataloggerSupported = False
                    TheVarAddress.VarConfig = VarConfig

                    TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                    Dim curSimVarA As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                    curSimVarA.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    _vars.Add(curSimVarA)

                    TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                    curSimVarA = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                    curSimVarA.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    _vars.Add(curSimVarA)

                    TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
                    curSimVarA = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                    curSimVarA.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    _vars.Add(curSimVarA)

                    TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                    curSimVarA = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                    curSimVarA.ProtocolConfig.GetValuesFrom(ProtocolConfig)
                    _vars.Add(curSimVarA)
                    DirectCast(curSimVarA, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALUE_CACHED_UNTIL_REFRESH)

                End If
            End With
        End With

    End Sub

    ''' <summary>
    ''' Sets the device type and model identifiers, chooses serial settings by port type, then calls
    ''' InitBase with the modified address. COM_OPTO_FTDI and COM_NORMAL ports run at 4800 baud and
    ''' COM_DATALOGGER at 9600, both with 8 data bits, no parity and one stop bit. Any other port
    ''' type keeps its existing settings. The name is set after InitBase, with FullFriendlyAddress
    ''' appended.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

        ' The model string is taken from DM_WD while the enum model is DM_URT485; both are stored
        ' as given.
        Dim ModelName As String = DEVICE_MODEL_SM1W.DM_WD.ToString
        Dim OriginName As String = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        MyBase._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.NW_036
        MyBase._deviceModel = ModelName
        MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_URT485
        MyBase._deviceOrigin = OriginName


        Dim Settings As String
        Dim ComConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig

        If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.COM_OPTO_FTDI Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.COM_NORMAL Then
            Settings = (New COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)).ToString
            ComConfig.Port.Settings = Settings
        ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.COM_DATALOGGER Then
            Settings = (New COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)).ToString
            ComConfig.Port.Settings = Settings
        End If

        'è necessario gestire questi parametri specificando se la porta è COM o TCP.
        TheVarAddress.NetConfig = ComConfig


        ' The serial settings must be in TheVarAddress before this call, since InitBase is where
        ' the address is handed to the base class.
        MyBase.InitBase(TheParent, TheVarAddress)
        Me.Name = "Smart1 Wired URT485" & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>
    ''' This device has nothing of its own to release on termination.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

End Class
