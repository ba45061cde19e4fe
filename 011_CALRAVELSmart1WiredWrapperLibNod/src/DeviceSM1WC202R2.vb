Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.CommonSM1W
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Vars

Public Class DeviceSM1WC202R2
    Inherits DeviceSM1WC825
    Public Sub New()
        MyBase.New()
    End Sub


    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            'Se almacenan las siguientes variables:
            Case "DeviceModel" : Return "SM1WC202R2"
            Case "AddressDriver" : Return MyBase.Address
            Case Else
                ' Only DeviceModel and AddressDriver are logged; any other name returns
                ' Nothing.
                Return Nothing
        End Select
    End Function
    Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)
        'propiedades que definen a DeviceSM1WC825 , le doy los valores por default
        _deviceType = DEVICE_TYPE.DT_SMART1
        _deviceModel = DEVICE_MODEL_SM1W.DM_C202R2.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C202R2
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim settings As COMMSettings
        Dim varAddressDriver As NetConfig
        varAddressDriver = TheVarAddress.NetConfig
        ' RS232 and USB ports run at 4800 baud and network ports at 9600, both 8N1. Any other
        ' port type keeps its existing settings.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PRTT_RS232 Or _
           TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PRTT_USB Then
            settings = New COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)
            varAddressDriver.Port.Settings = settings.ToString

        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PRTT_NET Then
            settings = New COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)
            varAddressDriver.Port.Settings = settings.ToString
        End If
        ' The settings must be written back before InitBase, which receives this VarAddress.
        TheVarAddress.NetConfig = varAddressDriver
        MyBase.InitBase(TheParent, TheVarAddress)

        Me.Name = "Smart1 Wired C202R2-DAM" & TheVarAddress.FullFriendlyAddress
    End Sub

    '/********************************************************************/
    '/* attende il read o write attivato da GetLogVal() o SetLogVal()    */
    '/********************************************************************/
    Protected Overrides Sub NetRequest(args As TaskCommandEventArgs)
        Dim Cmd As CALRAVEL.Tasks.TaskCommand
        Dim varLog As VARS_SM1W
        Cmd = args.Command

        Select Case Cmd.Action
            Case TASK_ACTION.TA_READ, _
                 TASK_ACTION.TA_POLLING

                varLog = Cmd.Var.Address.EnumID
                Select Case varLog
                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        ' leggo la var comando MODEL dal device
                        ReadModel(Cmd, model)
                        ' scrivo il valore che è stato letto dal device
                        SetVarValueByNetRequestEx(Cmd.Var, model)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim firmware As String = String.Empty
                        ' leggo la var comando FIRMWARE VERSION dal device
                        ReadFirmware(Cmd, firmware)
                        ' scrivo il valore che è stato letto dal device
                        SetVarValueByNetRequestEx(Cmd.Var, firmware)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim serial As String = String.Empty
                        ' leggo la var comando SerialNumber dal device
                        ReadSerialNumber(Cmd, serial)
                        ' scrivo il valore che è stato letto dal device
                        SetVarValueByNetRequestEx(Cmd.Var, serial)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim addr As Integer = 0
                        ' leggo la var comando Address dal device
                        ReadAddr(Cmd, addr)
                        ' scrivo il valore che è stato letto dal device
                        SetVarValueByNetRequestEx(Cmd.Var, addr)

                    Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT
                        ' While simulating, nothing is read and the var keeps its current
                        ' value.
                        If Cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
                        ' The setup is read from the device only on the first measurement poll
                        ' and then kept in mSetupParams. A later setup read or setup write
                        ' replaces it, so the input type used below follows the latest setup.
                        If mSetupParams Is Nothing Then
                            ' leggo a runtime le soglie solo una volta ma non memorizzo la variabile perchè servono solo internamente
                            Dim SetupParams As SetupParams = TryCast(Cmd.Var.Value, SetupParams)
                            If SetupParams Is Nothing Then
                                SetupParams = New SetupParams
                            End If
                            ReadSetup(Cmd, SetupParams)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, SetupParams)
                            mSetupParams = SetupParams
                        End If

                        Dim RealTime As RealTime = TryCast(Cmd.Var.Value, RealTime)
                        If RealTime Is Nothing Then
                            RealTime = New RealTime
                        End If
                        ReadRealTime(Cmd, RealTime)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, RealTime)

                        ' The input type decides what is published. For DIGITAL, INPUT_MV_LC,
                        ' INPUT_V and INPUT_V_LC only the realtime block is stored.
                        ' Thermocouple, RTD, NTC and PTC inputs publish temperature and
                        ' current output. INPUT_MV and INPUT_MA publish millivolt.
                        Select Case mSetupParams.Input_Type
                            Case eInputType.DIGITAL, eInputType.INPUT_MV_LC, eInputType.INPUT_V, eInputType.INPUT_V_LC
                            Case eInputType.INPUT_TC_T, _
                                 eInputType.INPUT_TC_J, _
                                 eInputType.INPUT_TC_K, _
                                 eInputType.INPUT_TC_N, _
                                 eInputType.INPUT_TC_S, _
                                 eInputType.INPUT_TC_B, _
                                 eInputType.INPUT_TC_R, _
                                 eInputType.INPUT_PT100_4_WIRE, _
                                 eInputType.INPUT_PT100_3_WIRE, _
                                 eInputType.INPUT_NI100_4_WIRE, _
                                 eInputType.INPUT_NI100_3_WIRE, _
                                 eInputType.INPUT_NTC, _
                                 eInputType.INPUT_PTC

                                SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, RealTime.Temperature)
                                Dim Current_OutPut As Single
                                Current_OutPut = RealTime.Current_OutPut
                                SetVarValueByNetRequestEx(VARS_SM1W.VAR_CURRENT, Current_OutPut)
                            Case eInputType.INPUT_MV, eInputType.INPUT_MA
                                Dim millivolt As Single
                                ' Init sets the C202R2 model, so this branch is taken only if
                                ' EnumDeviceModel has been changed to C510R2 afterwards.
                                If Me.EnumDeviceModel = DEVICE_MODEL_SM1W.DM_C510R2 Then
                                    SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, RealTime.Temperature)
                                Else
                                    millivolt = RealTime.millivolt
                                    SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, millivolt)
                                End If
                        End Select

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If Cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
                        Dim SetupParams As SetupParams = TryCast(Cmd.Var.Value, SetupParams)
                        If SetupParams Is Nothing Then
                            SetupParams = New SetupParams
                        End If
                        ReadSetup(Cmd, SetupParams)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, SetupParams)
                        mSetupParams = SetupParams

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, _
                                                  New String() {"undefined Var"})
                End Select
            Case TASK_ACTION.TA_WRITE
                varLog = Cmd.Var.Address.EnumID
                Select Case varLog
                    Case VARS_SM1W.VAR_SERIAL_NUMBER

                        If Cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
                        ' The value is taken from Args(0) before the write call, because the
                        ' write helpers clear Args to build their own request.
                        Dim newValue As String = CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args(0).ToString
                        WriteSerialNumber(Cmd, newValue)

                        ' devo scrivere sulla onlyvar con lo stesso nome ma non accessibile 
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, newValue)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        ' per essere certo di non fare cazzate salvo sulla flash
                        ' per un valore che io o un utente abbia scritto
                        ' dopo il POll ( altriemnti modifiche temporanee effettuate
                        ' con la tastiera del device sarebbero perse
                        If Cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub

                        ' Args(0) must be read here, before WriteSetup clears Args. If it is
                        ' not a SetupParams, setup is Nothing and WriteSetup fails on its
                        ' first member access.
                        Dim setup As SetupParams = TryCast(CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), SetupParams)
                        'metti la variabile che va modificata come parametro
                        WriteSetup(Cmd, setup)
                        ' una volta scritto il valore so che le soglie sono diverse potrei rileggerle
                        ' e rileggermi anche vvar AIn, ed aggiornare el VARS_SM1W.VAR_ANALOG_INPUT
                        ' al prossimo poll
                        ' evito di rileggerle perchè nn servono nel poll attuale ma solo
                        ' nei prossimi comunque possiamo farlo se occorre
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, setup)
                        mSetupParams = setup
                    ' Unlike the other writes, this branch does not check Simulating, so the
                    ' request reaches the driver while simulating. The address write, the
                    ' calibration and the correction write all behave this way.
                    Case VARS_SM1W.VAR_ADDRESS


                        ' Args(0) is converted implicitly to Integer, so a non-numeric
                        ' argument throws InvalidCastException before anything is sent.
                        Dim newValue As Integer = CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args(0)
                        WriteAddr(Cmd, newValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, newValue)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        ' non posso ricalibrarmi da solo quindi non leggero' cal params
                        ' prima dei setup params aggiorno anche tutti gli altri
                        ' parametri non letti la prima volta
                        ' ( Non potevo fare prima perchè la descrizione delle
                        ' var comando a priori l'ho scritta solo ora
                        ' è nella descrizione che decide

                        WriteCalibration(Cmd)

                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim newValue As Integer = CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args(0)
                        WriteCorrection(Cmd, newValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, newValue)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, _
                                                  New String() {"Net Request undefined Var"})
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, _
                                          New String() {"undefined Action"})
        End Select

    End Sub

    Protected Overrides Sub ReadRealTime(Cmd As CALRAVEL.Tasks.TaskCommand, ByRef rt As RealTime)

        'creo un buffer x i dati ricevuti 
        Dim request() As Byte = {0, 10}

        ' Args is cleared first so that only this header reaches the driver. Any argument the
        ' caller left there is discarded.
        CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args.Clear()
        CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args.Add(request)
        Cmd.DriverRequest(New TaskCommandEventArgs(Cmd))
        ' The reply is read from RtnArgs(0) as soon as DriverRequest returns, so the request
        ' must have completed by then.
        Dim args() As Byte = CType(Cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0)

        Dim byt_sbd(3) As Byte
        Dim byt_temperature(3) As Byte
        Dim byt_resistence(3) As Byte
        Dim byt_CJ_temperature(3) As Byte
        Dim byt_current(3) As Byte

        Dim i As Integer
        ' The realtime reply layout is: byte 0 status, then five 4-byte floats at offsets 1
        ' (millivolt), 5 (temperature), 9 (resistance), 13 (current output) and 17 (CJ
        ' temperature). The reply needs at least 21 bytes.
        For i = 0 To 3
            byt_sbd(i) = args(1 + i)
            byt_CJ_temperature(i) = args(1 + i + 16)
            byt_current(i) = args(1 + i + 12)
            byt_temperature(i) = args(1 + i + 4)
            byt_resistence(i) = args(1 + i + 8)

        Next


        With rt
            ' These two lines only print the var timestamp and its age in seconds; they do not
            ' affect rt.
            Console.WriteLine(Cmd.Var.ValueTimeStamp)
            Dim TimeStamp As New ZabutLegacy.Adranon.TimeSpanEx(Cmd.Var.ValueTimeStamp)
            Dim nowdate As New ZabutLegacy.Adranon.TimeSpanEx(Now)

            Console.WriteLine(CType(nowdate.TimeSpan - TimeStamp.TimeSpan, TimeSpan).TotalSeconds)

            ' Only a status byte of exactly zero sets isSBD; any other value clears it.
            If args(0) = &H0 Then .isSBD = True Else .isSBD = False
            .millivolt = Value.PicFloattoPC(byt_sbd)
            .Temperature = Value.PicFloattoPC(byt_temperature)
            .Resistance = Value.PicFloattoPC(byt_resistence)
            .CJ_Temperature = Value.PicFloattoPC(byt_CJ_temperature)
            .Current_OutPut = Value.PicFloattoPC(byt_current)


        End With

    End Sub


