Imports System.IO.Ports
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks

''' <summary>
''' Devices on SmART1 
''' </summary>
Public Class DeviceSM1WC116
    Inherits DeviceSM1W

#Region "CLASSES"
    ''' <summary>
    ''' Output setup exchanged with the device as six 4-byte floats. The Delta fields are Friend
    ''' because ReadOut and WriteOut derive them from the Min and Max fields. The class is
    ''' Serializable because GetVarProp and ExecuteVarWrite pass it around as a binary-serialized
    ''' byte array.
    ''' </summary>
    <Serializable()> _
    Public Class OutParams
        ''' <summary>
        ''' Pressure is stored unconverted. The current fields and SensorBreakdown are stored in mA
        ''' here and converted to device units only inside ReadOut and WriteOut.
        ''' </summary>
        Public MinPressure As Single
        ''' <summary>
        ''' WriteOut overwrites this with MaxPressure - MinPressure before sending, so a caller's
        ''' own value is never transmitted.
        ''' </summary>
        Friend DeltaPressure As Single
        Public MinCurrent As Single
        Friend DeltaCurrent As Single
        Public SensorBreakdown As Single
        Public FilterOrder As Single
        ''' <summary>
        ''' ReadOut fills this as MinPressure + DeltaPressure. WriteOut reads it to rebuild
        ''' DeltaPressure, so it must be set before a write.
        ''' </summary>
        Public MaxPressure As Single
        Public MaxCurrent As Single

    End Class

    ''' <summary>
    ''' Calibration bounds read by ReadCalibration and written by WriteCalibration. The device frame
    ''' holds Max in bytes 0-3 and Min in bytes 4-7. Serializable for the same byte-array transport
    ''' as OutParams.
    ''' </summary>
    <Serializable()> _
   Public Class Calibration
        Public Max As Single
        Public Min As Single
    End Class


#End Region

#Region " CONSTRUCTORS "

#End Region

#Region " PROPERTIES "


#End Region

