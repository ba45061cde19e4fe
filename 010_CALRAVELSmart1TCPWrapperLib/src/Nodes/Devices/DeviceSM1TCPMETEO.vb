' Exposes one Smart1 TCP device as vars; its real-time frame carries temperature, humidity, rain,
' wind and pressure fields. CreateVars builds the var set: a full set on a live address, but only
' serial number and firmware when simulating. ReadVar and WriteVar turn var requests into
' TaskSM1TCP tasks queued through TaskAdd, and NetRequest later handles each task's command by
' action and var ID. It calls the read and write helpers and publishes results with
' SetVarValueByNetRequestEx. One real-time read fills the realtime var plus six channel vars, and
' ReadTasksAreLinked tells the task layer which read tasks go together. ReadDataloggerTemp
' downloads logger memory chunk by chunk into six channel blocks, steered by the inherited
' _FirstTime, VarIDDL and _FirstDowload fields.
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tasks
Imports System.Threading
Imports CALRAVEL.Smart1.TCP.WrapperLib.CommonSM1TCP

Namespace Nodes.Devices
Public Class DeviceSM1TCPMETEO
    Inherits DeviceSM1TCPPROBEETH

    ''' <summary>Creates Vars.</summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        ' One VarConfig object serves every var: DataloggerSupported is false and assigned to the
        ' address for the configuration vars, then set true and reassigned before the channel vars
        ' are added.
        Dim Conf As CALRAVEL.Vars.VarConfig = New CALRAVEL.Vars.VarConfig()
        Dim TheDriver As CALRAVEL.Nodes.Drivers.Driver = MyBase.Parent.Parent.Driver
        Dim prot As CALRAVEL.Nodes.Drivers.ProtocolConfig

        ' The short-operation protocol settings are copied into every var created below, in both
        ' the live and the simulating branch.
        prot = TheDriver.DefaultShortOperation
        Dim prot_long As CALRAVEL.Nodes.Drivers.ProtocolConfig
        prot_long = TheDriver.DefaultLongOperation
        Dim nv As CALRAVEL.Nodes.Drivers.NetConfig
        ' DTR and RTS are switched on in the net config, which is assigned back to the address
        ' before any var is added, so every var built from this address is created with those port
        ' settings.
        nv = TheVarAddress.NetConfig
        nv.Port.DTREnabled = True
        nv.Port.RTSEnabled = True
        TheVarAddress.NetConfig = nv
        ' The Simulating flag picks the var set: real vars for a live device, or just two
        ' SimVarAnalog vars when simulating.
        If (Not TheVarAddress.NetConfig.Simulating) Then
            Dim V As CALRAVEL.Vars.Var
            Conf.DataloggerSupported = False
            TheVarAddress.VarConfig = Conf
            ' TheVarAddress is reused for every var: ID and EnumID are overwritten and then
            ' _vars.Add is called, so each set-then-add pair must stay in this order or a var
            ' would be registered under the previous ID.
            TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
            ' Unlike the vars that follow, the firmware version gets no SetVarValueBehaviour call,
            ' so it keeps whatever default behaviour Add gives it.
            With _vars.Add(Me, TheVarAddress)
                .ProtocolConfig.GetValuesFrom(prot)
            End With
            TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            ' Serial number is both read back by net request and writable by the user; this
            ' matches WriteVar, which accepts it.
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_WRITABLE_BY_USER)

            TheVarAddress.ID = VARS_SM1TCP.VAR_AVVIO.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_AVVIO
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            ' AVVIO is user-writable, but ReadVar and ExecuteVarRead do not list it, so reading it
            ' through ReadVar throws.
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_WRITABLE_BY_USER)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TIME
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_WRITABLE_BY_USER)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TRIGGERTIME
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_WRITABLE_BY_USER)

            TheVarAddress.ID = VARS_SM1TCP.VAR_REALTIME_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_REALTIME_PARAMS
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            ' The realtime-parameter var is read back only, without the writable flag; WriteVar
            ' rejects it as well.
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST)

            ' From here on every var is a datalogger channel: DataloggerSupported is true, and
            ' each channel combines read-back with the DATALOGGER_ITEM behaviour flag.
            Conf.DataloggerSupported = True
            TheVarAddress.VarConfig = Conf
            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL1
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL2
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL3.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL3
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL4.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL4
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL5.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL5
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL6.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL6
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL7.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL7
            V = _vars.Add(Me, TheVarAddress)
            V.ProtocolConfig.GetValuesFrom(prot)
            CType(V, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VALBEHAV_READ_BACK_BY_NET_REQUEST Or VAR_VALUE_BEHAVIOUR.VALBEHAV_DATALOGGER_ITEM)

        Else          'simulating
            ' When simulating, only serial number and firmware exist; they are built directly as
            ' SimVarAnalog and handed to _vars.Add, so no channel, time or realtime vars are
            ' created.
            Conf.DataloggerSupported = False
            TheVarAddress.VarConfig = Conf
            TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
            Dim AV As CALRAVEL.Simulate.Vars.SimVarAnalog
            AV = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            AV.ProtocolConfig.GetValuesFrom(prot)
            _vars.Add(AV)

            TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
            AV = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            AV.ProtocolConfig.GetValuesFrom(prot)
            _vars.Add(AV)

        End If

    End Sub

    ''' <summary>Initializza il device.</summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)


        ' Device type, model (as string and enum) and origin are set before InitBase, so they are
        ' already in place when the base initialization runs.
        _deviceType = DEVICE_TYPE.DEVICE_FIELD
        _deviceModel = DEVICE_MODEL_SM1TCP.DM_METEO.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_METEO
        _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString

        MyBase.InitBase(TheParent, TheVarAddress)
        ' The name is set after InitBase, and the friendly address is appended straight after the
        ' fixed text with no separator.
        MyBase.Name = "Smart1 TCP Centralina meteo" & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>Prepara e restituisce la finestra di monitoraggio del device.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            ' The monitoring window is loaded by assembly file name and form name, so renaming
            ' either the UI library or the form breaks this lookup at run time.
            Dim DevWin As CALRAVEL.Nodes.Devices.iDeviceWindow = MyBase.LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPMETEO")
            ' The window is initialized with an empty string and this device passed as both of the
            ' other arguments before it is returned.
            DevWin.Init("", Me, Me)
            Return DevWin
        End Get
    End Property

    ''' <summary>
    ''' Decides whether two read tasks go together. It returns True only when both are plain/cache
    ''' reads of the same var or of any two channels, or both are datalogger reads of the same var
    ''' or of channels 1 and 2. A plain read and a datalogger read are never linked, and any other
    ''' action returns False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Dim Ret As Boolean = False
        Select Case task1.Command.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.READ_CACHE
                Dim Action2 As CALRAVEL.Tasks.TASK_ACTION = task2.Command.Action
                If Action2 = CALRAVEL.Tasks.TASK_ACTION.READ Or Action2 = CALRAVEL.Tasks.TASK_ACTION.READ_CACHE Then
                    ' Both var IDs are cast to VARS_SM1TCP so they can be compared by enum value
                    ' and by range.
                    Dim VarID1 As VARS_SM1TCP = CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                    Dim VarID2 As VARS_SM1TCP = CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)
                    If VarID1 = VarID2 Then
                        Ret = True
                    ElseIf VarID1 >= VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarID1 <= VARS_SM1TCP.VAR_DL_CHANNEL7 _
                           AndAlso VarID2 >= VARS_SM1TCP.VAR_DL_CHANNEL1 AndAlso VarID2 <= VARS_SM1TCP.VAR_DL_CHANNEL7 Then
                        Ret = True
                    End If
                End If
            Case CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER, CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER_CACHE
                Dim Action2 As CALRAVEL.Tasks.TASK_ACTION = task2.Command.Action
                If Action2 = CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER Or Action2 = CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER_CACHE Then
                    Dim VarID1 As VARS_SM1TCP = CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                    Dim VarID2 As VARS_SM1TCP = CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)
                    If VarID1 = VarID2 Then
                        Ret = True
                    ElseIf (VarID1 = VARS_SM1TCP.VAR_DL_CHANNEL1 OrElse VarID1 = VARS_SM1TCP.VAR_DL_CHANNEL2) _
                           AndAlso (VarID2 = VARS_SM1TCP.VAR_DL_CHANNEL1 OrElse VarID2 = VARS_SM1TCP.VAR_DL_CHANNEL2) Then
                        Ret = True
                    End If
                End If
        End Select
        Return Ret
    End Function

    'Richiede la lettura di una variabile
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim TSNR As CALRAVEL.Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP
        Dim Ret As ZabutLegacy.Calcara.TaskAsyncResult
        ' Picks the task action from the var ID. Every listed var is queued as a plain READ,
        ' CHANNEL3 alone is queued as READ_DATALOGGER, and any other var (AVVIO included) throws.
        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                 VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                 VARS_SM1TCP.VAR_DL_TIME, _
                 VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                 VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                 VARS_SM1TCP.VAR_DL_CHANNEL1, _
                 VARS_SM1TCP.VAR_DL_CHANNEL2, _
                 VARS_SM1TCP.VAR_DL_CHANNEL4, _
                 VARS_SM1TCP.VAR_DL_CHANNEL5, _
                 VARS_SM1TCP.VAR_DL_CHANNEL6, _
                 VARS_SM1TCP.VAR_DL_CHANNEL7
                TSNR = New CALRAVEL.Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP(TASK_ACTION.READ, _
                                           Me._parent.Parent.Driver, _
                                           Me, _
                                           var, args)
                ' The task is queued at normal priority, and its async result is returned to the
                ' caller; the device exchange itself happens later in NetRequest.
                Ret = Me.TaskAdd(TSNR, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case VARS_SM1TCP.VAR_DL_CHANNEL3
                TSNR = New CALRAVEL.Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP(TASK_ACTION.READ_DATALOGGER, _
                                           Me._parent.Parent.Driver, _
                                           Me, _
                                           var, args)
                Ret = Me.TaskAdd(TSNR, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "ReadVar undefined Var")
        End Select
        Return Ret
    End Function

    Protected Sub ReadRealTimeMeteo(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef rt As RealTimeMeteo)
        ' SimpleReadRequest issues the realtime-parameter read on this command; the raw frame is
        ' then taken from cmd.RtnArgs(0).
        SimpleReadRequest(VARS_SM1TCP.VAR_REALTIME_PARAMS, cmd)

        Dim RawData As Byte() = cmd.RtnArgs(0)
        ' Frame layout: bytes 0-3 temperature, 4-7 humidity, 8 First, 9 Sensornum, 10-13 rain, 14
        ' wind direction, 15-18 wind speed, 19-22 pressure. The last field ends at index 22, so
        ' fewer than 23 bytes is rejected.
        If RawData.Length < 23 Then
            Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "Invalid realtime data")
        End If
        Dim byTemp(3) As Byte
        Dim byHumid(3) As Byte
        Dim byRain(3) As Byte
        Dim byWind(3) As Byte
        Dim byPress(3) As Byte
        ' Each four-byte field is copied into its own array, so that PicFloattoPC can turn it into
        ' a PC float.
        For l As Integer = 0 To 3
            byTemp(l) = RawData(l)
            byHumid(l) = RawData(4 + l)
            byRain(l) = RawData(10 + l)
            byWind(l) = RawData(15 + l)
            byPress(l) = RawData(19 + l)
        Next l

        ' rt is ByRef, so the decoded fields land in the caller's RealTimeMeteo.
        With rt
            .Temperature = PicFloattoPC(byTemp)
            .Humidity = PicFloattoPC(byHumid)
            .First = RawData(8)
            .Sensornum = RawData(9)
            .Rain = PicFloattoPC(byRain)
            .WindDir = RawData(14)
            .WindSpeed = PicFloattoPC(byWind)
            .Pressure = PicFloattoPC(byPress)
        End With
    End Sub

    ''Finalizzazione lettura parametri tempo reale
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand
        cmd = args.Command
        ' Handles an executed task: the outer Select picks the action (read, datalogger read or
        ' write), and the inner Select picks the var. Unknown actions or vars throw
        ' CALRAVEL_INVALID_OPERATION_ERROR.
        Select Case cmd.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.READ_CACHE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_MODEL
                        Dim model As String = String.Empty
                        ' Each helper fills its ByRef output from the device reply, and the value
                        ' is then published on the var the task was made for.
                        ReadModel(cmd, model)
                        Me.SetVarValueByNetRequestEx(cmd.Var, model)
                    Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                        Dim Firmware As String = String.Empty
                        ReadFirmware(cmd, Firmware)
                        Me.SetVarValueByNetRequestEx(cmd.Var, Firmware)
                    Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                        Dim SN As String = String.Empty
                        ReadSerialNumber(cmd, SN)
                        Me.SetVarValueByNetRequestEx(cmd.Var, SN)
                    Case VARS_SM1TCP.VAR_DL_TIME
                        Dim dt As DateTime
                        ReadDLTime(cmd, dt)
                        Me.SetVarValueByNetRequestEx(cmd.Var, dt)
                    Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
                        Dim dl As Double
                        ReadDLTriggerTime(cmd, dl)
                        Me.SetVarValueByNetRequestEx(cmd.Var, dl)

                    Case VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                             VARS_SM1TCP.VAR_DL_CHANNEL1, _
                             VARS_SM1TCP.VAR_DL_CHANNEL2, _
                             VARS_SM1TCP.VAR_DL_CHANNEL3, _
                             VARS_SM1TCP.VAR_DL_CHANNEL4, _
                             VARS_SM1TCP.VAR_DL_CHANNEL5, _
                             VARS_SM1TCP.VAR_DL_CHANNEL6, _
                             VARS_SM1TCP.VAR_DL_CHANNEL7

                        ' A read of the realtime var or of any channel does one realtime exchange
                        ' and publishes it to the realtime var and six channels. Nothing is read
                        ' while simulating.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim RT As New RealTimeMeteo

                            ReadRealTimeMeteo(cmd, RT)
                            ' Mapping of frame fields to channels: CH1 temperature, CH2 humidity,
                            ' CH7 rain, CH4 pressure, CH5 wind speed, CH6 wind direction. CHANNEL3
                            ' is never set here; its data comes only from the datalogger path.
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_REALTIME_PARAMS, RT)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL1, RT.Temperature)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL2, RT.Humidity)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL7, RT.Rain)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL4, RT.Pressure)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL5, RT.WindSpeed)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL6, RT.WindDir)
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "undefined Var")
                End Select

            Case CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER, CALRAVEL.Tasks.TASK_ACTION.READ_DATALOGGER_CACHE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_DL_CHANNEL1, _
                         VARS_SM1TCP.VAR_DL_CHANNEL2, _
                         VARS_SM1TCP.VAR_DL_CHANNEL4, _
                         VARS_SM1TCP.VAR_DL_CHANNEL5, _
                         VARS_SM1TCP.VAR_DL_CHANNEL6, _
                         VARS_SM1TCP.VAR_DL_CHANNEL7
                        ' The first datalogger request among channels 1, 2 and 4-7 latches its var
                        ' ID in VarIDDL. Later requests for a different one of these channels exit
                        ' without reading, so only the latched channel drives the download that
                        ' fills all six. For example, with CH2 first, a CH5 request exits and a
                        ' CH2 request downloads.
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        ElseIf VarIDDL <> cmd.Var.Address.EnumID Then
                            Exit Select
                        End If
                        ReadDataloggerTemp(cmd)
                    ' CHANNEL3 always downloads and skips the latch check.
                    Case VARS_SM1TCP.VAR_DL_CHANNEL3
                        ReadDataloggerTemp(cmd)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "undefined Var")
                End Select

            Case CALRAVEL.Tasks.TASK_ACTION.WRITE
                'Risposta ad un comando di write ottenuta
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                        ' Serial number and AVVIO writes are skipped while simulating. DL time and
                        ' trigger time are written in either mode.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' The value to write is the command's first argument; the other writes
                            ' below convert it with CDate or implicit Boolean/Double conversion,
                            ' which throws if the argument cannot be converted.
                            Dim sn As String = args.Command.Args(0).ToString
                            WriteSerialNumber(cmd, sn)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, sn)
                        End If
                    Case VARS_SM1TCP.VAR_DL_TIME
                        ' After each successful write the written value is published back on the
                        ' var, so the var reflects what was sent.
                        Dim dt As DateTime = CDate(args.Command.Args(0))
                        WriteDLTime(dt, cmd)
                        Me.SetVarValueByNetRequestEx(cmd.Var, dt)

                    Case VARS_SM1TCP.VAR_AVVIO
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim Avvio As Boolean = args.Command.Args(0)
                            WriteAvvio(cmd, Avvio)
                            Me.SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_AVVIO, Avvio)
                        End If

                    Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
                        Dim dl As Double = args.Command.Args(0)
                        WriteDLTriggerTime(dl, cmd)
                        Me.SetVarValueByNetRequestEx(cmd.Var, dl)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "undefined Action")

        End Select
    End Sub


    ''' <summary>
    ''' Downloads the datalogger through repeated ReadEEPROM calls into bbEE. Chunks longer than 3
    ''' bytes carry record data, and a single-byte chunk is a status code that decides whether to
    ''' stop, retry or set the clock. Cancellation is checked after each read and raised as a
    ''' timeout error.
    ''' </summary>
    Protected Overrides Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim DataloggerContinue As Boolean
        Dim StartReadDatalogger As Boolean = True
        Dim ReadAllVector As Boolean = True
        Dim FirstTime As Boolean = False
        Dim IdListVar As Integer = 0
        Dim bbEE As Byte() = Nothing
        ' Index range 0-300, so 301 bytes: the largest record payload that can be assembled across
        ' chunks.
        Dim abyBuffer(300) As Byte
        Dim count As Integer
        Dim TriggerTime As Double
        Dim DownLoadTime As DateTime
        Dim NumValues As Byte
        Dim Time As DateTime
        Dim t_Chan1 As StruttureDati.Datalogger.DLBlock = Nothing
        Dim t_Chan2 As StruttureDati.Datalogger.DLBlock = Nothing
        Dim t_Chan4 As StruttureDati.Datalogger.DLBlock = Nothing
        Dim t_Chan5 As StruttureDati.Datalogger.DLBlock = Nothing
        Dim t_Chan6 As StruttureDati.Datalogger.DLBlock = Nothing
        Dim t_Chan7 As StruttureDati.Datalogger.DLBlock = Nothing

        cmd.ToString()
        Dim NumElements As Integer

        ' While _FirstDowload is set, the first call only publishes logger values through
        ' SetVarValuesDL(0, 7) and clears the flag, without talking to the device; later calls
        ' perform the download.
        If (Me._FirstDowload) Then
            Me._FirstDowload = False
            Me.SetVarValuesDL(IdListVar, 7)
            Exit Sub
        End If

        Do
            ' FirstTime is set only after a 201 status; the next pass then skips the fresh
            ' ReadEEPROM and works on whatever bbEE holds after WriteDLTime.
            If Not FirstTime Then
                ReadEEPROM(cmd, ReadAllVector, bbEE)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_TIMEOUT_ERROR)
                End If
            End If

            ' A chunk of 3 bytes or fewer ends record processing and falls through to the
            ' status-code check below.
            While bbEE.Length > 3
                If StartReadDatalogger Then
                    ' - (anno arrotondato(deve essre 00))
                    ' - mese
                    ' - giorno
                    ' - ora
                    ' - minuti arrotondati(devono essere multiplli di 60/NumSlotTriggerTime)
                    If bbEE.Length < 8 OrElse bbEE.Length - 8 > abyBuffer.Length Then
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "Invalid datalogger data")
                    End If
                    Dim sYear As String = Now.ToString("yy")
                    ' The record holds no year, so it is built as "20" plus the PC's two-digit
                    ' year. A December record read in any other month gets last year. Records
                    ' of any other month are assumed to be in the current year.
                    If (bbEE(1) <> Now.Month AndAlso bbEE(1) = 12) Then
                        sYear = Now.AddYears(-1).ToString("yy")
                    End If

                    ' Header bytes: 0 day, 1 month, 2 hour, 3 minute, 4 second. An out-of-range
                    ' field, such as month 0, makes the DateTime constructor throw.
                    Time = New DateTime(CInt("20" & sYear), bbEE(1), bbEE(0), bbEE(2), bbEE(3), bbEE(4))
                    TriggerTime = bbEE(5)


                    ' Byte 5 gives the sample interval: 0 means 30 seconds, any other value is
                    ' minutes. For example, 5 becomes 300 seconds between samples.
                    If TriggerTime = 0 Then
                        TriggerTime = 30
                    Else
                        TriggerTime *= 60
                    End If


                    NumValues = bbEE(6)
                    ' Byte 7 is the record's payload length in bytes (at most 255). Payload bytes
                    ' start at offset 8 of the first chunk.
                    NumElements = bbEE(7)

                    StartReadDatalogger = False

                    count = 0
                    For i As Integer = 0 To bbEE.Length - 8 - 1
                        abyBuffer(i) = bbEE(8 + i)
                    Next i
                    count += bbEE.Length - 8
                Else
                    ' Continuation chunks are appended at offset count, and one that would overrun
                    ' the 301-byte buffer throws.
                    If count + bbEE.Length > abyBuffer.Length Then
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "Invalid datalogger data")
                    End If
                    For i As Integer = 0 To bbEE.Length - 1
                        abyBuffer(CInt(i + count)) = bbEE(CInt(i))
                    Next i
                    count += bbEE.Length
                End If

                ' A record is complete once count reaches NumElements. Bytes past NumElements in
                ' the last chunk are dropped, because count is reset and the next chunk starts a
                ' new header.
                If count >= NumElements Then
                    count = 0
                    StartReadDatalogger = True
                    DownLoadTime = Time
                    ' The loop runs from i = 0 to ns in steps of 21, one step per sample.
                    ' NumElements 63 gives ns 42 and samples at i = 0, 21, 42; NumElements 50
                    ' gives two samples and ignores 8 bytes; below 21 gives no samples.
                    Dim ns As Integer = NumElements - 21
                    t_Chan1 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)
                    t_Chan2 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)
                    t_Chan7 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)
                    t_Chan4 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)
                    t_Chan5 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)
                    t_Chan6 = New StruttureDati.Datalogger.DLBlock(Time, TriggerTime)

                    For i As Integer = 0 To ns Step 21
                        Dim byTempCh1(3) As Byte
                        Dim byTempCh2(3) As Byte
                        Dim byTempCh7(3) As Byte
                        Dim byTempCh4(3) As Byte
                        Dim byTempCh5(3) As Byte
                        Dim bCh6 As Byte
                        For l As Integer = 0 To 3
                            ' Sample layout: bytes 0-3 CH1, 4-7 CH2, 8-11 CH7, 12-15 CH4, 16-19
                            ' CH5 (PIC floats), and byte 20 CH6 as a raw byte.
                            byTempCh1(l) = abyBuffer(i + l)
                            byTempCh2(l) = abyBuffer(i + l + 4)
                            byTempCh7(l) = abyBuffer(i + l + 8)
                            byTempCh4(l) = abyBuffer(i + l + 12)
                            byTempCh5(l) = abyBuffer(i + l + 16)
                        Next l

                        bCh6 = abyBuffer(i + 20)
                        Dim CalTempCh1 As Single = PicFloattoPC(byTempCh1)
                        Dim CalTempCh2 As Single = PicFloattoPC(byTempCh2)
                        Dim CalTempCh7 As Single = PicFloattoPC(byTempCh7)
                        Dim CalTempCh4 As Single = PicFloattoPC(byTempCh4)
                        Dim CalTempCh5 As Single = PicFloattoPC(byTempCh5)
                        Dim CalTempCh6 As Byte = bCh6

                        t_Chan1.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh1))
                        t_Chan2.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh2))
                        t_Chan7.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh7))
                        t_Chan4.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh4))
                        t_Chan5.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh5))
                        t_Chan6.Enqueue(New StruttureDati.Datalogger.DLEntry(Time, CalTempCh6))
                        ' Each sample is stamped with the running time, which then moves on by the
                        ' interval. With a 300 s interval, samples fall at Time, Time+5 min,
                        ' Time+10 min.
                        Time = Time.AddSeconds(TriggerTime)
                    Next i

                    ' Blocks are enqueued only when ns ≥ 0, that is, when at least one sample was
                    ' decoded. Each channel var receives its block, and a fresh empty block
                    ' replaces it.
                    If ns >= 0 Then
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan1)
                        t_Chan1 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL2), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan2)
                        t_Chan2 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL7), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan7)
                        t_Chan7 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL4), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan4)
                        t_Chan4 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL5), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan5)
                        t_Chan5 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                        CType(Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL6), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(t_Chan6)
                        t_Chan6 = New StruttureDati.Datalogger.DLBlock(DownLoadTime, TriggerTime)
                    End If
                End If
                ' Continuation reads pass False instead of ReadAllVector; the loop keeps going
                ' while chunks of more than 3 bytes arrive.
                ReadEEPROM(cmd, False, bbEE)
                If cmd.Cancel.WaitOne(0, False) Then
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_TIMEOUT_ERROR)
                End If
            End While

            DataloggerContinue = True
            ' Status codes: 201 sets the logger clock to now and loops again. 202 publishes logger
            ' values and ends. 255 either ends (after a 201) or waits WAITING_TIME and restarts a
            ' full read. Any other code, or a chunk of 0, 2 or 3 bytes, ends the loop.
            If bbEE.Length = 1 Then
                Select Case bbEE(0)
                    Case 201
                        WriteDLTime(DateTime.Now, cmd, bbEE)
                        DataloggerContinue = False
                        FirstTime = True

                    Case 202
                        DataloggerContinue = True
                        ' SetVarValuesDL receives the number of 255 replies counted so far.
                        Me.SetVarValuesDL(IdListVar, 7)

                    Case 255
                        IdListVar += 1
                        ' The 255 counter bounds the retries: the 31st such reply throws instead
                        ' of polling again.
                        If IdListVar > 30 Then
                            Throw New Exception("Too Many Polling Interrupts")
                        End If

                        If FirstTime Then
                            Dim FirstChannelVar As CALRAVEL.Vars.Var = Me._vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1)
                            DataloggerContinue = True
                        Else
                            ReadAllVector = True
                            DataloggerContinue = False
                            StartReadDatalogger = True
                            Thread.Sleep(WAITING_TIME)
                        End If
                End Select
            End If
        Loop While Not DataloggerContinue

        ' A final cancel check after the loop, so a cancel that lands during the last exchange
        ' still surfaces as a timeout error.
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_TIMEOUT_ERROR)
        End If


    End Sub


    'Legge un parametro di configurazione da netvarrequest, quindi dopo che è arrivato
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim V As CALRAVEL.Vars.Var
        Dim Ret As ZabutLegacy.Calcara.TaskAsyncResult
        ' Looks the var up by its string ID. Unlike ReadVar, this list includes CHANNEL3, and
        ' unlisted vars return Nothing instead of throwing.
        V = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(V.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                 VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                 VARS_SM1TCP.VAR_DL_TIME, _
                 VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                 VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                 VARS_SM1TCP.VAR_DL_CHANNEL1, _
                 VARS_SM1TCP.VAR_DL_CHANNEL2, _
               VARS_SM1TCP.VAR_DL_CHANNEL3, _
                 VARS_SM1TCP.VAR_DL_CHANNEL4, _
                 VARS_SM1TCP.VAR_DL_CHANNEL5, _
                 VARS_SM1TCP.VAR_DL_CHANNEL6, _
                 VARS_SM1TCP.VAR_DL_CHANNEL7
                ' The read starts with an empty argument list, and its async result goes back to
                ' the caller.
                Ret = V.Read(New System.Collections.ArrayList)
            Case Else
                Ret = Nothing
        End Select
        Return Ret
    End Function

    ''' <summary>
    ''' Var changes need no action on this device, so the override has an empty body.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, _
                                                 ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub
    ''Richiede la scrittura di una variabile
    Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, _
                                          ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim TSNR As CALRAVEL.Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP
        Dim Ret As ZabutLegacy.Calcara.TaskAsyncResult

        ' Only DL time, trigger time, AVVIO and the serial number can be written. Any other var throws.
        Select Case CType(var.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_DL_TIME, _
                 VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                 VARS_SM1TCP.VAR_AVVIO, _
                 VARS_SM1TCP.VAR_SERIAL_NUMBER

                ' Queues a WRITE task at normal priority. The value reaches the device only when
                ' NetRequest handles the WRITE action for this var.
                TSNR = New CALRAVEL.Smart1.TCP.WrapperLib.Tasks.TaskSM1TCP(TASK_ACTION.WRITE, _
                                           Me._parent.Parent.Driver, _
                                           Me, _
                                           var, args)
                Ret = Me.TaskAdd(TSNR, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_INVALID_OPERATION_ERROR, "WriteVar - invalid variable")
        End Select
        Return Ret
    End Function

End Class
End Namespace