#Region " read"
    Protected Overrides Sub ReadSetup(Cmd As CALRAVEL.Tasks.TaskCommand, ByRef sp As SetupParams)

        'creo un buffer x i dati ricevuti 
        Dim request() As Byte = {1, 10}

        CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args.Clear()
        CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args.Add(request)
        Cmd.DriverRequest(New TaskCommandEventArgs(Cmd))
        Dim args() As Byte = CType(Cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0)


        Dim byt_NTC_PTC_A(4) As Byte
        Dim byt_NTC_PTC_B(4) As Byte
        Dim byt_NTC_PTC_C(4) As Byte
        Dim byt_Min_mV_V(4) As Byte
        Dim byt_Max_mV_V(4) As Byte
        Dim byt_Shunt_Resistence(4) As Byte
        Dim byt_Fixed_CJ(4) As Byte
        Dim byt_FilterOrder(4) As Byte
        Dim byt_Min_mA(4) As Byte
        Dim byt_Max_mA(4) As Byte

        Dim i As Integer
        ' The setup reply layout is: byte 0 input type, byte 1 sensor BD value, byte 2 CJ
        ' flag, then ten 4-byte floats from offset 3 to 42. The reply must be at least 43
        ' bytes or indexing throws. WriteSetup builds the same layout, so the offsets here and
        ' there must match.
        For i = 0 To 3
            byt_NTC_PTC_A(i) = args(3 + i)
            byt_NTC_PTC_B(i) = args(7 + i)
            byt_NTC_PTC_C(i) = args(11 + i)
            byt_Min_mV_V(i) = args(15 + i)
            byt_Max_mV_V(i) = args(19 + i)
            byt_Min_mA(i) = args(23 + i)
            byt_Max_mA(i) = args(27 + i)
            byt_Shunt_Resistence(i) = args(31 + i)
            byt_Fixed_CJ(i) = args(35 + i)
            byt_FilterOrder(i) = args(39 + i)

        Next

        With sp
            ' Input type and sensor BD value are single raw bytes. Any nonzero byte 2 enables
            ' cold junction compensation.
            .Input_Type = args(0)
            .Sensor_BD_Value = args(1)
            If args(2) <> 0 Then
                .is_CJ_Enabled = True
            Else
                .is_CJ_Enabled = False
            End If

            .NTC_PTC_A = Value.PicFloattoPC(byt_NTC_PTC_A)
            .NTC_PTC_B = Value.PicFloattoPC(byt_NTC_PTC_B)
            .NTC_PTC_C = Value.PicFloattoPC(byt_NTC_PTC_C)
            .Min_value = Value.PicFloattoPC(byt_Min_mV_V)
            Dim tempMaxV As Single = Value.PicFloattoPC(byt_Max_mV_V)
            .Min_Current = Value.PicFloattoPC(byt_Min_mA)
            Dim tempMaxI As Single = Value.PicFloattoPC(byt_Max_mA)

            '##########################################
            ' Per la 202 fortemante modificato
            ' non legge ne modifica in modo coretto
            ' ,l'utente, i valori dei di ingresso
            '##########################################


            ' Per ora Le soglie in V e in A calcolo max sempre assoluto
            ' rispetto all' offset quindi
            ' in V può differire dal valore in , in A e in 16 bit,per effeto dell' offset

            ' max ed min x V f(MaxMin corrente)
            .Max_Current = tempMaxI + .Min_Current
            ' On the wire both maxima are spans above the minimum, not absolute limits. For
            ' example, a read of min 4 and span 16 gives Max_Current 20, and min 0.5 with span
            ' 2 gives Max_value 2.5. WriteSetup applies the reverse step, so the two must stay
            ' in step.
            .Max_value = tempMaxV + .Min_value

            .Shunt_Resistance = Value.PicFloattoPC(byt_Shunt_Resistence)
            .Fixed_CJ = Value.PicFloattoPC(byt_Fixed_CJ)
            .FilterOrder = Value.PicFloattoPC(byt_FilterOrder)
        End With

    End Sub