#Region " OVERRIDABLES "

    ''' <summary>
    ''' Two read or poll tasks count as linked when they target the same var, or when both target
    ''' VAR_PRESSURE or VAR_CURRENT in either order, since one NetRequest reply sets both of those
    ''' vars. Any write task, or a pair such as VAR_PRESSURE with VAR_SERIAL_NUMBER, gives False.
    ''' Example: task1 reads VAR_CURRENT and task2 polls VAR_PRESSURE, so the first inner case
    ''' fails, the second matches task1 and then task2 passes the check.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case CType(task1.Command, TaskCommand).Action
            Case TASK_ACTION.READ, TASK_ACTION.POLL
                Select Case CType(task2.Command, TaskCommand).Action
                    Case TASK_ACTION.READ, TASK_ACTION.POLL
                        Select Case CType(CType(task1.Command, TaskCommand).Var.Address.EnumID, VARS_SM1W)
                            Case CType(CType(task2.Command, TaskCommand).Var.Address.EnumID, VARS_SM1W)
                                Return True
                            Case VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CURRENT
                                If (CType(CType(task2.Command, TaskCommand).Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_PRESSURE OrElse _
                            CType(CType(task2.Command, TaskCommand).Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CURRENT) Then
                                    Return True
                                End If
                        End Select
                End Select

        End Select
        Return False
    End Function

    ''' <summary>
    ''' Queues a READ task at normal priority for the six var ids listed. Any other id, VAR_MODEL
    ''' included, throws UNDEFINED_STATE instead of queuing. The device exchange itself happens
    ''' later, in NetRequest.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal [var] As CALRAVEL.Vars.Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim newTask As TaskSM1W
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS
                ' The task is built against the driver of the parent's parent node, so the request
                ' goes out on that driver's line.
                newTask = New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, [var], args)
                Return MyBase.TaskAdd(newTask, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.UNDEFINED_STATE, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Queues a WRITE task for the writable ids. The three VAR_C116_SET_* ids are commands:
    ''' NetRequest sends them without storing any value. Every other id throws.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal [var] As CALRAVEL.Vars.Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim newTask As TaskSM1W
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE, VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS
                newTask = New TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, [var], args)
                Return MyBase.TaskAdd(newTask, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.UNDEFINED_STATE, "WriteVar - invalid variable")
        End Select
    End Function

    ''' <summary>
    ''' Var changes need no device-side reaction here, so the handler returns at once.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal [var] As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Runs a queued task against the device and dispatches on action, then on var id. Each branch
    ''' does its exchange through a helper, then stores the result with SetVarValueByNetRequestEx.
    ''' An unknown action or var throws UNDEFINED_STATE.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = args.Command

        Select Case cmd.Action
            Case TASK_ACTION.READ, TASK_ACTION.POLL
                ' When simulating, a read sends nothing and leaves the value the node's simulator gave the var.
                If cmd.Var.Address.NetConfig.Simulating Then Exit Sub
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    ' VAR_MODEL, firmware and serial number each start from String.Empty, which
                    ' the helper fills in before it is stored.
                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        ReadModel(cmd, model)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, model)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim ver As String = String.Empty
                        ReadFirmware(cmd, ver)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, ver)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim sn As String = String.Empty
                        ReadSerialNumber(cmd, sn)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, sn)
                    ' One exchange returns pressure, a second pressure value and current. Both
                    ' VAR_CURRENT and VAR_PRESSURE are stored whichever of the two was requested,
                    ' which is why ReadTasksAreLinked pairs them. The second pressure value (pn)
                    ' is not stored.
                    Case VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CURRENT
                        Dim p As Single = 0.0, pn As Single = 0.0, i As Single = 0.0
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            'non ha bisogno di comunicare col pictoc
                            ReadOgniC(cmd, p, pn, i)
                        End If
                        ' If the exchange is skipped, i and p keep their 0.0 initial values and
                        ' those are what get stored.
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CURRENT, i)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_PRESSURE, p)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        'non ha bisogno di comunicare col pictoc per la simulazione
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub
                        ' The var's current Calibration object is reused and filled in place, so
                        ' existing holders of that reference see the new bounds. A new one is made
                        ' only when the value is Nothing or of another type.
                        Dim cal As Calibration = TryCast(cmd.Var.Value, Calibration)
                        If cal Is Nothing Then cal = New Calibration()
                        ReadCalibration(cmd, cal)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, cal)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        'non ha bisogno di comunicare col pictoc per la simulazione
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub
                        ' Same reuse rule as for Calibration: ReadOut overwrites every field of
                        ' the existing OutParams object.
                        Dim out As OutParams = TryCast(cmd.Var.Value, OutParams)
                        If out Is Nothing Then out = New OutParams()
                        ReadOut(cmd, out)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, out)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.UNDEFINED_STATE, "undefined Var")
                End Select
            Case TASK_ACTION.WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        'non ha bisogno di comunicare col pictoc per la simulazione
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub
                        ' Args(0) is turned into its string form before sending, and the same
                        ' string becomes the var's value after the write.
                        Dim sn As String = cmd.Args(0).ToString()
                        WriteSerialNumber((cmd), sn)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)
                    ' The three SET commands send no value and update no var; any failure comes
                    ' only from the helper's exchange.
                    Case VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
                        WritePressureZero(cmd)
                    Case VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE
                        WriteMinCalibrationPressure(cmd)
                    Case VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE
                        WriteMaxCalibrationPressure(cmd)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        ' Args(0) must already be a Calibration. ExecuteVarWrite supplies one by
                        ' deserializing the caller's bytes, and another type raises an
                        ' InvalidCastException here.
                        Dim cal As Calibration = CType(cmd.Args(0), Calibration)
                        WriteCalibration(cmd, cal)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, cal)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' WriteOut recomputes DeltaCurrent and DeltaPressure on this same object
                        ' before it is stored as the var value, so the stored copy holds the
                        ' deltas that were actually sent.
                        Dim out As OutParams = CType(cmd.Args(0), OutParams)
                        WriteOut(cmd, out)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, out)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.UNDEFINED_STATE, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.UNDEFINED_STATE, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="pressure">bar</param>
    ''' <param name="current">mA</param>
    ''' <remarks></remarks>
    Private Overloads Sub ReadOgniC(ByVal cmd As TaskCommand, ByRef pressure As Single, ByRef real_pressure As Single, ByRef current As Single)

        ' Requests the live readings. The request is marked with header bytes 0x00 0x01, and the
        ' reply's first argument must hold at least 12 bytes: pressure in bytes 0-3, the second
        ' pressure value in 4-7 and current in 8-11. Each is decoded by CommonSM1W.PicFloattoPC.
        Dim proto As ProtocolConfig
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim _value() As Byte
        Dim tmp_current(3) As Byte    '(Tau word high)
        Dim tmp_pressure(3) As Byte
        Dim tmp_real_pressure(3) As Byte
        Dim count As Integer
        Dim commons As CommonSM1W

        ' The command always takes VAR_PRESSURE's protocol config, even when VAR_CURRENT was
        ' requested, so both reads use the same timing.
        proto = _vars.ItemFromID(VARS_SM1W.VAR_PRESSURE).ProtocolConfig
        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        'Get the current signal (Pressure and Current are always asked together to the OgniC 2014)
        _value = New Byte() {&H0, &H1}
        cmd.ProtocolConfig = proto
        ' Args is cleared first so that the request carries only the 2-byte header. Leftover args
        ' from the task would otherwise be sent as well.
        cmd.Args.Clear()
        cmd.Args.Add(_value)
        cmd.DriverRequest(tca)
        'get data sent by OgniC 2014

        _value = DirectCast(cmd.RtnArgs(0), Byte())
        commons = CommonSM1W.Value 'Non posso usare With con getter-setter

        For count = 0 To 3
            tmp_pressure(count) = _value(0 + count)
            tmp_real_pressure(count) = _value(4 + count)
            tmp_current(count) = _value(8 + count)
        Next
        ' Current goes through two conversions, float decoding and then BitToMA, to reach mA. The
        ' two pressures are only decoded, not rescaled.
        current = commons.BitToMA(commons.PicFloattoPC(tmp_current))
        pressure = commons.PicFloattoPC(tmp_pressure)
        real_pressure = commons.PicFloattoPC(tmp_real_pressure)
        commons = Nothing
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="cal"></param>
    ''' <remarks></remarks>
    Private Sub ReadCalibration(ByVal cmd As TaskCommand, ByRef cal As Calibration)
        ' Requests the calibration bounds with header 0x03 0x01 and fills cal in place. Unlike the
        ' other exchanges it leaves cmd.ProtocolConfig as the task set it. The reply must hold at
        ' least 8 bytes: Max in 0-3, Min in 4-7.
        Dim _value() As Byte
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim tmp_max(3) As Byte    '(Tau word high)
        Dim tmp_min(3) As Byte
        Dim count As Integer
        Dim commons As CommonSM1W

        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        _value = New Byte() {&H3, &H1}
        cmd.Args.Clear()
        cmd.Args.Add(_value)
        cmd.DriverRequest(tca)
        'get data sent by OgniC 2014

        _value = CType(cmd.RtnArgs(0), Byte())

        For count = 0 To 3
            tmp_min(count) = _value(4 + count)
            tmp_max(count) = _value(0 + count)
        Next

        commons = CommonSM1W.Value 'Non posso usare With con getter-setter
        cal.Min = commons.PicFloattoPC(tmp_min)
        cal.Max = commons.PicFloattoPC(tmp_max)
        commons = Nothing
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="cal"></param>
    ''' <remarks></remarks>.
    Private Sub WriteCalibration(ByVal cmd As TaskCommand, ByVal cal As Calibration)
        ' Sends header 0x04 0x01 followed by an 8-byte payload, Max encoded into bytes 0-3 and Min
        ' into 4-7. This is the same layout ReadCalibration decodes, so a read then a write
        ' round-trips the bounds.
        Dim proto As ProtocolConfig
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim _value(7), args() As Byte
        Dim count As Integer
        Dim v_type As VARS_SM1W
        Dim tmp_min(3) As Byte    '(Tau word high)
        Dim tmp_max(3) As Byte

        v_type = VARS_SM1W.VAR_CALIBRATION_PARAMS

        proto = _vars.ItemFromID(v_type).ProtocolConfig
        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        args = New Byte() {&H4, &H1}

        ' SinglePCtoPicFloat fills the 4-byte buffers passed to it, and those buffers are then
        ' copied into their fixed slots of the payload.
        CommonSM1W.Value.SinglePCtoPicFloat(cal.Max, tmp_max)
        CommonSM1W.Value.SinglePCtoPicFloat(cal.Min, tmp_min)
        For count = 0 To 3
            _value(4 + count) = tmp_min(count)
            _value(0 + count) = tmp_max(count)
        Next

        ' The header and the payload are added as two separate args, in that order.
        cmd.ProtocolConfig = proto
        cmd.Args.Clear()
        cmd.Args.Add(args)
        cmd.Args.Add(_value)
        cmd.DriverRequest(tca)
    End Sub
    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Private Sub WritePressureZero(ByVal cmd As TaskCommand)
        ' Sends only the header 0x05 0x01, with no payload, using VAR_C116_SET_PRESSURE_ZERO's
        ' protocol config. Nothing is read back.
        Dim proto As ProtocolConfig
        Dim v_type As VARS_SM1W
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim args() As Byte


        v_type = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO

        proto = _vars.ItemFromID(v_type).ProtocolConfig
        args = New Byte() {&H5, &H1}

        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        cmd.ProtocolConfig = proto
        cmd.Args.Clear()
        cmd.Args.Add(args)
        cmd.DriverRequest(tca)

    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Private Sub WriteMinCalibrationPressure(ByVal cmd As TaskCommand)
        ' Unlike the other writes, the request body comes from WriteCommands for this var id
        ' rather than a literal header. It is sent with no payload and nothing is read back.
        Dim proto As ProtocolConfig
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim v_type As VARS_SM1W

        v_type = VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE

        proto = _vars.ItemFromID(v_type).ProtocolConfig

        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        cmd.ProtocolConfig = proto
        cmd.Args.Clear()
        cmd.Args.Add(WriteCommands(v_type))
        cmd.DriverRequest(tca)
    End Sub

    ''' <summary>
    ''' 
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Private Sub WriteMaxCalibrationPressure(ByVal cmd As TaskCommand)
        ' Mirrors WriteMinCalibrationPressure: the body is
        ' WriteCommands(VAR_C116_SET_MAX_CALIBRATION_PRESSURE) and the config is that var's.
        Dim proto As ProtocolConfig
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        Dim v_type As VARS_SM1W

        v_type = VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE

        proto = _vars.ItemFromID(v_type).ProtocolConfig

        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        cmd.ProtocolConfig = proto
        cmd.Args.Clear()
        cmd.Args.Add(WriteCommands(v_type))
        cmd.DriverRequest(tca)


    End Sub

    ''' <summary>
    ''' Read parameters of output from OgniC 2014.
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="out"></param>
    ''' <remarks></remarks>
    Private Sub ReadOut(ByVal cmd As TaskCommand, ByRef out As OutParams)
        ' Requests the output setup with header 0x01 0x01 and keeps the task's protocol config.
        ' The reply must hold at least 24 bytes, as six 4-byte floats in this order: MinPressure,
        ' DeltaPressure, MinCurrent, DeltaCurrent, SensorBreakdown, FilterOrder.
        Dim _value(), args() As Byte
        Dim tmp_deltaC(3) As Byte
        Dim tmp_deltaP(3) As Byte
        Dim tmp_filterO(3) As Byte
        Dim tmp_MinC(3) As Byte
        Dim tmp_MinP(3) As Byte
        Dim tmp_breakdown(3) As Byte
        Dim count As Integer
        args = New Byte() {&H1, &H1}
        cmd.Args.Clear()
        cmd.Args.Add(args)
        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        'get data sent by OgniC 2014

        _value = DirectCast(cmd.RtnArgs(0), Byte())

        For count = 0 To 3
            tmp_MinP(count) = _value(0 + count)
            tmp_deltaP(count) = _value(4 + count)
            tmp_MinC(count) = _value(8 + count)
            tmp_deltaC(count) = _value(12 + count)
            tmp_breakdown(count) = _value(16 + count)
            tmp_filterO(count) = _value(20 + count)
        Next
        ' All six floats are decoded first. The three current-type values are converted with
        ' BitToMA only after that, and the maxima are derived last, so MaxCurrent is in mA.
        ' Example: MinCurrent 4 and DeltaCurrent 16 after conversion give MaxCurrent 20.
        With out
            .DeltaCurrent = CommonSM1W.Value.PicFloattoPC(tmp_deltaC)
            .DeltaPressure = CommonSM1W.Value.PicFloattoPC(tmp_deltaP)
            .FilterOrder = CommonSM1W.Value.PicFloattoPC(tmp_filterO)
            .MinCurrent = CommonSM1W.Value.PicFloattoPC(tmp_MinC)
            .MinPressure = CommonSM1W.Value.PicFloattoPC(tmp_MinP)
            .SensorBreakdown = CommonSM1W.Value.PicFloattoPC(tmp_breakdown)

            ' SensorBreakdown is scaled like a current, while FilterOrder and both pressures keep
            ' their decoded values.
            .MinCurrent = CommonSM1W.Value.BitToMA(.MinCurrent)
            .DeltaCurrent = CommonSM1W.Value.BitToMA(.DeltaCurrent)
            .SensorBreakdown = CommonSM1W.Value.BitToMA(.SensorBreakdown)

            ' The device stores a minimum and a span, so the maxima exist only on this side.
            ' Example: MinPressure 2 and DeltaPressure 8 give MaxPressure 10.
            .MaxCurrent = .MinCurrent + .DeltaCurrent
            .MaxPressure = .MinPressure + .DeltaPressure

        End With
    End Sub

    ''' <summary>
    ''' Write parameters of output to OgniC 2014.
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <param name="out"></param>
    ''' <remarks></remarks>
    Private Sub WriteOut(ByVal cmd As TaskCommand, ByVal out As OutParams)
        ' The inverse of ReadOut. It derives the spans from Max - Min, converts the mA values back
        ' with MAToBit, encodes all six floats in ReadOut's order and sends header 0x02 0x01 plus
        ' the payload.
        Dim proto As ProtocolConfig
        Dim tca As ZabutLegacy.Calcara.TaskCommandEventArgs
        ' _value(24) allocates 25 bytes. The loop fills bytes 0-23, so the last byte stays zero.
        Dim _value(24), args() As Byte
        Dim tmp_deltaC(3) As Byte
        Dim tmp_deltaP(3) As Byte
        Dim tmp_filterO(3) As Byte
        Dim tmp_MinC(3) As Byte
        Dim tmp_MinP(3) As Byte
        Dim tmp_breakdown(3) As Byte
        Dim count As Integer
        Dim v_type As VARS_SM1W
        v_type = VARS_SM1W.VAR_OUT_PARAMS

        proto = _vars.ItemFromID(v_type).ProtocolConfig
        tca = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        args = New Byte() {&H2, &H1}

        With out
            ' The spans are recomputed from Max and Min and written back into out. Example:
            ' MaxCurrent 20 and MinCurrent 4 give DeltaCurrent 16 mA, which MAToBit then converts
            ' before encoding.
            .DeltaCurrent = .MaxCurrent - .MinCurrent
            .DeltaPressure = .MaxPressure - .MinPressure

            ' Only the converted copies are encoded, so the mA values in out are left unchanged
            ' apart from the two Delta fields.
            Dim bitMinC As Single = CommonSM1W.Value.MAToBit(.MinCurrent)
            Dim bitDeltaC As Single = CommonSM1W.Value.MAToBit(.DeltaCurrent)
            Dim bitBreakdown As Single = CommonSM1W.Value.MAToBit(.SensorBreakdown)

            CommonSM1W.Value.SinglePCtoPicFloat(bitDeltaC, tmp_deltaC)
            CommonSM1W.Value.SinglePCtoPicFloat(.DeltaPressure, tmp_deltaP)
            CommonSM1W.Value.SinglePCtoPicFloat(.FilterOrder, tmp_filterO)
            CommonSM1W.Value.SinglePCtoPicFloat(bitMinC, tmp_MinC)
            CommonSM1W.Value.SinglePCtoPicFloat(.MinPressure, tmp_MinP)
            CommonSM1W.Value.SinglePCtoPicFloat(bitBreakdown, tmp_breakdown)

            For count = 0 To 3
                _value(0 + count) = tmp_MinP(count)
                _value(4 + count) = tmp_deltaP(count)
                _value(8 + count) = tmp_MinC(count)
                _value(12 + count) = tmp_deltaC(count)
                _value(16 + count) = tmp_breakdown(count)
                _value(20 + count) = tmp_filterO(count)
            Next
        End With
        cmd.ProtocolConfig = proto
        cmd.Args.Clear()
        cmd.Args.Add(args)
        cmd.Args.Add(_value)
        cmd.DriverRequest(tca)


    End Sub

#End Region

#Region " UI "

    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim w As iDeviceWindow
            ' Each Get loads a fresh window from the named assembly and type name, then
            ' initialises it with an empty string and this device in both object arguments. No
            ' instance is cached.
            w = MyBase.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC116")
            w.Init("", Me, Me)
            Return w
        End Get
    End Property

    ''' <summary>
    ''' Returning Nothing means this device never gets a client listener, which matches the note at
    ''' the end of Init.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

#End Region

#Region " INTERFACES "
#Region " iDevice "

    ''' <summary>
    ''' Gives the value of the public member of Device object requested from the SCADA. just for Devices running outside scada (like Debug devices)
    ''' </summary>
    ''' <param name="Name">public member's name</param>
    ''' <remarks></remarks>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        ' Only two names are answered. Any other name, including a case variant, returns Nothing.
        Select Case Name
            Case "DeviceModel" : Return "SM1WC116"
            Case "AddressDriver" : Return MyBase.Address
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Sets the value of the public member of Device object requested from the SCADA. just for Devices running outside scada (like Debug devices)
    ''' </summary>
    ''' <param name="Name">public member's name</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        ' Ignores every name and value, so log vars on this device are read-only.
        Return
    End Sub

#End Region

#Region " iPRITAVIKBaseDevice2Scada"

    ''' <summary>
    ''' Answers only for VAR_PRESSURE, VAR_CURRENT, VAR_CALIBRATION_PARAMS and VAR_OUT_PARAMS. Other
    ''' vars, unknown property names and any exception raised while finding or reading the var all
    ''' return Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim theVar As [Var] = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(theVar.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS

                    Select Case PropName
                        Case "VarMon"
                            ' VarMon is narrowed to Int16 before it is returned.
                            Return CType(theVar.VarMon, Int16) 'hackish 9/9/2010
                        Case "Value"
                            ' The two object-valued vars are returned as binary-serialized bytes,
                            ' which is the form ExecuteVarWrite expects back. Pressure and current
                            ' are returned as their raw values.
                            If CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Or CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_OUT_PARAMS Then
                                Return ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(theVar.Value)
                            Else : Return theVar.Value
                            End If
                        Case "PolledValueAcquired"
                            Return theVar.PolledValueAcquired
                        Case "Interval"
                            Return theVar.Interval
                        Case "ValueIsValid"
                            Return theVar.ValueIsValid
                        Case Else
                            Return Nothing
                    End Select
                Case Else
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Ignores every property write.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' Starts an asynchronous read with an empty args list for the listed vars. Any other id,
    ''' VAR_MODEL or a write-only SET command for example, returns Nothing without reading.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As [Var] = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS
                Return theVar.Read(New ArrayList)
            Case Else
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps the value in a one-item args list and starts the var's write. Ids outside the list
    ''' return Nothing. The resulting task reaches NetRequest, where Args(0) is consumed.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As [Var] = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE, VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS
                Dim args As New ArrayList
                ' Calibration and output parameters arrive as the bytes GetVarProp produced and
                ' are deserialized here, so NetRequest can cast Args(0) directly to Calibration or
                ' OutParams.
                If CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Or CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_OUT_PARAMS Then
                    args.Add(CType(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(CType(Value, Byte())), Object))
                Else
                    args.Add(Value)
                End If
                Return theVar.Write(args)
            Case Else
        End Select
        Return Nothing
    End Function

#End Region

#End Region

#Region " Creates Vars "
    ''' <summary>
    ''' Creates the vars collection for this device and populates it accordly to the device vars.
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        ' Registers nine vars, all with the driver's default short-operation protocol. The same
        ' TheVarAddress object is mutated and passed for each one, so its ID and EnumID must be
        ' set right before each Add. Real vars are created when NetConfig is not simulating,
        ' SimVarAnalog vars when it is.
        Dim vcfg As CALRAVEL.Vars.VarConfig
        Dim def_proto_short As ProtocolConfig
        Dim def_proto_long As ProtocolConfig
        Dim tmpVar As [Var]

        vcfg = New CALRAVEL.Vars.VarConfig()

        With MyBase.Parent.Parent.Driver
            def_proto_short = .DefaultShortOperation
            def_proto_long = .DefaultLongOperation
        End With

        If TheVarAddress.NetConfig.Simulating = False Then

            ' Datalogging is turned off through the one shared VarConfig.
            vcfg.DataloggerSupported = False
            TheVarAddress.VarConfig = vcfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER

            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            ' VAR_SERIAL_NUMBER, VAR_CALIBRATION_PARAMS and VAR_OUT_PARAMS get
            ' SVB_POLL_SCAN_PASSIVE, while the three SET commands get SVB_WRITE_ONLY. Firmware,
            ' pressure and current keep whatever behaviour Add assigns.
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_POLL_SCAN_PASSIVE)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(def_proto_short)

            TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(def_proto_short)

            TheVarAddress.ID = VARS_SM1W.VAR_CURRENT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CURRENT
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(def_proto_short)

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_POLL_SCAN_PASSIVE)

            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_POLL_SCAN_PASSIVE)

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE
            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE
            tmpVar = _vars.Add(Me, TheVarAddress)
            tmpVar.ProtocolConfig.GetValuesFrom(def_proto_short)
            CType(tmpVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)


        Else
            vcfg.DataloggerSupported = False
            TheVarAddress.VarConfig = vcfg


            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER

            ' In the simulating branch the var is built first and added afterwards. Unlike the
            ' real branch, the serial number var gets no SVB_POLL_SCAN_PASSIVE behaviour.
            Dim tmpVarSim As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_CURRENT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CURRENT
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
                ' Here the behaviour is set after the var is added, the same order the real branch
                ' uses.
                CType(tmpVarSim, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_POLL_SCAN_PASSIVE)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
                CType(tmpVarSim, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_POLL_SCAN_PASSIVE)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
                CType(tmpVarSim, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
                CType(tmpVarSim, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)
            End With

            TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE
            tmpVarSim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            With tmpVarSim
                .ProtocolConfig.GetValuesFrom(def_proto_short)
                _vars.Add(tmpVarSim)
                CType(tmpVarSim, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SVB_WRITE_ONLY)
            End With

        End If
    End Sub
#End Region

#Region " INIT / TERM "
    ''' <summary>
    ''' Initializes the object.
    ''' </summary>
    ''' <param name="TheParent"></param>
    ''' <param name="TheVarAddress"></param>
    ''' <remarks>
    ''' Requires public access because is the device constructor which is exposed by iDeviceServices
    ''' </remarks>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        ' The type, model and origin fields are set before InitBase runs, so the base starts with
        ' them already in place.
        _deviceType = DEVICE_TYPE.DT_STANDARD
        _deviceModel = DEVICE_MODEL_SM1W.DM_C116_232.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C116_232
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        'set default settings for serial port
        Dim nc As NetConfig

        ' The serial settings are written into the NetConfig and assigned back to TheVarAddress
        ' before InitBase, so the port opens at 4800 baud, 8 data bits, no parity and one stop bit
        ' whatever was configured before.
        nc = TheVarAddress.NetConfig

        'Note to Serial port parameters because the titles and the fields pic/pc of OgniC are
        'to change (26/11/2013)
        nc.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(
              4800,
              8,
              Parity.None,
              StopBits.One).ToString

        TheVarAddress.NetConfig = nc

        MyBase.InitBase(TheParent, TheVarAddress)

        ' The name is built after InitBase, from TheVarAddress.FullFriendlyAddress.
        MyBase.Name = "Smart1 Wired C116 " & TheVarAddress.FullFriendlyAddress

        'NOTES: DeviceClientListener object not created
    End Sub


    ''' <summary>
    ''' Nothing is released here, since this class opens no resources of its own.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub
#End Region

End Class
