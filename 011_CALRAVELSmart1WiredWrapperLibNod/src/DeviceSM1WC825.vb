Imports ZabutLegacy
Imports ZabutLegacy.Adranon

Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks

Public Class DeviceSM1WC825
    Inherits DeviceSM1W

    ''' <summary>
    ''' Last setup block read from or written to the device. NetRequest fills it on the first
    ''' analog, real-time or current read and replaces it on every setup read or write. It is set to
    ''' Nothing before a calibration step, because that step rewrites the device's input type, so
    ''' the next real-time read fetches the setup again.
    ''' </summary>
    Protected mSetupParams As SetupParams

#Region "Real Time"
    ''' <summary>
    ''' Decoded result of one real-time read. ReadRealTime fills it in place from the reply, the
    ''' whole object becomes the real-time variable's value, and GetVarProp hands it out as
    ''' serialized bytes.
    ''' </summary>
    <Serializable>
    Public Class RealTime
        ''' <summary>
        ''' True when the first byte of the real-time reply is zero.
        ''' </summary>
        Public isSBD As Boolean
        Public millivolt As Single
        Public Temperature As Single
        Public Resistance As Single
        ''' <summary>
        ''' Derived in ReadRealTime as raw / 4096 + 4, so a raw value of 8192 gives 6.
        ''' </summary>
        Public Current_OutPut As Single
        Public CJ_Temperature As Single
        Public Current_Input As Single
    End Class
#End Region

#Region "Setup Params"
    ''' <summary>
    ''' The numeric value of the chosen step is sent as the single payload byte of the calibration
    ''' command, so SPAN goes out as 2. WriteCalibration accepts only ZERO, SPAN, RESISTANCE_3W and
    ''' RESISTANCE_4W and throws for the others.
    ''' </summary>
    Public Enum eCalibration_Step
        NONE = 0
        ZERO = 1
        SPAN = 2
        RESISTANCE_3W = 3
        RESISTANCE_4W = 4
        LINEAR_CORR = 5
    End Enum

    ''' <summary>
    ''' types of inputs and measures
    ''' </summary>
    <Serializable>
    Public Enum eInputType
        ''' <summary>
        ''' Values are stored as the first byte of the setup block in both directions, so each
        ''' member has to fit in a byte. The gaps between groups are bridged by the ordinal helpers
        ''' in SetupParams.
        ''' </summary>
        INPUT_TC_NONE = 0
        INPUT_TC_T = 1
        INPUT_TC_J = 2
        INPUT_TC_K = 3
        INPUT_TC_N = 4
        INPUT_TC_S = 5
        INPUT_TC_B = 6
        INPUT_TC_R = 7

        INPUT_MV = 10
        INPUT_MA = 11

        INPUT_PT100_4_WIRE = 21
        INPUT_PT100_3_WIRE = 22
        INPUT_NI100_4_WIRE = 23
        INPUT_NI100_3_WIRE = 24
        INPUT_NTC = 25
        INPUT_PTC = 26

        ''' <summary>
        ''' Input types that WriteCalibration puts into the device setup during a calibration step.
        ''' InputTypeFromOrdinal never returns them, and Input_Type_Ordinal reports them as 0.
        ''' </summary>
        INPUT_CALIBRATION_RESISTANCE_3_WIRE = 252
        INPUT_CALIBRATION_RESISTANCE_4_WIRE = 253
        INPUT_CALIBRATION_MV = 254

        ''' <summary>
        ''' These types have no ordinal mapping, and with any of them cached, NetRequest leaves the
        ''' analog input value unchanged.
        ''' </summary>
        DIGITAL = 12
        INPUT_MV_LC = 13
        INPUT_V = 14
        INPUT_V_LC = 15
    End Enum

    <Serializable>
    Public Enum eSensorBD_Value
        ''' <summary>
        ''' Read and written as the second byte of the setup block.
        ''' </summary>
        SB_Disable = 0
        SB_3_5_mA = 1
        SB_21_5_mA = 2
    End Enum

    ''' <summary>
    ''' Device setup mirrored by ReadSetup and WriteSetup: three header bytes for input type, sensor
    ''' break value and cold-junction flag, followed by ten four-byte floats. Max_value and
    ''' Max_Current are held here as absolute limits, while the device block carries them as spans
    ''' above the matching minimum.
    ''' </summary>
    <Serializable>
    Public Class SetupParams
        Public Input_Type As eInputType
        Public is_CJ_Enabled As Boolean       'Compensated Cold Junction

        Public NTC_PTC_A As Single
        Public NTC_PTC_B As Single
        Public NTC_PTC_C As Single
        Public Min_value As Single
        Public Max_value As Single
        Public Min_Current As Single
        Public Max_Current As Single
        Public Sensor_BD_Value As eSensorBD_Value

        Public FilterOrder As Single
        Public Fixed_CJ As Single
        Public Shunt_Resistance As Single

        ''' <summary>
        ''' Maps a dense position to the sparse enum. Positions 0-7 pass through as thermocouples,
        ''' 8-9 shift by 2 to INPUT_MV and INPUT_MA, and 10-15 shift by 11 into the 21-26 group, so
        ''' 8 gives 10 and 12 gives INPUT_NI100_4_WIRE (23). Positions outside 0-16 give
        ''' INPUT_TC_NONE.
        ''' </summary>
        Public Shared Function InputTypeFromOrdinal(ByVal ordinal As Integer) As eInputType
            Select Case ordinal
                Case 0 To 7   'TC
                    Return ordinal
                Case 8 To 9 'MV MA
                    Return ordinal + 2
                Case 10 To 16  'RTDs
                    Return ordinal + 11
                Case Else : Return eInputType.INPUT_TC_NONE
            End Select
        End Function
        ''' <summary>
        ''' Inverse of InputTypeFromOrdinal, subtracting the same offsets, so INPUT_PT100_3_WIRE
        ''' (22) reads as 11. Any type outside the three mapped groups, including the calibration
        ''' and voltage types, reads as 0. The setter routes through InputTypeFromOrdinal.
        ''' </summary>
        Public Property Input_Type_Ordinal() As Integer
            Get
                Dim value As Integer = Me.Input_Type
                Select Case value
                    Case 0 To 7   'TC
                        Return value
                    Case 10 To 11 'MV MA
                        Return value - 2
                    Case 21 To 26  'RTDs
                        Return value - 11
                    Case Else : Return 0
                End Select
            End Get
            Set(ByVal value As Integer)
                Me.Input_Type = InputTypeFromOrdinal(value)
            End Set
        End Property
        ''' <summary>
        ''' Passes 0-2 straight through and maps anything else to SB_Disable, so setting the ordinal
        ''' property below never stores an undefined value.
        ''' </summary>
        Public Shared Function Sensor_BD_ValueFromOrdinal(ByVal ordinal As Integer) As eSensorBD_Value
            Select Case ordinal
                Case 0 To 2

                    Return ordinal

                Case Else : Return eSensorBD_Value.SB_Disable
            End Select
        End Function
        Public Property Sensor_BD_Value_Ordinal() As Integer
            Get
                Dim value As Integer = Me.Sensor_BD_Value
                Select Case value
                    Case 0 To 2
                        Return value
                    Case Else : Return 0
                End Select
            End Get
            Set(ByVal value As Integer)
                Me.Sensor_BD_Value = Sensor_BD_ValueFromOrdinal(value)
            End Set
        End Property

    End Class