#End Region
#Region " writes"
    Protected Overrides Sub WriteSetup(Cmd As CALRAVEL.Tasks.TaskCommand, setup As SetupParams)

        Dim varlog As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
        Dim event_args As New TaskCommandEventArgs(Cmd)
        ' This is 44 bytes. Offsets 0 to 42 are filled below and byte 43 is never set, so it
        ' goes out as zero.
        Dim buf(43) As Byte
        Dim byt_NTC_PTC_A(4) As Byte
        Dim byt_NTC_PTC_B(4) As Byte
        Dim byt_NTC_PTC_C(4) As Byte
        Dim byt_Min_mV_V(4) As Byte
        Dim byt_Max_mV_V(4) As Byte
        Dim byt_Shunt_Resistence(4) As Byte
        Dim byt_Fixed_CJ(4) As Byte
        Dim byt_FilterOrder(4) As Byte
        Dim byt_Min_mA(4) As Byte
        Dim byt_Max_mA(4) As Byte
        Dim request() As Byte

        Dim intervallo_corrente, intervallo_tensione As Single

        With setup

            ' aggiornamento struttura
            .Min_Current = 0
            ' These two writes change the caller's SetupParams, so the object stored
            ' afterwards under VAR_SETUP_PARAMS holds Min_Current 0 and Max_Current 65536
            ' whatever was passed in. The current span sent is therefore always 65536.
            .Max_Current = 65536
            intervallo_corrente = .Max_Current - .Min_Current
            ' The voltage maximum goes out as a span. For example, Min_value 0.5 and Max_value
            ' 2.5 send 2.0, which ReadSetup adds back to the minimum.
            intervallo_tensione = .Max_value - .Min_value

            ' CByte throws OverflowException if the input type or BD value is outside 0 to
            ' 255.
            buf(0) = CByte(.Input_Type)

            buf(1) = CByte(.Sensor_BD_Value)
            If .is_CJ_Enabled = True Then
                buf(2) = 1
            Else
                buf(2) = 0
            End If
            Value.SinglePCtoPicFloat(.NTC_PTC_A, byt_NTC_PTC_A)
            Value.SinglePCtoPicFloat(.NTC_PTC_B, byt_NTC_PTC_B)
            Value.SinglePCtoPicFloat(.NTC_PTC_C, byt_NTC_PTC_C)
            Value.SinglePCtoPicFloat(.Min_value, byt_Min_mV_V)
            Value.SinglePCtoPicFloat(intervallo_corrente, byt_Max_mA)
            Value.SinglePCtoPicFloat(.Min_Current, byt_Min_mA)
            ' la max viene come distacco tra di se'
            Value.SinglePCtoPicFloat(intervallo_tensione, byt_Max_mV_V)
            Value.SinglePCtoPicFloat(.Shunt_Resistance, byt_Shunt_Resistence)
            Value.SinglePCtoPicFloat(.Fixed_CJ, byt_Fixed_CJ)
            Value.SinglePCtoPicFloat(.FilterOrder, byt_FilterOrder)


        End With

        For i As Integer = 0 To 3
            buf(3 + i) = byt_NTC_PTC_A(i)
            buf(7 + i) = byt_NTC_PTC_B(i)
            buf(11 + i) = byt_NTC_PTC_C(i)
            buf(15 + i) = byt_Min_mV_V(i)
            buf(19 + i) = byt_Max_mV_V(i)
            buf(23 + i) = byt_Min_mA(i)
            buf(27 + i) = byt_Max_mA(i)
            buf(31 + i) = byt_Shunt_Resistence(i)
            buf(35 + i) = byt_Fixed_CJ(i)
            buf(39 + i) = byt_FilterOrder(i)
        Next

        'costruiamo buffer con l'header 
        request = {2, 10}
        '  aggiorno allargomentodel cmd da inviare al device
        With Cmd
            With CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args
                '  pulisco gli argomenti
                .Clear()
                ' gli aggiungo l'header
                .Add(request)
                ' gli aggiungo il buffer
                .Add(buf)

            End With
            ' ProtocolConfig is taken from the setup var and must be set before DriverRequest,
            ' which sends the header and buffer just placed in Args.
            .ProtocolConfig = _vars.ItemFromID(varlog).ProtocolConfig
            .DriverRequest(event_args)
        End With

    End Sub


    Protected Overrides Sub WriteCalibration(Cmd As CALRAVEL.Tasks.TaskCommand)

        ' The calibration request is sent with the protocol configuration of the
        ' VAR_SETUP_PARAMS var.
        Dim varlog As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
        Dim event_args As New TaskCommandEventArgs(Cmd)
        Dim buf(0) As Byte
        Dim calibparams As Calibration
        Dim request() As Byte

        ' The calibration step must come from Args(0) before the Clear below removes it. The
        ' conversion throws if the argument is not a Calibration.
        calibparams = CType(CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), Calibration)

        'costruiamo buffer con l'header 
        request = {3, 10}

        buf(0) = calibparams.TheStep

        '  aggiorno allargomentodel cmd da inviare al device
        With Cmd
            With CType(Cmd, ZabutLegacy.Calcara.TaskCommand).Args
                '  pulisco gli argomenti
                .Clear()
                ' gli aggiungo l'header
                .Add(request)
                ' gli aggiungo il buffer
                .Add(buf)

            End With
            .ProtocolConfig = _vars.ItemFromID(varlog).ProtocolConfig
            .DriverRequest(event_args)
        End With

    End Sub
#End Region
End Class
