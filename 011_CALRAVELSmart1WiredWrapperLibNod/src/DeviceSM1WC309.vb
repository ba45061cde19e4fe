Imports System.IO
Imports System.IO.Ports
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Tasks
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Exceptions
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports StruttureDati.Datalogger

''' <summary>
''' Drives one wired Smart1 C309 unit: Init sets the port settings and device identity, CreateVars
''' registers the device variables, and ReadVar and WriteVar turn variable reads and writes into
''' queued TaskSM1W tasks. When the driver runs a task, NetRequest branches on the action and the
''' variable enum. It calls helpers that load command bytes into the command's Args, call
''' DriverRequest and decode the reply in RtnArgs(0), then it stores the result with
''' SetVarValueByNetRequestEx. Setup parameters, calibration, the mission trigger table and the
''' datalogger download each use their own byte layout, with floats converted by CommonSM1W.Value. A
''' download rebuilds timestamped blocks from EEPROM packets and either hands them to the datalogger
''' variable or, when SetLogVar has set a file name, writes them to that file. GetVarProp,
''' ExecuteVarRead and ExecuteVarWrite expose the same variables by name and carry complex values as
''' serialized bytes.
''' </summary>
Public Class DeviceSM1WC309
    Inherits DeviceSM1W
    'in questo caso, continuano a leggere 1 volta soltanto _
    '  perchè hanno le variabili duplicate con parametro cambiato

    Protected _FirstDowload As Boolean = True

    ''' <summary>
    ''' Starts True. The first datalogger request seen by NetRequest sets it False and records that
    ''' request's variable enum in VarIDDL. After that, only requests for the same enum go on to
    ''' ReadDataloggerTemp. Both fields live as long as the device object, so the recorded enum is
    ''' never reset.
    ''' </summary>
    Protected _FirstTime As Boolean = True
    ''' <summary>
    ''' Enum of the variable that started the first datalogger download. It holds VAR_NONE until
    ''' NetRequest sets it.
    ''' </summary>
    Protected VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE

    ''' <summary>
    ''' Serializable holder for one set of live readings, one field per measured quantity, plus the
    ''' isSBD flag.
    ''' </summary>
    <Serializable>
    Public Class RealTime
        Public isSBD As Boolean                      ' Scala su fondo
        Public millivolt As Single                   ' Variabile Analog Input
        Public Temperature As Single                 ' Temperatutra Visualizzata
        Public Resistance As Single                  ' resistenza di PT100 o PT1000
        Public Current_OutPut As Single              ' Misura di corrente in Uscita
        Public CJ_Temperature As Single              ' Temperatura di Compensazione a Giunto Freddo
        Public Current_Input As Single               ' Misura della Corrente di Ingresso
    End Class

    ''' <summary>
    ''' The numbering has gaps: thermocouples use 0–7, mV and mA use 10–11, resistive and thermistor
    ''' inputs use 21–26, and calibration-only modes use 252–254. WriteSetup sends the value as a
    ''' single byte through CByte, so any new member must stay within 0–255.
    ''' </summary>
    <Serializable>
    Public Enum eInputType
        INPUT_TC_NONE = 0
        INPUT_TC_T
        INPUT_TC_J
        INPUT_TC_K
        INPUT_TC_N
        INPUT_TC_S
        INPUT_TC_B
        INPUT_TC_R
        INPUT_MV = 10
        INPUT_MA
        INPUT_PT100_4_WIRE = 21
        INPUT_PT100_3_WIRE
        INPUT_NI100_4_WIRE
        INPUT_NI100_3_WIRE
        INPUT_NTC
        INPUT_PTC
        INPUT_CALIBRATION_RESISTANCE_3_WIRE = 252
        INPUT_CALIBRATION_RESISTANCE_4_WIRE = 253
        INPUT_CALIBRATION_MV = 254
    End Enum

    ''' <summary>
    ''' Values 0–2, sent as byte 1 of the setup block. The ordinal helpers in SetupParams fold
    ''' anything else back to SB_Disable.
    ''' </summary>
    <Serializable>
    Public Enum eSensorBD_Value
        SB_Disable = 0
        SB_3_5_mA
        SB_21_5_mA
    End Enum

    Protected mSetupParams As SetupParams

    ''' <summary>
    ''' Mirrors the setup block that ReadSetup decodes and WriteSetup encodes. Here Max_value and
    ''' Max_Current hold absolute maxima, while on the wire they travel as spans above the matching
    ''' minimum. The ordinal properties give a gap-free 0-based index over the sparse enum values.
    ''' </summary>
    <Serializable>
    Public Class SetupParams

        ''' <summary>
        ''' Maps a gap-free index onto the sparse eInputType values. Ordinals 0–7 pass through
        ''' unchanged, 8 and 9 become 10 and 11 (INPUT_MV, INPUT_MA), and 10 upward adds 11, so
        ''' ordinal 10 gives INPUT_PT100_4_WIRE (21). Negative or larger ordinals give
        ''' INPUT_TC_NONE.
        ''' </summary>
        Public Shared Function InputTypeFromOrdinal(ordinal As Integer) As eInputType
            Select Case ordinal
                Case 0 To 7
                    Return ordinal
                Case 8, 9
                    Return ordinal + 2
                Case 10 To 16
                    Return ordinal + 11
                Case Else
                    Return eInputType.INPUT_TC_NONE
            End Select
        End Function
        ''' <summary>
        ''' Inverse of InputTypeFromOrdinal. For example, INPUT_MA (11) reads back as 9 and
        ''' INPUT_PTC (26) as 15. Calibration modes 252–254 and any unnamed value read back as 0, so
        ''' showing the ordinal of a setup that is in calibration mode reports it as INPUT_TC_NONE.
        ''' </summary>
        Public Property Input_Type_Ordinal As Integer
            Get
                Dim inputValue As Integer = Input_Type
                Select Case inputValue
                    Case eInputType.INPUT_TC_NONE To eInputType.INPUT_TC_R
                        Return inputValue
                    Case eInputType.INPUT_MV To eInputType.INPUT_MA
                        Return inputValue - 2
                    Case eInputType.INPUT_PT100_4_WIRE To eInputType.INPUT_PTC
                        Return inputValue - 11
                    Case Else
                        Return 0
                End Select
            End Get
            Set(value As Integer)
                Input_Type = InputTypeFromOrdinal(value)
            End Set
        End Property

        ''' <summary>
        ''' The enum is already contiguous from 0, so ordinals 0–2 map one to one. Any other ordinal
        ''' becomes SB_Disable.
        ''' </summary>
        Public Shared Function Sensor_BD_ValueFromOrdinal(ordinal As Integer) As eSensorBD_Value
            Select Case ordinal
                Case eSensorBD_Value.SB_Disable To eSensorBD_Value.SB_21_5_mA
                    Return ordinal
                Case Else
                    Return eSensorBD_Value.SB_Disable
            End Select
        End Function
        ''' <summary>
        ''' Reading returns the stored value when it is 0–2 and 0 otherwise. Writing goes through
        ''' Sensor_BD_ValueFromOrdinal, so an out-of-range index stores SB_Disable.
        ''' </summary>
        Public Property Sensor_BD_Value_Ordinal As Integer
            Get
                Dim sensorBDValue As Integer = Sensor_BD_Value
                Select Case sensorBDValue
                    Case eSensorBD_Value.SB_Disable To eSensorBD_Value.SB_21_5_mA
                        Return sensorBDValue
                    Case Else
                        Return eSensorBD_Value.SB_Disable
                End Select
            End Get
            Set(value As Integer)
                Sensor_BD_Value = Sensor_BD_ValueFromOrdinal(value)
            End Set
        End Property

        ''' <summary>
        ''' ReadSetup assigns this straight from byte 0 of the device reply, so it can hold a number
        ''' with no named eInputType member.
        ''' </summary>
        Public Input_Type As eInputType                    ' Tipo di Sensore da Attraversare
        Public is_CJ_Enabled As Boolean  ' AbilitaCompensazione a Giunto Freddo o Retransimissione TC
        Public NTC_PTC_A As Single
        Public NTC_PTC_B As Single
        Public NTC_PTC_C As Single
        Public Min_value As Single
        Public Max_value As Single
        Public Min_Current As Single
        Public Max_Current As Single
        Public Sensor_BD_Value As eSensorBD_Value   ' Valore minimo o Valore Massimo per il sensore su un guasto Hardware
        Public FilterOrder As Single               ' Ordine Filtro Digitale PID
        Public Fixed_CJ As Single                  ' Compensazione a Giunto Freddo Fissata
        Public Shunt_Resistance As Single         ' Resistenza Dello Shunt
    End Class

    ''' <summary>
    ''' DLBlock extended with the mission number taken from byte 6 of a record header.
    ''' ReadDataloggerTemp stores it so that the file export can write it as the third column of
    ''' each line.
    ''' </summary>
    <Serializable>
    Public Class DLBlockWithMission : Inherits DLBlock
        Private mMission As Byte
        Public ReadOnly Property Mission() As Byte
            Get
                Return mMission
            End Get
        End Property
        ''' <summary>
        ''' The interval argument is passed through to DLBlock unchanged. ReadDataloggerTemp
        ''' supplies the header's minutes multiplied by 60.
        ''' </summary>
        Public Sub New(ByVal startdatetime As Date, ByVal interval As Double, ByVal mission As Byte)
            MyBase.New(startdatetime, interval)
            mMission = mission
        End Sub
    End Class

    ''' <summary>
    ''' Empty means downloaded blocks go straight to the VAR_DL_CHANNEL1 variable. Any other value
    ''' makes ReadDataloggerTemp queue the blocks and write them to this path when the download
    ''' ends. It is set only through SetLogVar("FileName").
    ''' </summary>
    Protected mFileName As String = ""

    ''' <summary>
    ''' Implicit values NONE=0, ZERO=1, SPAN=2, RESISTANCE_3W=3, RESISTANCE_4W=4. WriteCalibration
    ''' sends the numeric value as the one-byte step argument and throws for NONE.
    ''' </summary>
    Public Enum eCalibration_Step
        NONE
        ZERO
        SPAN
        RESISTANCE_3W
        RESISTANCE_4W
    End Enum

    ''' <summary>
    ''' Carried as Args(0) of a calibration write. Only TheStep is read by WriteCalibration.
    ''' </summary>
    <Serializable>
    Public Class Calibration
        Private _step As eCalibration_Step
        Private _value As Single
        Public ReadOnly Property TheStep() As eCalibration_Step
            Get
                Return _step
            End Get
        End Property
        Public Sub New(ByVal aStep As eCalibration_Step)
            _step = aStep
        End Sub
        Public Sub New(ByVal aStep As eCalibration_Step, ByVal aValue As Single)
            _step = aStep
            _value = aValue
        End Sub
    End Class


    ''' <summary>
    ''' Registers the device's variables on _vars. Outside simulation it creates the full set; in
    ''' simulation it creates only serial number, firmware and calibration as SimVarAnalog. Every
    ''' variable copies its protocol settings from the driver's default short operation, including
    ''' the datalogger channel.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)


        Dim cfg As VarConfig = Nothing


        Dim proto As ProtocolConfig = Parent.Parent.Driver.DefaultShortOperation
        Dim protoLong As ProtocolConfig = Parent.Parent.Driver.DefaultLongOperation

        ' Creo le Variabili

        Dim net As NetConfig = TheVarAddress.NetConfig

        ' Both modem lines are switched on for every variable created below.
        net.Port.DTREnabled = True
        net.Port.RTSEnabled = True

        ' Writing the edited NetConfig back puts the DTR/RTS change on the address before any
        ' variable is built from it.
        TheVarAddress.NetConfig = net




        Dim ThisVar As Var = Nothing
        'create vars
        If Not TheVarAddress.NetConfig.Simulating Then
            ' One VarConfig with DataloggerSupported off is shared by all variables until
            ' VAR_DL_CHANNEL1, the only one created with it on.
            cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = cfg

            ' questo lo potremmo anche fare meno spesso _
            '   tanto non lo cambia

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            ' The same address object is reused for each variable, with only ID and EnumID changed
            ' before each _vars.Add.
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            ' Variables without a SetVarValueBehaviour call, such as firmware version and analog
            ' input, keep whatever behaviour Add gives them.
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)


            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_TIME)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)

            TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_ANALOG_INPUT)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)


            TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SETUP_PARAMS)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            ' Setup parameters get ALL, unlike the other settings variables, which get
            ' DEVONLY_Settings.
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ALL)

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_CALIBRATION_PARAMS)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            ' COMPLEX_WRITEONLY matches ReadVar, which has no read case for calibration, and
            ' WriteVar, which does queue a write for it.
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.COMPLEX_WRITEONLY)

            TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_AVVIO)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_TRIGGERTIME)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_RESET_EEPROM.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_RESET_EEPROM)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)


            TheVarAddress.ID = VARS_SM1W.VAR_VALUE.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_VALUE)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)


            ' QUI NON CI DEVONO ESSERE 2 DATALOGGER CHANNEL _
            '   se no visualizza 2 VarViewer invece che uno solo

            cfg.DataloggerSupported = True
            TheVarAddress.VarConfig = cfg

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_DL_CHANNEL1)
            ThisVar = _vars.Add(Me, TheVarAddress)
            ThisVar.ProtocolConfig.GetValuesFrom(proto)
            ' Datalogger behaviour on this one channel matches how ReadVar queues it as a long
            ' read rather than a short one.
            CType(ThisVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Datalogger)

        Else
            ' cmq le inseriamo in simulate

            cfg.DataloggerSupported = False
            ' Simulated variables are added as SimVarAnalog instances built by hand instead of
            ' through _vars.Add(Me, address). No setup, datalogger or trigger variables exist in
            ' this mode.
            TheVarAddress.VarConfig = cfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
            Dim VarSerial As New SimVarAnalog(Me, TheVarAddress)
            VarSerial.ProtocolConfig.GetValuesFrom(proto)
            _vars.Add(VarSerial)

            ' questo lo potremmo anche fare meno spesso _
            '   tanto non lo cambia
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
            Dim VarFirmware As New SimVarAnalog(Me, TheVarAddress)
            VarFirmware.ProtocolConfig.GetValuesFrom(proto)
            _vars.Add(VarFirmware)

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_CALIBRATION_PARAMS)
            Dim VarCalibrationSim As New SimVarAnalog(Me, TheVarAddress)
            VarCalibrationSim.ProtocolConfig.GetValuesFrom(proto)
            _vars.Add(VarCalibrationSim)
            ' Only the simulated calibration variable gets an explicit behaviour; serial and
            ' firmware keep the SimVarAnalog default.
            CType(VarCalibrationSim, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DEVONLY_Settings)


        End If

    End Sub

    ''' <summary>
    ''' Fixes the device identity and the line settings before InitBase runs, so the base
    ''' initialisation receives an address that already carries them.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

        _deviceType = DEVICE_TYPE.DT_SM1W
        _deviceModel = DEVICE_MODEL_SM1W.DM_C309.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C309
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim net As NetConfig = TheVarAddress.NetConfig

        ' Serial and legacy ports use 4800 baud, TCP/IP uses 9600, and both use 8 data bits, no
        ' parity and one stop bit. Any other port type keeps the settings it already had.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_RS232 Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_LEGACY Then
            net.Port.Settings = New COMMSettings(BAUD_RATE.CBR_4800,
                                        DATA_BIT.DB_8BITS,
                                        Parity.None,
                                        StopBits.One).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_TCPIP Then
            net.Port.Settings = New COMMSettings(BAUD_RATE.CBR_9600,
                        DATA_BIT.DB_8BITS,
                        Parity.None,
                        StopBits.One).ToString
        End If



        TheVarAddress.NetConfig = net


        ' Must follow the NetConfig write-back so the base sees the new port settings.
        MyBase.InitBase(TheParent, TheVarAddress)


        ' The friendly address is appended directly after the model text, with no separator added.
        Name = "Smart1 Wired C309" & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Left empty, so terminating this device does no device-specific cleanup.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

    ''' <summary>
    ''' Links two tasks only when both are TA_READ or TA_READ_SHORT and they target the same
    ''' variable enum. Datalogger reads are queued by ReadVar as TA_READ_LONG, so they are never
    ''' linked here.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean

        If (task1.Command.Action = TASK_ACTION.TA_READ OrElse
            task1.Command.Action = TASK_ACTION.TA_READ_SHORT) Then
            If (task2.Command.Action = TASK_ACTION.TA_READ OrElse
                task2.Command.Action = TASK_ACTION.TA_READ_SHORT) Then

                Dim varEnumID1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                Dim varEnumID2 As VARS_SM1W = task2.Command.Var.Address.EnumID


                If varEnumID1 = varEnumID2 Then Return True
                If varEnumID1 = VARS_SM1W.VAR_DL_CHANNEL1 AndAlso
                   varEnumID2 = VARS_SM1W.VAR_DL_CHANNEL1 Then Return True


                Return False
            Else
                Return False
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Short reads cover the plain and settings variables, and VAR_DL_CHANNEL1 gets a long read.
    ''' Both are queued at normal priority and return the task's async result. Calibration, start,
    ''' EEPROM reset and model have no read case and throw.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal theVar As Var,
                                      ByVal args As ArrayList) As TaskAsyncResult

        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER,
            VARS_SM1W.VAR_FIRMWARE_VERSION,
            VARS_SM1W.VAR_DL_TIME,
            VARS_SM1W.VAR_DL_TRIGGERTIME,
            VARS_SM1W.VAR_SETUP_PARAMS,
            VARS_SM1W.VAR_ANALOG_INPUT,
             VARS_SM1W.VAR_VALUE

                Dim theTask As Tasks.TaskSM1W = New Tasks.TaskSM1W(TASK_ACTION.TA_READ_SHORT, _parent.Parent.Driver, Me, theVar, args)

                Return TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            Case VARS_SM1W.VAR_DL_CHANNEL1


                Dim theTask As Tasks.TaskSM1W = New Tasks.TaskSM1W(TASK_ACTION.TA_READ_LONG, _parent.Parent.Driver, Me, theVar, args)

                Return TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            Case Else

                ' The exception carries err_NoError as its code, so callers can tell this case
                ' apart only by the message text.
                Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "ReadVar undefined Var")

        End Select
    End Function
    ''' <summary>
    ''' Queues a TA_WRITE task at normal priority for settings that can be sent to the device.
    ''' Firmware, analog input, VAR_VALUE and the datalogger channel are rejected with an exception.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult

        Select Case CType(theVar.Address.EnumID, VARS_SM1W)


            Case VARS_SM1W.VAR_SERIAL_NUMBER,
                     VARS_SM1W.VAR_DL_TIME,
                     VARS_SM1W.VAR_DL_TRIGGERTIME,
                     VARS_SM1W.VAR_DL_RESET_EEPROM,
                     VARS_SM1W.VAR_SETUP_PARAMS,
                     VARS_SM1W.VAR_CALIBRATION_PARAMS,
                     VARS_SM1W.VAR_AVVIO

                Dim theTask As Tasks.TaskSM1W = New Tasks.TaskSM1W(TASK_ACTION.TA_WRITE, _parent.Parent.Driver, Me, theVar, args)
                Return TaskAdd(theTask, TASK_PRIORITY.TP_NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "WriteVar - invalid variable")
        End Select


    End Function

    ''' <summary>
    ''' Left empty, so variable change notifications trigger no device action.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal theVar As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Runs on the driver side for each task. It branches first on the action and then on the
    ''' variable enum, calls the matching helper, and then stores the result with
    ''' SetVarValueByNetRequestEx. Any unknown action or variable throws a CALRAVELException.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)

        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command

        Select Case cmd.Action

            Case TASK_ACTION.TA_READ, TASK_ACTION.TA_READ_SHORT
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        ReadModel(cmd, model)
                        SetVarValueByNetRequestEx(cmd.Var, model)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim firmware As String = String.Empty
                        ReadFirmware(cmd, firmware)
                        SetVarValueByNetRequestEx(cmd.Var, firmware)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim serialNumber As String = String.Empty
                        ReadSerialNumber(cmd, serialNumber)
                        SetVarValueByNetRequestEx(cmd.Var, serialNumber)

                    Case VARS_SM1W.VAR_ANALOG_INPUT
                        ' The value is the reply's bytes as the device sends them.
                        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, cmd.RtnArgs(0))

                    Case VARS_SM1W.VAR_DL_TIME
                        Dim dlTime As Date
                        ReadDLTime(cmd, dlTime)
                        SetVarValueByNetRequestEx(cmd.Var, dlTime)

                    ' Setup, trigger-table and VAR_VALUE reads do nothing while simulating, so the
                    ' variable keeps its previous value.
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            ' Reuses the variable's existing SetupParams when it has one,
                            ' otherwise starts from a new object. ReadSetup then overwrites every
                            ' field.
                            Dim Setup_Params As SetupParams = TryCast(cmd.Var.Value, SetupParams)
                            If Setup_Params Is Nothing Then
                                Setup_Params = New SetupParams()
                            End If
                            ReadSetup(cmd, Setup_Params)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, Setup_Params)
                        End If
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        If cmd.Var.Address.NetConfig.Simulating = False Then

                            ' Same reuse pattern as setup. ReadTab replaces the table's Mission
                            ' list with a new one.
                            Dim Mission_Setup_Table As c309SetupTable = TryCast(cmd.Var.Value, c309SetupTable)
                            If Mission_Setup_Table Is Nothing Then
                                Mission_Setup_Table = New c309SetupTable()
                            End If
                            ReadTab(cmd, Mission_Setup_Table)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_TRIGGERTIME, Mission_Setup_Table)
                        End If
                    Case VARS_SM1W.VAR_VALUE
                        If cmd.Var.Address.NetConfig.Simulating = False Then

                            Dim cj_temperature As Single = 0
                            ReadCJ(cmd, cj_temperature)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_VALUE, cj_temperature)
                        End If


                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "undefined Var")
                End Select

            ' Long reads and datalogger acquisitions both end in the same EEPROM download.
            Case TASK_ACTION.TA_READ_LONG, TASK_ACTION.TA_DL_ACQUISITION

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_DL_CHANNEL1
                        ' Qui devo indicare come deve leggere il varDL_Channel1:

                        If _FirstTime Then
                            ' The first request records its enum. Later requests with a different
                            ' enum leave through Exit Select, which ends only this inner Select,
                            ' so the action completes without downloading anything.
                            _FirstTime = False
                            VarIDDL = cmd.Var.Address.EnumID
                        Else

                            If VarIDDL <> cmd.Var.Address.EnumID Then
                                Exit Select
                            End If

                        End If

                        ReadDataloggerTemp(cmd)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "undefined Var")

                End Select

            Case TASK_ACTION.TA_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        If cmd.Var.Address.NetConfig.Simulating = False Then

                            ' The new value arrives as Args(0) of the queued command, set there by
                            ' WriteVar's args list.
                            Dim serialNumber As String = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0).ToString
                            WriteSerialNumber(cmd, serialNumber)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, serialNumber)
                        End If
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If cmd.Var.Address.NetConfig.Simulating = False Then

                            ' TryCast gives Nothing when Args(0) is not a SetupParams. WriteSetup
                            ' also changes the current limits on this object before it is stored
                            ' back.
                            Dim setup As SetupParams = TryCast(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), SetupParams)
                            WriteSetup(cmd, setup)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, setup)
                        End If
                    Case VARS_SM1W.VAR_DL_TIME
                        ' CDate throws if Args(0) cannot be converted to a date.
                        Dim dlTime As Date = CDate(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0))
                        WriteDLTime(dlTime, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, dlTime)
                    ' Reset and calibration writes update no variable value afterwards.
                    Case VARS_SM1W.VAR_DL_RESET_EEPROM

                        RestartEeprom(cmd)


                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS


                        WriteCalibration(cmd)


                    Case VARS_SM1W.VAR_AVVIO

                        ' WriteAvvio narrows this to one byte, so only 0–255 can be sent.
                        Dim TriggerTime As Integer = CInt(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0))

                        WriteAvvio(cmd, TriggerTime)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, TriggerTime)
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        ' The trigger table is sent, but the variable's value is not refreshed
                        ' afterwards.
                        Dim table As c309SetupTable = TryCast(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), c309SetupTable)

                        WriteDLTriggerTime(table, cmd)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "Net Request undefined Var")
                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "undefined Action")
        End Select
    End Sub

    '#######################################################################################################################
    '# DATALOGGER
    '#######################################################################################################################

    Protected Sub ReadDataloggerTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        ' Download acquisizioni datalogger
        ' bisogna leggere i valori floating (4 byte ciascuno)

        ' qui non si chiede il numero di blocchi ma leggiamo finchè non _
        '' arriva l'ultima risposta che è char(201)
        '      201 finito
        '      202 bloccato x mancanza batteria
        '      255 contenuto non valido, si riprova

        Dim ZeroString() As Byte = Nothing
        ' Holds the payload of one record while it is assembled from several EEPROM packets. With
        ' 249 bytes it fits up to 62 four-byte readings.
        Dim NewReading(248) As Byte
        Dim StartDataLoggerTime As Date
        Dim FirstDateTimeValue As Date
        Dim CurrentBlock As DLBlockWithMission = Nothing
        ' Used only when mFileName is set. It holds the finished blocks until the end marker
        ' arrives, and then they are written to the file in order.
        Dim blockQueue As New Queue(Of DLBlockWithMission)

        Dim msg As String = cmd.ToString



        ' IndiceFirstBuffer counts payload bytes collected for the current record. FlagFirstBuffer
        ' is True when the next packet starts a new record with an 8-byte header.
        Dim IndiceReading, IndiceFirstBuffer As Integer
        ' FlagNewMedia is passed to ReadEEPROM. It is True for the first read and again after a
        ' 255 retry, and False for the reads that follow within a record stream.
        Dim FlagFirstBuffer As Boolean = True, FlagNewMedia As Boolean = True
        ' Set once the end marker 201 has been handled. After that, the outer loop stops calling
        ' ReadEEPROM and reacts only to what ZeroString holds.
        Dim ExitDLFlag As Boolean = False
        ' Counts 255 replies over the whole download. The 31st one aborts with an exception.
        Dim WrongEepromContentCounter As Integer = 0
        Dim StopReading As Boolean

        ' Each pass fetches a reply unless the end marker has been seen, drains data packets in
        ' the inner loop, and then decides from the final short reply whether to stop or go round
        ' again.
        Do

            If Not ExitDLFlag Then
                ReadEEPROM(cmd, FlagNewMedia, ZeroString)


                ' WaitOne with a zero timeout polls the cancel handle without blocking.
                ' Cancellation is checked after every EEPROM read.
                If CType(cmd, ZabutLegacy.Calcara.TaskCommand).Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.err_Cancel)
                End If
            End If

            ' Replies longer than 3 bytes are data packets. A 1-byte reply is a status code
            ' handled after the loop.
            Do While ZeroString.Length > 3
                Dim DeltaTimeFromDL As Double
                Dim NumberOfMedia As Byte
                Dim MissionNumber As Byte

                If FlagFirstBuffer Then

                    Dim str As String = Now.ToString("yy")


                    ' The header carries no year, so the current year is used. If the header says
                    ' month 12 while the clock is in another month, the previous year's two digits
                    ' are used instead; a record from December read in January therefore gets last
                    ' year.
                    If ZeroString(1) <> CByte(Now.Month) AndAlso ZeroString(1) = 12 Then
                        'quando passa dal mese 12 all'1 dell'anno _
                        'successivo il programma non capiva che si _
                        'doveva incrementare l'anno nella data 

                        str = Now.AddYears(-1).ToString("yy")

                    End If

                    ' Header layout: byte 0 day, 1 month, 2 hour, 3 minute, 4 second. The year
                    ' becomes "20" plus two digits. An invalid combination of these bytes makes
                    ' the Date constructor throw.
                    StartDataLoggerTime = New Date(CInt("20" & str), ZeroString(1), ZeroString(0), ZeroString(2), ZeroString(3), ZeroString(4))
                    ' Byte 5 is the sampling interval in minutes, byte 6 the mission number, and
                    ' byte 7 the record's payload length in bytes.
                    DeltaTimeFromDL = CDbl(ZeroString(5))
                    MissionNumber = CByte(ZeroString(6))
                    NumberOfMedia = CByte(ZeroString(7))
                    FlagFirstBuffer = False
                    IndiceFirstBuffer = 0

                    ' Copies everything after the 8-byte header to the start of NewReading. A
                    ' 20-byte packet gives 12 payload bytes, so IndiceFirstBuffer becomes 12.
                    For count As Integer = 0 To ZeroString.Length - 9
                        NewReading(count) = ZeroString(count + 8)
                    Next

                    IndiceFirstBuffer = CByte(IndiceFirstBuffer + (ZeroString.Length - 8))

                Else
                    ' Continuation packets carry no header and are appended right after the bytes
                    ' already collected.
                    For count As Integer = 0 To ZeroString.Length - 1
                        NewReading(count + IndiceFirstBuffer) = ZeroString(count)
                    Next

                    IndiceFirstBuffer = CByte(IndiceFirstBuffer + ZeroString.Length)

                End If

                ' The record is complete once the collected bytes reach the header's length. The
                ' next packet is then treated as a new header.
                If IndiceFirstBuffer >= NumberOfMedia Then

                    IndiceFirstBuffer = 0
                    FlagFirstBuffer = True

                    FirstDateTimeValue = StartDataLoggerTime

                    ' Readings are 4 bytes each. With NumberOfMedia = 12, IndiceMax is 8, so
                    ' offsets 0, 4 and 8 give three values stamped t, t+Δ and t+2Δ. A length below
                    ' 4 makes IndiceMax negative and produces no entries.
                    Dim IndiceMax As Integer = NumberOfMedia - 4

                    ' The block interval is the header minutes times 60. An interval byte of 5
                    ' gives 300.
                    CurrentBlock = New DLBlockWithMission(StartDataLoggerTime,
                                          DeltaTimeFromDL * 60.0R,
                                          MissionNumber)

                    For IndiceReading = 0 To IndiceMax Step 4

                        Dim DLPicReading(3) As Byte
                        For countDl As Integer = 0 To 3
                            DLPicReading(countDl) = NewReading(IndiceReading + countDl)
                        Next

                        'finalmente Value

                        Dim value As Single = CommonSM1W.Value.PicFloattoPC(DLPicReading)

                        CurrentBlock.Enqueue(New StruttureDati.Datalogger.DLEntry(FirstDateTimeValue, value))

                        ' Each reading is stamped one interval after the previous one, starting
                        ' from the header time.
                        FirstDateTimeValue = FirstDateTimeValue.AddMinutes(DeltaTimeFromDL)

                    Next


                    ' Empty blocks are skipped. Without a file name, each block goes straight to
                    ' the channel variable's datalogger queue as soon as it is complete.
                    If IndiceMax >= 0 Then
                        If mFileName = "" Then
                            DirectCast(_vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(CurrentBlock)
                        Else

                            blockQueue.Enqueue(CurrentBlock)
                        End If

                        CurrentBlock = New DLBlockWithMission(StartDataLoggerTime,
                                          DeltaTimeFromDL * 60.0R,
                                          MissionNumber)
                    End If
                End If
                ' Inside the loop, reads always pass False for the new-media flag. The reply
                ' decides whether the inner loop continues.
                ReadEEPROM(cmd, False, ZeroString)

                If CType(cmd, ZabutLegacy.Calcara.TaskCommand).Cancel.WaitOne(0, False) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.err_Cancel)
                End If
            Loop

            ' Defaults to stopping. Only the 201 case and a 255 before the end marker clear it.
            ' Replies of 2–3 bytes, or single bytes other than 201, 202 and 255, end the download.
            StopReading = True
            Select Case ZeroString.Length
                Case 1

                    Select Case ZeroString(0)

                        Case 201
                            'dl finita
                            If blockQueue.Count > 0 Then
                                ' Opens the file with append set to False, so an existing file at
                                ' mFileName is replaced by this download.
                                Dim st As StreamWriter = My.Computer.FileSystem.OpenTextFileWriter(mFileName, False)
                                Dim block As DLBlockWithMission
                                While blockQueue.Count > 0
                                    block = blockQueue.Dequeue
                                    While block.Count > 0
                                        Dim entry As StruttureDati.Datalogger.DLEntry = block.Dequeue
                                        ' Each line holds the time as dd/MM/yy HH:mm:ss, the value
                                        ' and the mission number, separated by the application
                                        ' culture's list separator. For example, with a semicolon
                                        ' separator a line reads "<time>;<value>;<mission>".
                                        st.WriteLine(entry.Time.ToString("dd/MM/yy HH:mm:ss") & My.Application.Culture.TextInfo.ListSeparator & entry.Value.ToString & My.Application.Culture.TextInfo.ListSeparator & block.Mission.ToString)
                                    End While
                                End While
                                st.Close()
                                st.Dispose()
                            End If
                            ' After clearing the EEPROM, the outer loop runs once more without
                            ' ReadEEPROM and acts on whatever ZeroString holds at that point.
                            RestartEeprom(cmd, ZeroString)
                            StopReading = False
                            ExitDLFlag = True

                        Case 202
                            'bloccato x mancanza batteria
                            StopReading = True
                        ' A 255 reply counts toward the limit of 30. Before the end marker it
                        ' requests a fresh read with FlagNewMedia after a 5-second wait; after the
                        ' end marker it stops.
                        Case 255
                            WrongEepromContentCounter += 1
                            If WrongEepromContentCounter > 30 Then
                                Throw New Exception("Too Many Polling Interrupts")
                            End If
                            'alimentazione non disponibile
                            'scrittura med non effettuabile
                            'scaduta pasticca

                            If ExitDLFlag Then
                                Dim dlVar As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1)
                                StopReading = True
                            Else
                                FlagNewMedia = True
                                StopReading = False
                                ' This blocks the task thread for 5 seconds, and cancellation is
                                ' not seen until the next ReadEEPROM returns.
                                System.Threading.Thread.Sleep(5000)
                            End If

                    End Select

            End Select

        Loop Until StopReading

        ' Runs after any normal exit from the loop, including stops caused by 202 or 255.
        SetVarValuesDL()

        If CType(cmd, ZabutLegacy.Calcara.TaskCommand).Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.err_Cancel)

        End If
    End Sub


    ''' <summary>
    ''' Passes the channel variable's current value back through SetVarValueByNetRequestEx after a
    ''' download. ReadDataloggerTemp is its only caller.
    ''' </summary>
    Private Sub SetVarValuesDL()

        Dim Var_DL_Channel As Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1)
        SetVarValueByNetRequestEx(Var_DL_Channel, Var_DL_Channel.Value)
    End Sub

    ''' <summary>
    ''' Replaces the command's Args with the two-byte read command, runs the request synchronously
    ''' through DriverRequest, and decodes RtnArgs(0) into sp. Anything the caller had put in Args
    ''' is lost, which is why WriteCalibration takes its Calibration argument out first.
    ''' </summary>
    Protected Sub ReadSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef sp As SetupParams)

        Dim command() As Byte = {&H8, &HA}

        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Clear()
        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Add(command)

        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(DirectCast(cmd, ZabutLegacy.Calcara.TaskCommand)))

        Dim Setup_Array() As Byte = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())

        Dim ntc_ptc_a_bytes(4) As Byte
        Dim ntc_ptc_b_bytes(4) As Byte
        Dim ntc_ptc_c_bytes(4) As Byte
        Dim min_value_bytes(4) As Byte
        Dim max_value_bytes(4) As Byte
        Dim min_current_bytes(4) As Byte
        Dim max_current_bytes(4) As Byte
        Dim shunt_resistance_bytes(4) As Byte
        Dim fixed_cj_bytes(4) As Byte
        Dim filter_order_bytes(4) As Byte


        ' Reply layout: bytes 0–2 are input type, sensor-break value and CJ flag, followed by ten
        ' 4-byte floats at offsets 3, 7, …, 39 in the order A, B, C, min value, value span, min
        ' current, current span, shunt, fixed CJ, filter order. The reply must be at least 43
        ' bytes.
        For i As Integer = 0 To 3
            ntc_ptc_a_bytes(i) = Setup_Array(i + 3)
            ntc_ptc_b_bytes(i) = Setup_Array(i + 7)
            ntc_ptc_c_bytes(i) = Setup_Array(i + 11)
            min_value_bytes(i) = Setup_Array(i + 15)
            max_value_bytes(i) = Setup_Array(i + 19)
            min_current_bytes(i) = Setup_Array(i + 23)
            max_current_bytes(i) = Setup_Array(i + 27)
            shunt_resistance_bytes(i) = Setup_Array(i + 31)
            fixed_cj_bytes(i) = Setup_Array(i + 35)
            filter_order_bytes(i) = Setup_Array(i + 39)

        Next

        With sp
            .Input_Type = Setup_Array(0)
            .Sensor_BD_Value = Setup_Array(1)
            ' Any non-zero byte enables cold-junction compensation.
            If Setup_Array(2) <> 0 Then

                .is_CJ_Enabled = True
            Else
                .is_CJ_Enabled = False

            End If
            .NTC_PTC_A = CommonSM1W.Value.PicFloattoPC(ntc_ptc_a_bytes)
            .NTC_PTC_B = CommonSM1W.Value.PicFloattoPC(ntc_ptc_b_bytes)
            .NTC_PTC_C = CommonSM1W.Value.PicFloattoPC(ntc_ptc_c_bytes)
            .Min_value = CommonSM1W.Value.PicFloattoPC(min_value_bytes)
            Dim max_current As Single = CommonSM1W.Value.PicFloattoPC(max_current_bytes)
            .Min_Current = CommonSM1W.Value.PicFloattoPC(min_current_bytes)
            Dim max_value As Single = CommonSM1W.Value.PicFloattoPC(max_value_bytes)
            ' The device stores spans, so the maxima are rebuilt by adding the minimum. For
            ' example, min value −50 with a stored span of 200 gives Max_value 150.
            .Max_Current = max_current + .Min_Current
            .Max_value = max_value + .Min_value
            .Shunt_Resistance = CommonSM1W.Value.PicFloattoPC(shunt_resistance_bytes)
            .Fixed_CJ = CommonSM1W.Value.PicFloattoPC(fixed_cj_bytes)
            .FilterOrder = CommonSM1W.Value.PicFloattoPC(filter_order_bytes)
        End With
    End Sub

    ''' <summary>
    ''' Encodes setup into the 44-byte block in the layout ReadSetup expects and sends it with the
    ''' two-byte write command, using the setup variable's protocol settings. The request runs
    ''' through DriverRequest with the same command object.
    ''' </summary>
    Protected Sub WriteSetup(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal setup As SetupParams)


        Dim ev As ZabutLegacy.Calcara.TaskCommandEventArgs = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim nextvar As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS

        Dim setup_params(43) As Byte


        Dim ntc_ptc_a_bytes(4) As Byte
        Dim ntc_ptc_b_bytes(4) As Byte
        Dim ntc_ptc_c_bytes(4) As Byte
        Dim min_value_bytes(4) As Byte
        Dim max_value_bytes(4) As Byte
        Dim min_current_bytes(4) As Byte
        Dim max_current_bytes(4) As Byte
        Dim shunt_resistance_bytes(4) As Byte
        Dim fixed_cj_bytes(4) As Byte
        Dim filter_order_bytes(4) As Byte
        Dim diffcurr As Single
        Dim diffvalue As Single

        With setup
            ' These overwrite the caller's SetupParams, so after any setup write the stored object
            ' reports a current range of 0 to 65536 whatever was passed in.
            .Min_Current = 0.0F
            .Max_Current = 65536.0F

            'questo viene da diff

            diffcurr = .Max_Current - .Min_Current
            ' Spans are what the device stores. Min 0 and max 65536 give a current span of 65536;
            ' a value range of −50…150 sends 200.
            diffvalue = .Max_value - .Min_value

            ' CByte throws OverflowException for an enum value outside 0–255.
            setup_params(0) = CByte(.Input_Type)
            setup_params(1) = CByte(.Sensor_BD_Value)
            If .is_CJ_Enabled Then

                setup_params(2) = &H1
            Else
                setup_params(2) = &H0
            End If
            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_A, ntc_ptc_a_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_B, ntc_ptc_b_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_C, ntc_ptc_c_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.Min_value, min_value_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(diffcurr, max_current_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.Min_Current, min_current_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(diffvalue, max_value_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.Shunt_Resistance, shunt_resistance_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.Fixed_CJ, fixed_cj_bytes)
            CommonSM1W.Value.SinglePCtoPicFloat(.FilterOrder, filter_order_bytes)

        End With

        ' Same offsets as ReadSetup. Index 43 of the buffer is never written and goes out as zero.
        For i As Int32 = 0 To 3
            setup_params(3 + i) = ntc_ptc_a_bytes(i)
            setup_params(7 + i) = ntc_ptc_b_bytes(i)
            setup_params(11 + i) = ntc_ptc_c_bytes(i)
            setup_params(15 + i) = min_value_bytes(i)
            setup_params(19 + i) = max_value_bytes(i)
            setup_params(23 + i) = min_current_bytes(i)
            setup_params(27 + i) = max_current_bytes(i)
            setup_params(31 + i) = shunt_resistance_bytes(i)
            setup_params(35 + i) = fixed_cj_bytes(i)
            setup_params(39 + i) = filter_order_bytes(i)
        Next

        Dim cmdbytes() As Byte = {&H5, &HA}
        With cmd
            With CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args
                .Clear()
                .Add(cmdbytes)
                .Add(setup_params)
            End With
            ' Borrowing the protocol settings from the setup variable makes this request behave
            ' like a setup access, whichever variable the command came from.
            .ProtocolConfig = _vars.ItemFromID(nextvar).ProtocolConfig
            .DriverRequest(ev)
        End With

    End Sub

    ''' <summary>
    ''' Switches the device into the calibration input mode for the requested step, waits, and then
    ''' sends the step command. The setup used is the one just read from the device, so all other
    ''' setup fields are written back unchanged apart from the current limits that WriteSetup
    ''' forces.
    ''' </summary>
    Protected Sub WriteCalibration(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim ev As ZabutLegacy.Calcara.TaskCommandEventArgs = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim nextvar As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
        Dim calibration_step(0) As Byte


        ' Must come before ReadSetup, because ReadSetup clears Args and replaces Args(0) with its
        ' own command bytes.
        Dim calib As Calibration = DirectCast(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), Calibration)

        Dim setup As New SetupParams()
        ReadSetup(cmd, setup)

        ' ZERO and SPAN both use the millivolt calibration mode. The resistance steps choose 3- or
        ' 4-wire resistance calibration, and NONE throws before anything is written.
        Select Case calib.TheStep
            Case eCalibration_Step.ZERO, eCalibration_Step.SPAN
                setup.Input_Type = eInputType.INPUT_CALIBRATION_MV
            Case eCalibration_Step.RESISTANCE_3W
                setup.Input_Type = eInputType.INPUT_CALIBRATION_RESISTANCE_3_WIRE
            Case eCalibration_Step.RESISTANCE_4W
                setup.Input_Type = eInputType.INPUT_CALIBRATION_RESISTANCE_4_WIRE

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.err_NoError, "Calibration step undefined")
        End Select


        ' Checking cancellation here avoids changing the device's input type when the task is
        ' already cancelled.
        If CType(cmd, ZabutLegacy.Calcara.TaskCommand).Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.err_Cancel)
        End If

        WriteSetup(cmd, setup)

        ' About 2 seconds (200 × 10 ms) pass between the mode change and the step command, with
        ' cancellation polled every 10 ms.
        For i As Integer = 1 To 200
            If CType(cmd, ZabutLegacy.Calcara.TaskCommand).Cancel.WaitOne(0, False) Then
                Throw New CALRAVELException(CALRAVEL_ERR.err_Cancel)
            End If
            System.Threading.Thread.Sleep(10)

        Next

        Dim cmdbytes() As Byte = {&H7, &HA}
        ' The step's enum value is the payload, for example SPAN sends 2 and RESISTANCE_4W sends
        ' 4.
        calibration_step(0) = CByte(calib.TheStep)
        With cmd
            With CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args
                .Clear()
                .Add(cmdbytes)
                .Add(calibration_step)
            End With
            ' Again uses the setup variable's protocol settings rather than the calibration
            ' variable's own.
            .ProtocolConfig = _vars.ItemFromID(nextvar).ProtocolConfig

            .DriverRequest(ev)
        End With
    End Sub
    ''' <summary>
    ''' Sends the start command with a single trigger-time byte. CByte throws OverflowException when
    ''' TriggerTime is outside 0–255, before anything is sent.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal TriggerTime As Integer)

        Dim ev As ZabutLegacy.Calcara.TaskCommandEventArgs = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim nextvar As VARS_SM1W = VARS_SM1W.VAR_AVVIO

        Dim p1(0) As Byte
        p1(0) = CByte(TriggerTime)

        Dim cmdBytes() As Byte = {&H6, &HB}
        With cmd
            With CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args
                .Clear()
                .Add(cmdBytes)
                .Add(p1)
            End With
            ' Unlike calibration, this uses the start variable's own protocol settings.
            .ProtocolConfig = _vars.ItemFromID(nextvar).ProtocolConfig
            .DriverRequest(ev)
        End With
    End Sub

    ''' <summary>
    ''' Builds the trigger table payload: six bytes per mission entry, giving a 1-based index
    ''' followed by day, hour, minute, tc and life. Two entries give 12 bytes with indexes 1 and 2.
    ''' An empty Mission list sends the command with an empty payload.
    ''' </summary>
    Protected Overloads Sub WriteDLTriggerTime(ByVal table As c309SetupTable, ByVal cmd As CALRAVEL.Tasks.TaskCommand)


        Dim ev As ZabutLegacy.Calcara.TaskCommandEventArgs = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)


        ' The command bytes come from the base class's WriteCommands table rather than being
        ' written out here.
        Dim command_bytes() As Byte = WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)

        Dim Command_Values As New List(Of Byte)

        ' The index is a Byte, so it runs 1, 2, 3, … in entry order.
        Dim index As Byte = 1
        For Each t As c309TableItem In table.Mission
            Command_Values.Add(index)
            Command_Values.Add(t.day)
            Command_Values.Add(t.hour)
            Command_Values.Add(t.min)
            Command_Values.Add(CByte(t.tc))
            Command_Values.Add(CByte(t.life))

            index += 1
        Next


        With CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args
            .Clear()
            .Add(command_bytes)
            .Add(Command_Values.ToArray)
        End With
        ' The command's current ProtocolConfig is left unchanged for this request.
        cmd.DriverRequest(ev)
    End Sub


    ''' <summary>
    ''' Sends the table read command and rebuilds st.Mission from the reply. Byte 0 is the entry
    ''' count, and entry i is read from bytes 1+6i to 5+6i as day, hour, minute, tc and life. With a
    ''' count of 2, the second entry's day is byte 7.
    ''' </summary>
    Protected Sub ReadTab(cmd As CALRAVEL.Tasks.TaskCommand, ByRef st As c309SetupTable)


        Dim command_bytes() As Byte = ReadCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)
        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Clear()
        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Add(command_bytes)
        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(DirectCast(cmd, ZabutLegacy.Calcara.TaskCommand)))

        Dim tab_bytes() As Byte = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())

        ' The previous list is replaced, so entries the device did not return are dropped. A count
        ' of 0 leaves an empty list.
        st.Mission = New List(Of c309TableItem)
        For i As Integer = 0 To tab_bytes(0) - 1

            Dim itab_temp As c309TableItem = New c309TableItem
            ' Entry numbers are generated from the position in the reply rather than read from it.
            itab_temp.Num = CByte(i + 1)
            itab_temp.day = tab_bytes(1 + (i * 6))
            itab_temp.hour = tab_bytes(2 + (i * 6))
            itab_temp.min = tab_bytes(3 + (i * 6))
            itab_temp.tc = tab_bytes(4 + (i * 6))
            itab_temp.life = tab_bytes(5 + (i * 6))

            st.Mission.Add(itab_temp)
        Next

    End Sub

    ''' <summary>
    ''' The whole reply array is passed to PicFloattoPC as one device float and the result is
    ''' returned through cj.
    ''' </summary>
    Protected Sub ReadCJ(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef cj As Single)
        Dim command_bytes() As Byte = ReadCommands(VARS_SM1W.VAR_VALUE)
        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Clear()
        CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args.Add(command_bytes)
        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(DirectCast(cmd, ZabutLegacy.Calcara.TaskCommand)))
        Dim c() As Byte = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        cj = CommonSM1W.Value.PicFloattoPC(c)
    End Sub


    ''' <summary>
    ''' Returns Nothing, so this device provides no client listener for any port.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener

        Return Nothing

    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow

        Get
            ' Each read of the property calls LoadWindow and Init again with this device as both
            ' owner arguments.
            Dim wind As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC309")

            wind.Init("", Me, Me)
            Return wind
        End Get

    End Property
    ''' <summary>
    ''' Answers only FileName, DeviceModel and AddressDriver. Any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        Dim _res As Object = Nothing

        If Name = "FileName" Then
            _res = mFileName
        ElseIf Name = "DeviceModel" Then
            _res = "SM1WC309"
        ElseIf Name = "AddressDriver" Then
            _res = MyBase.Address
        End If

        Return _res

    End Function

    ''' <summary>
    ''' Only FileName is stored. Value.ToString throws NullReferenceException on Nothing, so
    ''' clearing the name needs an empty string, which switches downloads back to the channel
    ''' variable.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        If Name = "FileName" Then
            mFileName = Value.ToString
        End If

    End Sub


    ''' <summary>
    ''' Any exception, including a lookup of an unknown variable name, is turned into a Nothing
    ''' result. Variables outside the readable list, such as calibration, start and the datalogger
    ''' channel, also return Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        'we trap exceptions here _
        ' cos var name may not be in table
        Try

            Dim v As Var = Vars.ItemFromID(VarName)
            Dim value As VARS_SM1W = v.Address.EnumID

            Select Case value

                Case VARS_SM1W.VAR_SERIAL_NUMBER,
                     VARS_SM1W.VAR_FIRMWARE_VERSION,
                     VARS_SM1W.VAR_DL_TIME,
                     VARS_SM1W.VAR_DL_TRIGGERTIME,
                     VARS_SM1W.VAR_SETUP_PARAMS,
                     VARS_SM1W.VAR_ANALOG_INPUT,
                     VARS_SM1W.VAR_VALUE
                    Select Case PropName
                        Case "VarMon"
                            Return CShort(v.VarMon)

                        Case "Value"

                            ' Complex values are returned as bytes from BinSerializeEx, matching
                            ' ExecuteVarWrite, which deserializes the same kinds of value. Plain
                            ' values are returned as they are.
                            If (value = VARS_SM1W.VAR_SETUP_PARAMS Or value = VARS_SM1W.VAR_REALTIME_PARAMS Or value = VARS_SM1W.VAR_DL_TRIGGERTIME) Then
                                Return BinSerializeEx.ObjectToBytes(v.Value)
                            Else
                                Return v.Value
                            End If
                        Case "PolledValueAcquired"
                            Return v.PolledValueAcquired
                        Case "Interval"
                            Return v.Interval
                        Case "ValueIsValid"
                            Return v.ValueIsValid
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
    ''' Left empty, so property writes through this entry point are ignored for every variable.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub


    ''' <summary>
    ''' Unlike GetVarProp, there is no exception handling, so a failing lookup propagates to the
    ''' caller. The datalogger channel is included here, so a named read can start a download.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult

        'l'elenco dovrebbe essere completo di tutte le Vars supportate _
        'non serve catchare l'errore

        Dim v As Var = Vars.ItemFromID(VarName)
        Dim value As VARS_SM1W = v.Address.EnumID

        Select Case value
            Case VARS_SM1W.VAR_SERIAL_NUMBER,
             VARS_SM1W.VAR_FIRMWARE_VERSION,
             VARS_SM1W.VAR_DL_TIME,
             VARS_SM1W.VAR_DL_TRIGGERTIME,
             VARS_SM1W.VAR_SETUP_PARAMS,
             VARS_SM1W.VAR_ANALOG_INPUT,
             VARS_SM1W.VAR_DL_CHANNEL1,
            VARS_SM1W.VAR_VALUE


                ' Reads start with an empty argument list. Any other enum returns Nothing instead
                ' of a task result.
                Return v.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select

    End Function

    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult

        Dim v As Var = Vars.ItemFromID(VarName)
        Dim _res As TaskAsyncResult

        Dim varEnum As VARS_SM1W = v.Address.EnumID
        Dim args As ArrayList

        Select Case varEnum

            Case VARS_SM1W.VAR_SERIAL_NUMBER,
                     VARS_SM1W.VAR_DL_TIME,
                     VARS_SM1W.VAR_DL_TRIGGERTIME,
                     VARS_SM1W.VAR_DL_RESET_EEPROM,
                     VARS_SM1W.VAR_SETUP_PARAMS,
                     VARS_SM1W.VAR_CALIBRATION_PARAMS,
                     VARS_SM1W.VAR_AVVIO


                args = New ArrayList
                ' Calibration, setup and trigger-table values must arrive as serialized byte
                ' arrays. CType throws InvalidCastException for anything else, before a task is
                ' queued.
                If varEnum = VARS_SM1W.VAR_CALIBRATION_PARAMS _
                Or varEnum = VARS_SM1W.VAR_SETUP_PARAMS _
                Or varEnum = VARS_SM1W.VAR_DL_TRIGGERTIME Then

                    args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    args.Add(Value)
                End If

                ' Returns the write's async result. Enums outside the writable list return Nothing
                ' without touching the device.
                _res = v.Write(args)

            Case Else
                _res = Nothing
        End Select

        Return _res


    End Function
End Class