#End Region

#Region "Setup Calibration"

    ''' <summary>
    ''' Payload of a calibration write. ExecuteVarWrite deserializes it from bytes into Args(0), and
    ''' WriteCalibration reads TheStep to choose the calibration input type and the step byte.
    ''' </summary>
    <Serializable>
    Public Class Calibration
        Private _step As eCalibration_Step
        Private _value As Single
        Public ReadOnly Property TheStep As eCalibration_Step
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
#End Region

    ''' <summary>
    ''' Treats two tasks as linked only when both are reads (READ or READ_AND_VARMON) of the same
    ''' variable EnumID. Any write, or reads of different variables, are not linked.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As Task, ByVal task2 As Task) As Boolean
        Dim tc1 As TaskCommand = task1.Command
        Dim tc2 As TaskCommand = task2.Command

        'link all read task with same current

        Select Case tc1.Action
            Case TASK_ACTION.READ, TASK_ACTION.READ_AND_VARMON
                Select Case tc2.Action
                    Case TASK_ACTION.READ, TASK_ACTION.READ_AND_VARMON
                        If tc1.Var.Address.EnumID = tc2.Var.Address.EnumID Then
                            Return True
                        End If
                End Select
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Queues a read of one of the listed variables as a TaskSM1W at the lowest priority, using the
    ''' grandparent's driver. Any other variable throws ERR_NOT_SUPPORTED before anything is queued.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Calcara.TaskAsyncResult
        Dim tsk As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_FIRMWARE_VERSION

                tsk = New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(tsk, Calcara.TASK_PRIORITY.PRIORITY_MIN)
            Case Else : Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Works like ReadVar for writes. The allowed set differs: it adds the calibration and
    ''' output-correction variables and leaves out the real-time, analog, current and firmware ones.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Calcara.TaskAsyncResult
        Dim tsk As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS
                tsk = New TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(tsk, Calcara.TASK_PRIORITY.PRIORITY_MIN)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "WriteVar - invalid variable")
        End Select
    End Function

    Protected Overrides Sub VarIsChanged(var As CALRAVEL.Vars.Var, reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs one queued task against the device. Reads decode the reply and publish it through
    ''' SetVarValueByNetRequestEx. Writes send the new value and then publish it. An unsupported
    ''' action or variable throws ERR_NOT_SUPPORTED.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = Nothing, varid As VARS_SM1W

        Dim am As Calcara.TaskCommandEventArgs = args
        cmd = am.Command

        Select Case cmd.Action
            Case TASK_ACTION.READ, TASK_ACTION.READ_AND_VARMON
                varid = cmd.Var.Address.EnumID
                Select Case varid
                    ' The model, firmware, serial and address reads each fill a local through a
                    ' helper and publish it as the requested variable's value.
                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty

                        ReadModel(cmd, model)

                        SetVarValueByNetRequestEx(cmd.Var, model)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim FW As String = String.Empty

                        ReadFirmware(cmd, FW)

                        SetVarValueByNetRequestEx(cmd.Var, FW)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim SN As String = String.Empty

                        ReadSerialNumber(cmd, SN)
                        SetVarValueByNetRequestEx(cmd.Var, SN)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim addr As Integer = 0

                        ReadAddr(cmd, addr)
                        SetVarValueByNetRequestEx(cmd.Var, addr)
                    ' The three real-time variables share one device read. Whichever one is
                    ' requested, the real-time block, the current and, by input type, the analog
                    ' input are all refreshed together.
                    Case VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_CURRENT

                        'read Input Type
                        'read  real time
                        If cmd.Var.Address.NetConfig.Simulating Then
                            ' A simulated port skips the device exchange entirely.
                            Exit Sub
                        End If
                        ' The input type is needed below, so the setup is read only when nothing
                        ' is cached. The requested variable's value is reused as the target only
                        ' if it is already a SetupParams; otherwise a new object is filled.
                        If mSetupParams Is Nothing Then
                            Dim st As SetupParams = TryCast(cmd.Var.Value, SetupParams)
                            If st Is Nothing Then
                                st = New SetupParams
                            End If
                            ReadSetup(cmd, st)
                            ' Publishing to the setup variable as well keeps that variable in step
                            ' with the cache.
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, st)
                            mSetupParams = st
                        End If
                        ' The requested variable's value is reused only when it is already a
                        ' RealTime; otherwise a fresh object is filled.
                        Dim rt As RealTime = TryCast(cmd.Var.Value, RealTime)
                        If rt Is Nothing Then
                            rt = New RealTime
                        End If
                        ReadRealTime(cmd, rt)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, rt)
                        ' VAR_CURRENT takes the scaled output current computed in ReadRealTime.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CURRENT, rt.Current_OutPut)

                        ' The cached input type picks the analog input source. Thermocouple and
                        ' resistance-sensor types publish Temperature. mA and mV publish
                        ' Temperature on a DM_C825 model and millivolt otherwise. INPUT_TC_NONE
                        ' and every other type leave the analog input untouched.
                        Select Case mSetupParams.Input_Type
                            Case eInputType.INPUT_TC_NONE : Exit Sub

                            Case eInputType.INPUT_TC_B, eInputType.INPUT_TC_J, _
                                 eInputType.INPUT_TC_K, eInputType.INPUT_TC_N, _
                                 eInputType.INPUT_TC_R, eInputType.INPUT_TC_S, _
                                 eInputType.INPUT_TC_T, _
                                 eInputType.INPUT_PT100_4_WIRE, _
                                 eInputType.INPUT_PT100_3_WIRE, _
                                 eInputType.INPUT_NI100_4_WIRE, eInputType.INPUT_NI100_3_WIRE, _
                                 eInputType.INPUT_NTC, eInputType.INPUT_PTC
                                SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, rt.Temperature)
                            Case eInputType.INPUT_MA, eInputType.INPUT_MV
                                If Me.EnumDeviceModel = DEVICE_MODEL_SM1W.DM_C825 Then
                                    SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, rt.Temperature)
                                Else
                                    SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, rt.millivolt)
                                End If
                            Case Else : Exit Sub
                        End Select
                    ' A direct setup read always goes to the device and then replaces the cache.
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If cmd.Var.Address.NetConfig.Simulating Then
                            Exit Sub
                        End If
                        Dim st As SetupParams = TryCast(cmd.Var.Value, SetupParams)
                        If st Is Nothing Then
                            st = New SetupParams
                        End If
                        ReadSetup(cmd, st)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, st)
                        mSetupParams = st
                    Case Else : Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "undefined Var")
                End Select

            Case TASK_ACTION.WRITE

                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        If cmd.Var.Address.NetConfig.Simulating Then
                            Exit Sub
                        End If

                        ' Takes the text form of the first argument. The variable is updated only
                        ' after WriteSerialNumber returns, so a thrown error keeps the old value.
                        Dim NewSerialNumber As String = cmd.Args(0).ToString

                        WriteSerialNumber(cmd, NewSerialNumber)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, NewSerialNumber)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If cmd.Var.Address.NetConfig.Simulating Then
                            Exit Sub
                        End If

                        ' Args(0) holds the SetupParams that ExecuteVarWrite deserialized.
                        ' WriteSetup overwrites its Min_Current and Max_Current, so the published
                        ' value and the cache carry 0 and 65536.
                        Dim stp As SetupParams = TryCast(cmd.Args(0), SetupParams)

                        WriteSetup(cmd, stp)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, stp)
                        mSetupParams = stp

                    ' Address writes are not skipped on a simulated port, unlike serial and setup
                    ' writes.
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim Addr As Integer = CInt(cmd.Args(0))
                        WriteAddr(cmd, Addr)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, Addr)

                    ' The cache is dropped before the step because the step rewrites the device's
                    ' input type. No value is published for this variable.
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        mSetupParams = Nothing
                        WriteCalibration(cmd)

                    ' Publishes the integer argument as the variable's value once the correction
                    ' command has been sent.
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim Addr As Integer = CInt(cmd.Args(0))
                        WriteCorrection(cmd, Addr)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, Addr)

                    Case Else : Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "Net Request undefined Var")
                End Select
            Case Else : Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Sends the real-time read command and decodes the reply. Byte 0 is a status flag, followed by
    ''' five four-byte device floats at offsets 1, 5, 9, 13 and 17: millivolt, temperature,
    ''' resistance, output current and cold-junction temperature. The reply must hold at least 21
    ''' bytes, or the copy loop throws IndexOutOfRangeException. Fields are written into the passed
    ''' object in place.
    ''' </summary>
    Protected Overridable Sub ReadRealTime(ByVal cmd As TaskCommand, ByRef rt As RealTime)

        'Leggo stato e tutti i dati tramite read analogica sm1wc825c826
        Dim rdcmd() As Byte = {0, 10}
        ' Clearing Args first ensures only this command reaches the driver. The reply is then
        ' taken from RtnArgs(0).
        cmd.Args.Clear()
        cmd.Args.Add(rdcmd)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
        Dim rxbuffer() As Byte = CType(cmd.RtnArgs(0), Byte())

        Dim MV_DataLong(0 To 3) As Byte
        Dim Temp_DataLong(0 To 3) As Byte
        Dim Res_DataLong(0 To 3) As Byte
        Dim I_OUT_DatLong(0 To 3) As Byte
        Dim TCJ_DataLong(0 To 3) As Byte
        For ByteCnt As Integer = 0 To 3
            MV_DataLong(ByteCnt) = rxbuffer(1 + ByteCnt)
            Temp_DataLong(ByteCnt) = rxbuffer(5 + ByteCnt)
            Res_DataLong(ByteCnt) = rxbuffer(9 + ByteCnt)
            I_OUT_DatLong(ByteCnt) = rxbuffer(13 + ByteCnt)
            TCJ_DataLong(ByteCnt) = rxbuffer(17 + ByteCnt)
        Next

        Dim tmpRealTime As RealTime = rt

        Console.WriteLine(cmd.Var.ValueTimeStamp)

        ' Computes the seconds since the variable's last timestamp for console output only; none
        ' of the decoded values depend on it.
        Dim TS As New TimeSpanEx(cmd.Var.ValueTimeStamp)
        Dim TSAct As New TimeSpanEx(Now)
        Dim TSDiff As TimeSpan = TSAct.TimeSpan.Subtract(TS.TimeSpan)
        Console.WriteLine(TSDiff.TotalSeconds)


        If rxbuffer(0) = 0 Then
            tmpRealTime.isSBD = True
        Else
            tmpRealTime.isSBD = False
        End If
        tmpRealTime.millivolt = CommonSM1W.Value.PicFloattoPC(MV_DataLong)
        tmpRealTime.Temperature = CommonSM1W.Value.PicFloattoPC(Temp_DataLong)
        tmpRealTime.Resistance = CommonSM1W.Value.PicFloattoPC(Res_DataLong)
        tmpRealTime.CJ_Temperature = CommonSM1W.Value.PicFloattoPC(TCJ_DataLong)
        ' The raw float is divided by 4096 and offset by 4, so raw 0 gives 4 and raw 65536 gives
        ' 20.
        tmpRealTime.Current_OutPut = CommonSM1W.Value.PicFloattoPC(I_OUT_DatLong) / 4096 + 4

    End Sub

    ''' <summary>
    ''' Reads the setup block. Bytes 0-2 are input type, sensor break value and cold-junction flag,
    ''' where any non-zero byte means enabled. Ten four-byte floats follow from offset 3, so the
    ''' reply needs at least 43 bytes. Byte 0 is stored as is, including a calibration type left
    ''' behind by a calibration step.
    ''' </summary>
    Protected Overridable Sub ReadSetup(ByVal cmd As TaskCommand, ByRef sp As SetupParams)
        Dim rdcmd() As Byte = {1, 10}
        cmd.Args.Clear()
        cmd.Args.Add(rdcmd)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
        Dim rxbuffer() As Byte = CType(cmd.RtnArgs(0), Byte())

        Dim NTC_PTC_A(0 To 4) As Byte
        Dim NTC_PTC_B(0 To 4) As Byte
        Dim NTC_PTC_C(0 To 4) As Byte
        Dim Min_value(0 To 4) As Byte
        Dim Max_value(0 To 4) As Byte
        Dim Min_Current(0 To 4) As Byte
        Dim Max_Current(0 To 4) As Byte
        Dim FilterOrder(0 To 4) As Byte
        Dim Fixed_CJ(0 To 4) As Byte
        Dim Shunt_Resistance(0 To 4) As Byte

        For ByteCnt As Integer = 0 To 3

            NTC_PTC_A(ByteCnt) = rxbuffer(ByteCnt + 3)
            NTC_PTC_B(ByteCnt) = rxbuffer(ByteCnt + 7)
            NTC_PTC_C(ByteCnt) = rxbuffer(ByteCnt + 11)
            Min_value(ByteCnt) = rxbuffer(ByteCnt + 15)
            Max_value(ByteCnt) = rxbuffer(ByteCnt + 19)
            Min_Current(ByteCnt) = rxbuffer(ByteCnt + 23)
            Max_Current(ByteCnt) = rxbuffer(ByteCnt + 27)
            Shunt_Resistance(ByteCnt) = rxbuffer(ByteCnt + 31)
            Fixed_CJ(ByteCnt) = rxbuffer(ByteCnt + 35)
            FilterOrder(ByteCnt) = rxbuffer(ByteCnt + 39)

        Next

        With sp
            .Input_Type = rxbuffer(0)
            .Sensor_BD_Value = rxbuffer(1)
            If rxbuffer(2) <> 0 Then
                .is_CJ_Enabled = True
            Else
                .is_CJ_Enabled = False
            End If

            .NTC_PTC_A = CommonSM1W.Value.PicFloattoPC(NTC_PTC_A)
            .NTC_PTC_B = CommonSM1W.Value.PicFloattoPC(NTC_PTC_B)
            .NTC_PTC_C = CommonSM1W.Value.PicFloattoPC(NTC_PTC_C)
            .Min_value = CommonSM1W.Value.PicFloattoPC(Min_value)

            Dim max_curr As Single = CommonSM1W.Value.PicFloattoPC(Max_Current)
            .Min_Current = CommonSM1W.Value.PicFloattoPC(Min_Current)

            ' The device stores the maxima as spans above the minima, so the minima are decoded
            ' first and added back. For example, Min_value -50 with a stored span of 150 gives
            ' Max_value 100.
            Dim max_val As Single = CommonSM1W.Value.PicFloattoPC(Max_value)
            .Max_Current = max_curr + .Min_Current
            .Max_value = max_val + .Min_value


            .Shunt_Resistance = CommonSM1W.Value.PicFloattoPC(Shunt_Resistance)
            .Fixed_CJ = CommonSM1W.Value.PicFloattoPC(Fixed_CJ)
            .FilterOrder = CommonSM1W.Value.PicFloattoPC(FilterOrder)

        End With
    End Sub

    ''' <summary>
    ''' Encodes a SetupParams into the layout ReadSetup decodes and sends it with the setup write
    ''' command. The caller's object is changed: Min_Current and Max_Current are forced to 0 and
    ''' 65536 before encoding, so any values the caller set there are not sent.
    ''' </summary>
    Protected Overridable Sub WriteSetup(ByVal cmd As TaskCommand, ByVal setup As SetupParams)
        Dim varid As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
        Dim am As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)
        Dim wrbuffer(0 To 43) As Byte

        Dim NTC_PTC_A(0 To 4) As Byte
        Dim NTC_PTC_B(0 To 4) As Byte
        Dim NTC_PTC_C(0 To 4) As Byte
        Dim Min_value(0 To 4) As Byte
        Dim Max_value(0 To 4) As Byte
        Dim Min_Current(0 To 4) As Byte
        Dim Max_Current(0 To 4) As Byte
        Dim FilterOrder(0 To 4) As Byte
        Dim Fixed_CJ(0 To 4) As Byte
        Dim Shunt_Resistance(0 To 4) As Byte


        With setup
            .Min_Current = 0
            .Max_Current = 65536
            ' Spans are written in place of the maxima, matching ReadSetup. Min_value 4 and
            ' Max_value 20 send a span of 16, and the current span sent is always 65536.
            Dim Current_value As Single = .Max_Current - .Min_Current
            Dim Out_Current_value As Single = .Max_value - .Min_value

            ' Input type and sensor break value are narrowed to one byte each; the calibration
            ' input types 252-254 still fit.
            wrbuffer(0) = .Input_Type
            wrbuffer(1) = .Sensor_BD_Value

            If .is_CJ_Enabled Then
                wrbuffer(2) = CByte(1)
            Else
                wrbuffer(2) = CByte(0)
            End If

            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_A, NTC_PTC_A)
            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_B, NTC_PTC_B)
            CommonSM1W.Value.SinglePCtoPicFloat(.NTC_PTC_C, NTC_PTC_C)
            CommonSM1W.Value.SinglePCtoPicFloat(.Min_value, Min_value)
            CommonSM1W.Value.SinglePCtoPicFloat(Current_value, Max_Current)
            CommonSM1W.Value.SinglePCtoPicFloat(.Min_Current, Min_Current)
            CommonSM1W.Value.SinglePCtoPicFloat(Out_Current_value, Max_value)
            CommonSM1W.Value.SinglePCtoPicFloat(.Shunt_Resistance, Shunt_Resistance)
            CommonSM1W.Value.SinglePCtoPicFloat(.Fixed_CJ, Fixed_CJ)
            CommonSM1W.Value.SinglePCtoPicFloat(.FilterOrder, FilterOrder)
        End With

        ' Copies the first four bytes of each encoded float into its slot at the same offsets
        ' ReadSetup uses. A write followed by a read therefore returns the same setup, apart from
        ' the forced current limits.
        For ByteCnt As Integer = 0 To 3
            wrbuffer(ByteCnt + 3) = NTC_PTC_A(ByteCnt)
            wrbuffer(ByteCnt + 7) = NTC_PTC_B(ByteCnt)
            wrbuffer(ByteCnt + 11) = NTC_PTC_C(ByteCnt)
            wrbuffer(ByteCnt + 15) = Min_value(ByteCnt)
            wrbuffer(ByteCnt + 19) = Max_value(ByteCnt)
            wrbuffer(ByteCnt + 23) = Min_Current(ByteCnt)
            wrbuffer(ByteCnt + 27) = Max_Current(ByteCnt)
            wrbuffer(ByteCnt + 31) = Shunt_Resistance(ByteCnt)
            wrbuffer(ByteCnt + 35) = Fixed_CJ(ByteCnt)
            wrbuffer(ByteCnt + 39) = FilterOrder(ByteCnt)
        Next

        'Wr command
        Dim wrcmd(0 To 1) As Byte
        wrcmd(0) = 2
        wrcmd(1) = &HA


        With cmd
            With .Args
                .Clear()

                .Add(wrcmd)
                .Add(wrbuffer)
            End With
            ' The setup variable's protocol configuration is used even when WriteCalibration calls
            ' this, so its request spacing and timeouts apply.
            .ProtocolConfig = Me._vars.ItemFromID(varid).ProtocolConfig
            .DriverRequest(am)
        End With


    End Sub
    ''' <summary>
    ''' Runs one calibration step in three device exchanges. It reads the current setup, writes it
    ''' back with the input type switched to the calibration type for the step, and waits about two
    ''' seconds. It then sends the step command, whose single payload byte is the step value. ZERO
    ''' and SPAN share the millivolt calibration type.
    ''' </summary>
    Protected Overridable Sub WriteCalibration(ByVal cmd As TaskCommand)
        Dim varid As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
        Dim am As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)
        Dim wrbuffer(0 To 0) As Byte
        Dim newcalibStep As Calibration = CType(cmd.Args(0), Calibration)

        ' A fresh object is filled so the cached mSetupParams is not altered.
        Dim copystp As SetupParams = New SetupParams
        ReadSetup(cmd, copystp)

        With newcalibStep
            Select Case .TheStep
                Case eCalibration_Step.ZERO, eCalibration_Step.SPAN
                    copystp.Input_Type = eInputType.INPUT_CALIBRATION_MV
                Case eCalibration_Step.RESISTANCE_3W
                    copystp.Input_Type = eInputType.INPUT_CALIBRATION_RESISTANCE_3_WIRE
                Case eCalibration_Step.RESISTANCE_4W
                    copystp.Input_Type = eInputType.INPUT_CALIBRATION_RESISTANCE_4_WIRE
                Case Else : Throw New CALRAVELException(CALRAVEL_ERR.ERR_NOT_SUPPORTED, "Calibration step undefined")
            End Select
        End With

        ' Cancellation is polled without blocking, both before the setup write and during the
        ' pause, and surfaces as ERR_OPERATION_CANCELED.
        If cmd.Cancel.WaitOne(0, False) Then
            Throw New CALRAVELException(CALRAVEL_ERR.ERR_OPERATION_CANCELED)
        End If

        ' Non-finite NTC/PTC coefficients read from the device are replaced with 0 before the
        ' setup is encoded and written back.
        If Single.IsInfinity(copystp.NTC_PTC_A) Or Single.IsNaN(copystp.NTC_PTC_A) Then copystp.NTC_PTC_A = 0
        If Single.IsInfinity(copystp.NTC_PTC_B) Or Single.IsNaN(copystp.NTC_PTC_B) Then copystp.NTC_PTC_B = 0
        If Single.IsInfinity(copystp.NTC_PTC_C) Or Single.IsNaN(copystp.NTC_PTC_C) Then copystp.NTC_PTC_C = 0


        WriteSetup(cmd, copystp)
        ' Two hundred passes of 10 ms give a pause of roughly two seconds between the setup write
        ' and the step command, with a cancellation check on each pass.
        For i As Integer = 1 To 200
            If cmd.Cancel.WaitOne(0, False) Then
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_OPERATION_CANCELED)
            End If
            Threading.Thread.Sleep(10)
        Next

        'Wr command
        Dim wrcmd(0 To 1) As Byte
        wrcmd(0) = 3
        wrcmd(1) = 10

        ' The step's enum value becomes the payload, so RESISTANCE_3W sends 3.
        wrbuffer(0) = newcalibStep.TheStep

        With cmd
            With .Args
                .Clear()

                .Add(wrcmd)
                .Add(wrbuffer)
            End With
            .ProtocolConfig = Me._vars.ItemFromID(varid).ProtocolConfig
            .DriverRequest(am)
        End With


    End Sub
    ''' <summary>
    ''' Reads the address through SimpleReadRequest. Only the first reply byte is used, so the
    ''' result is always 0-255.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As TaskCommand, ByRef Addr As Integer)
        Me.SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        Dim rxbuffer() As Byte = CType(cmd.RtnArgs(0), Byte())


        Addr = rxbuffer(0)

    End Sub
    ''' <summary>
    ''' The address is sent as one byte, so Addr must be 0-255; otherwise CByte throws
    ''' OverflowException before anything is sent.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As TaskCommand, ByVal Addr As Integer)
        Dim am As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)
        Dim wrbuffer(0 To 0) As Byte
        wrbuffer(0) = CByte(Addr)

        With cmd
            With .Args
                .Clear()

                .Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
                .Add(wrbuffer)
            End With
            ' If the write fails, the address is read back. When that read succeeds, the original
            ' write error is rethrown. When the read also fails, both errors are swallowed and the
            ' method returns normally, after which NetRequest publishes the new address.
            Try
                .DriverRequest(am)
            Catch ex As Exception
                'check se scheda e` stata scambiata prima di lanciare eccezzione
                Dim rtnEx As Boolean = False
                Try
                    Me.ReadAddr(cmd, Addr)
                    rtnEx = True
                Catch ex1 As Exception
                End Try
                If rtnEx Then
                    Throw ex
                End If
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Sends the output-correction write command with a fixed one-byte payload; the Addr argument
    ''' is not placed in the buffer.
    ''' </summary>
    Protected Sub WriteCorrection(ByVal cmd As TaskCommand, ByVal Addr As Integer)
        Dim am As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)
        Dim wrbuffer(0 To 0) As Byte
        wrbuffer(0) = &HFE

        With cmd
            With .Args
                .Clear()

                .Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
                .Add(wrbuffer)
            End With
            .DriverRequest(am)
        End With


    End Sub
    Protected Overrides Function ClientListenerInstance(configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the device form by assembly and type name on every access and binds it to this device
    ''' before returning it.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim sm1wDevice As iDeviceWindow = Me.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC825")
            sm1wDevice.Init("", Me, Me)
            Return sm1wDevice
        End Get
    End Property

    ''' <summary>
    ''' Answers two names only: the fixed model text and the base address. Any other name gives
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WC825"
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing
        End Select

    End Function

    Public Overrides Sub SetLogVar(Name As String, Value As Object)
    End Sub

    ''' <summary>
    ''' Reads one property of a variable looked up by name. Setup and real-time values are returned
    ''' as serialized bytes, mirroring ExecuteVarWrite, which takes setup values as bytes; other
    ''' values are returned as they are. Unlisted variables or properties, and any exception raised
    ''' during lookup or reading, give Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Try
            Dim newVar As Var = MyBase.Vars.ItemFromID(VarName)
            Dim varid As VARS_SM1W
            varid = newVar.Address.EnumID
            Select Case varid
                Case VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_FIRMWARE_VERSION
                    Select Case PropName
                        Case "VarMon" : Return CShort(newVar.VarMon)
                        Case "Value"
                            If (varid = VARS_SM1W.VAR_SETUP_PARAMS) Or (varid = VARS_SM1W.VAR_REALTIME_PARAMS) Then
                                Return BinSerializeEx.ObjectToBytes(newVar.Value)
                            Else : Return newVar.Value
                            End If
                        Case "PolledValueAcquired" : Return newVar.PolledValueAcquired
                        Case "Interval" : Return newVar.Interval
                        Case "ValueIsValid" : Return newVar.ValueIsValid
                        Case Else : Return Nothing
                    End Select
                Case Else : Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
    End Sub
    ''' <summary>
    ''' Starts a read of a listed variable by name with empty arguments. An unlisted variable
    ''' returns Nothing instead of throwing as ReadVar does.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(VarName As String) As Calcara.TaskAsyncResult
        Dim newVar As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case newVar.Address.EnumID
            Case VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_FIRMWARE_VERSION
                Return newVar.Read(New ArrayList)
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Starts a write by name. Setup and calibration values arrive as serialized bytes and are
    ''' rebuilt here, so NetRequest and WriteCalibration find a SetupParams or Calibration in
    ''' Args(0); other values pass through unchanged.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As Calcara.TaskAsyncResult
        Dim newVar As Var = MyBase.Vars.ItemFromID(VarName)
        Dim varid As VARS_SM1W
        varid = newVar.Address.EnumID
        Select Case varid
            Case VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS
                Dim args As New ArrayList
                If (varid = VARS_SM1W.VAR_SETUP_PARAMS) Or (varid = VARS_SM1W.VAR_CALIBRATION_PARAMS) Then
                    args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else : args.Add(Value)
                End If
                Return newVar.Write(args)
            Case Else : Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Builds the device variables on one shared TheVarAddress, rewriting its ID and EnumID before
    ''' each Add. A real port gets firmware, serial, real-time, analog input, setup, calibration,
    ''' address, output-correction and current variables. A simulated port gets only simulated
    ''' serial, firmware, pressure and calibration variables. All use the driver's short-operation
    ''' protocol settings.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim d As VarConfig = Nothing

        'read from drv
        With MyBase.Parent.Parent.Driver
            Dim sopconfig As ProtocolConfig = .DefaultShortOperation
            ' Requests are spaced at least 300 ms apart: a smaller default is raised to 300, and
            ' larger ones are kept.
            If sopconfig.Timeouts.BetweenRequestsMsecs < 300 Then sopconfig.Timeouts.BetweenRequestsMsecs = 300
            Dim lopconfig As ProtocolConfig = .DefaultLongOperation

            'read from netconfig
            Dim netcfg As NetConfig = TheVarAddress.NetConfig
            ' Both control lines are enabled before any variable is added, and the edited config
            ' is stored back on TheVarAddress.
            netcfg.Port.DTREnabled = True
            netcfg.Port.RTSEnabled = True
            TheVarAddress.NetConfig = netcfg

            If Not TheVarAddress.NetConfig.Simulating Then
                d.DataloggerSupported = False
                TheVarAddress.VarConfig = d

                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                With _vars.Add(Me, TheVarAddress)
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                End With

                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                Dim addedVar As Var = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    ' The behaviour flags decide which requests go through the driver. Serial,
                    ' setup, address, output correction and current use both read and write.
                    ' Real-time is read-only and always raises change events, calibration is
                    ' write-only with change events, and firmware and analog input keep the
                    ' default.
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE)
                End With

                '''''''''''''''''''
                'Real Time params
                '''''''''''''''''''

                TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_ALWAYS_RAISE_CHANGED)
                End With

                '''''''''''''''''
                '   ANALOG INPUT 
                '''''''''''''''''
                TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
                With _vars.Add(Me, TheVarAddress)
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                End With

                '''''''''''''''''''
                'Setup params
                '''''''''''''''''''
                TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE Or VAR_VALUE_BEHAVIOUR.VVB_ALWAYS_RAISE_CHANGED)
                End With

                '''''''''''''''''''
                'Calibration Param
                '''''''''''''''''''
                TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE Or VAR_VALUE_BEHAVIOUR.VVB_ALWAYS_RAISE_CHANGED)
                End With

                '''''''''''''''''''
                'Modify addr
                '''''''''''''''''''

                TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE)
                End With


                '''''''''''''''''''''''''
                'Modify Output Correction
                '''''''''''''''''''''''''

                TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE)
                End With

                '''''''''''''''''''
                'Current value
                '''''''''''''''''''
                TheVarAddress.ID = VARS_SM1W.VAR_CURRENT.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_CURRENT
                addedVar = _vars.Add(Me, TheVarAddress)
                With addedVar
                    .ProtocolConfig.GetValuesFrom(sopconfig)
                    CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE)
                End With

            Else
                'sim
                With TheVarAddress
                    ' On a simulated port each variable is a SimVarAnalog built here and then
                    ' added, and only the calibration variable gets behaviour flags.
                    d.DataloggerSupported = False
                    .VarConfig = d


                    TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                    Dim simVar As SimVarAnalog = New SimVarAnalog(Me, TheVarAddress)
                    With simVar
                        .ProtocolConfig.GetValuesFrom(sopconfig)
                        _vars.Add(CType(simVar, Var))
                    End With

                    TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                    simVar = New SimVarAnalog(Me, TheVarAddress)
                    With simVar
                        .ProtocolConfig.GetValuesFrom(sopconfig)
                        _vars.Add(CType(simVar, Var))
                    End With

                    TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
                    simVar = New SimVarAnalog(Me, TheVarAddress)
                    With simVar
                        .ProtocolConfig.GetValuesFrom(sopconfig)
                        _vars.Add(CType(simVar, Var))
                    End With

                    TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
                    TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                    simVar = New SimVarAnalog(Me, TheVarAddress)
                    With simVar
                        .ProtocolConfig.GetValuesFrom(sopconfig)
                        _vars.Add(CType(simVar, Var))
                        CType(simVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_READ Or VAR_VALUE_BEHAVIOUR.VVB_USE_DRIVERREQUEST_WRITE)
                    End With

                End With
            End If
        End With

    End Sub

    ''' <summary>
    ''' Sets the device identity, then chooses port settings by port type. RS-422 or unknown ports
    ''' get 4800 baud 8N1, USB gets 9600 baud 8N1, and any other type keeps its settings. The config
    ''' is written back to TheVarAddress before InitBase runs so the base initialisation receives
    ''' it.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        _deviceType = DEVICE_TYPE.DT_FIELD_DEVICE
        _deviceModel = DEVICE_MODEL_SM1W.DM_C825.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C825
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
        Dim tmpNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_RS422) Or (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_UNKNOWN) Then
            tmpNetConfig.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_USB Then
            tmpNetConfig.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
        End If
        TheVarAddress.NetConfig = tmpNetConfig
        MyBase.InitBase(TheParent, TheVarAddress)
        ' Set after InitBase; the name ends with the address's friendly text.
        Name = "Smart1 Wired C825-C826" & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()

    End Sub

End Class
