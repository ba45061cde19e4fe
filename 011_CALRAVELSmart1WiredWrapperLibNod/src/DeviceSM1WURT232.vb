' Drives a Smart1 Wired URT232 field device: it exposes temperature, relative humidity, dew point,
' two scaled outputs and their offset and output settings, plus serial number, firmware, debug and
' calibration values as vars. ReadVar and WriteVar only queue TaskSM1W tasks; the driver later
' runs each one through NetRequest, which picks a private Read or Write helper by the var's
' VARS_SM1W id. Each helper clears cmd.Args, adds a two-byte command header and any payload, calls
' DriverRequest, and decodes cmd.RtnArgs(0). The result is stored with SetVarValueByNetRequestEx.
' The name-based GUI methods pass parameter objects as serialized byte arrays. Init sets the
' serial port settings before InitBase, and CreateVars builds either real or simulated vars
' depending on the address's Simulating flag.
Imports CALRAVEL
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Types
Imports ZabutLegacy

''' <summary>
''' Every device read or write for this model ends up in NetRequest, so a new var needs entries in
''' CreateVars, ReadVar or WriteVar, NetRequest and, for GUI access, GetVarProp and ExecuteVarRead
''' or ExecuteVarWrite.
''' </summary>
Public Class DeviceSM1WURT232
  Inherits DeviceSM1W

#Region " Declarations "
  ''' <summary>
  ''' Multiplier applied to the raw unsigned 16-bit output counts in ReadOgniC; a raw count of 10000
  ''' becomes about 3.6621653.
  ''' </summary>
  Const AD420Conversion As Single = 0.00036621653F

#End Region

#Region " Classes "

  ''' <summary>
  ''' Two tasks are linked only when both are reads (ASCII or binary) and either target the same var
  ''' or both target the URT group (temperature through dew point, or OUT1, or OUT2). The group
  ''' matters because NetRequest fills all five of those vars from one device reply. A write paired
  ''' with anything returns False.
  ''' </summary>
  Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
    Select Case task1.Command.Action
      Case CALRAVEL.Tasks.TASK_ACTION.READ_ASCII, CALRAVEL.Tasks.TASK_ACTION.READ_BINARY
        Select Case task2.Command.Action
          Case CALRAVEL.Tasks.TASK_ACTION.READ_ASCII, CALRAVEL.Tasks.TASK_ACTION.READ_BINARY
            Dim var1ID As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
            Dim var2ID As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)

            ' The range test relies on the numeric order of VARS_SM1W, so every id declared
            ' between VAR_URT_TEMPERATURE and VAR_URT_DEWPOINT counts as a group member. For
            ' example, reading VAR_URT_DEWPOINT and VAR_URT232_OUT1 gives True, while VAR_DEBUG
            ' with VAR_URT_TEMPERATURE gives False.
            Return var1ID = var2ID _
              OrElse (((var1ID >= VARS_SM1W.VAR_URT_TEMPERATURE AndAlso var1ID <= VARS_SM1W.VAR_URT_DEWPOINT) _
                  OrElse var1ID = VARS_SM1W.VAR_URT232_OUT1 OrElse var1ID = VARS_SM1W.VAR_URT232_OUT2) _
                AndAlso ((var2ID >= VARS_SM1W.VAR_URT_TEMPERATURE AndAlso var2ID <= VARS_SM1W.VAR_URT_DEWPOINT) _
                  OrElse var2ID = VARS_SM1W.VAR_URT232_OUT1 OrElse var2ID = VARS_SM1W.VAR_URT232_OUT2))
        End Select

    End Select

    Return False
  End Function

  ''' <summary>
  ''' Queues a READ_ASCII task at NORMAL priority for the listed readable ids and returns its async
  ''' result. Nothing is sent here; the transfer happens later when the driver calls NetRequest for
  ''' the task. args travels with the task but the read helpers below clear it.
  ''' </summary>
  Protected Overrides Function ReadVar(ByVal var As Vars.Var, ByVal args As ArrayList) As Calcara.TaskAsyncResult
    Select Case CType(var.Address.EnumID, VARS_SM1W)
      Case VARS_SM1W.VAR_DEBUG, _
           VARS_SM1W.VAR_FIRMWARE_VERSION, _
           VARS_SM1W.VAR_SERIAL_NUMBER, _
           VARS_SM1W.VAR_CALIBRATION_PARAMS, _
           VARS_SM1W.VAR_URT_TEMPERATURE, _
           VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
           VARS_SM1W.VAR_URT_DEWPOINT, _
           VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT1, _
           VARS_SM1W.VAR_URT232_OUT2, _
           VARS_SM1W.VAR_URT232_OUT1_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT2_PARAMS
        Dim cmd As New Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.READ_ASCII, _parent.Parent.Driver, Me, var, args)
        Return TaskAdd(cmd, Calcara.TASK_PRIORITY.NORMAL)

      Case Else
        ' Write-only ids such as VAR_OUT_PARAMS and VAR_C116_SET_PRESSURE_ZERO land here, as does
        ' any unknown id, so the caller gets an exception rather than a queued task.
        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_VAR_NAME, "ReadVar undefined Var")
    End Select
  End Function

  ''' <summary>
  ''' Queues a WRITE task for the writable ids. args(0) must already hold a value of the type
  ''' NetRequest casts to for that var: a Single for debug, a PressureCalib, OffsetParams or
  ''' OutParams object for the parameter vars, or a value that converts with CBool, CInt or ToString
  ''' for the others.
  ''' </summary>
  Protected Overrides Function WriteVar(var As Vars.Var, args As ArrayList) As Calcara.TaskAsyncResult
    Select Case CType(var.Address.EnumID, VARS_SM1W)
      Case VARS_SM1W.VAR_DEBUG, _
           VARS_SM1W.VAR_CALIBRATION_PARAMS, _
           VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, _
           VARS_SM1W.VAR_OUT_PARAMS, _
           VARS_SM1W.VAR_SERIAL_NUMBER, _
           VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT1_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT2_PARAMS
        Dim cmd As New Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
        Return TaskAdd(cmd, Calcara.TASK_PRIORITY.NORMAL)

      Case Else
        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_VAR_NAME, "WriteVar - invalid variable")
    End Select
  End Function

  ''' <summary>
  ''' Var changes need no device action for this model, so the override does nothing.
  ''' </summary>
  Protected Overrides Sub VarIsChanged(var As Vars.Var, reason As Vars.VAR_CHANGED_REASON)

  End Sub

  ''' <summary>
  ''' Runs a queued task against the device: it dispatches first on the action, then on the var id.
  ''' Each branch calls one helper that performs a full request and reply, then pushes the decoded
  ''' value into the var. Any other action or id throws CALRAVELException with
  ''' CALRAVEL_ERR_INVALID_VAR_NAME.
  ''' </summary>
  Protected Overrides Sub NetRequest(args As Calcara.TaskCommandEventArgs)
    Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

    Select Case cmd.Action
      Case CALRAVEL.Tasks.TASK_ACTION.READ_ASCII, CALRAVEL.Tasks.TASK_ACTION.READ_BINARY
        ' When simulating, a read sends nothing and leaves the value the node's simulator gave the var.
        If cmd.Var.Address.NetConfig.Simulating Then Exit Sub
        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
          Case VARS_SM1W.VAR_FIRMWARE_VERSION
            Dim firmware As String = String.Empty
            ' ReadFirmware and ReadSerialNumber are not in this class; they fill the ByRef string,
            ' which starts empty.
            ReadFirmware(cmd, firmware)
            SetVarValueByNetRequestEx(cmd.Var, firmware)

          Case VARS_SM1W.VAR_SERIAL_NUMBER
            Dim SerialNumber As String = String.Empty
            ReadSerialNumber(cmd, SerialNumber)
            SetVarValueByNetRequestEx(cmd.Var, SerialNumber)

          Case VARS_SM1W.VAR_DEBUG
            Dim reading As Single
            ReadDebug(cmd, reading)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_DEBUG, reading)

          ' One request returns all five measurements, so whichever of these vars was asked for,
          ' every one of them is updated from the same reply. This is why ReadTasksAreLinked
          ' treats them as one group.
          Case VARS_SM1W.VAR_URT_TEMPERATURE, _
               VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
               VARS_SM1W.VAR_URT_DEWPOINT, _
               VARS_SM1W.VAR_URT232_OUT1, _
               VARS_SM1W.VAR_URT232_OUT2
            Dim temp As Single
            Dim rh As Single
            Dim dew As Single
            Dim out1 As Single
            Dim out2 As Single
            If cmd.Var.Address.NetConfig.Simulating = False Then
              ReadOgniC(cmd, temp, rh, dew, out1, out2)
            End If
            ' If the reply were not read, each local stays at its default of 0 and that 0 is what
            ' gets stored.
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, temp)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, rh)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_DEWPOINT, dew)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT1, out1)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT2, out2)

          Case VARS_SM1W.VAR_URT232_OFFSET_PARAMS
            If cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
            ' The var's current value object is reused when it has the right type, and ReadOffset
            ' overwrites its fields in place, so anything holding that object sees the new
            ' numbers. A fresh object is used only when the var has no OffsetParams yet, for
            ' example on the first read.
            Dim offset As OffsetParams = TryCast(cmd.Var.Value, OffsetParams)
            If offset Is Nothing Then offset = New OffsetParams()
            ReadOffset(cmd, offset)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OFFSET_PARAMS, offset)

          Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
            If cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
            Dim out As OutParams = TryCast(cmd.Var.Value, OutParams)
            If out Is Nothing Then out = New OutParams()
            ReadOut(cmd, 1, out)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT1_PARAMS, out)

          Case VARS_SM1W.VAR_URT232_OUT2_PARAMS
            If cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
            Dim out As OutParams = TryCast(cmd.Var.Value, OutParams)
            If out Is Nothing Then out = New OutParams()
            ReadOut(cmd, 2, out)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT2_PARAMS, out)

          Case Else
            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_VAR_NAME, "undefined Var")
        End Select

      Case CALRAVEL.Tasks.TASK_ACTION.WRITE
        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
          Case VARS_SM1W.VAR_DEBUG
            ' DirectCast throws InvalidCastException unless args(0) is a boxed Single. The debug
            ' var's value is not updated after this write; only a later read changes it.
            Dim value As Single = DirectCast(cmd.Args(0), Single)
            WriteDebug(cmd, value)

          Case VARS_SM1W.VAR_OUT_PARAMS
            ' CBool accepts any convertible value, so for example the integer 0 becomes False and
            ' any non-zero number becomes True.
            Dim value As Boolean = CBool(cmd.Args(0))
            WriteMinMax(cmd, value)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, value)

          Case VARS_SM1W.VAR_CALIBRATION_PARAMS
            Dim Pressure As PressureCalib = DirectCast(cmd.Args(0), PressureCalib)
            WriteCalib(cmd, Pressure)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, Pressure)

          Case VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
            Dim value As Integer = CInt(cmd.Args(0))
            Writezero(cmd, value)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, value)

          Case VARS_SM1W.VAR_SERIAL_NUMBER
            If cmd.Var.Address.NetConfig.Simulating = True Then Exit Sub
            Dim value As String = cmd.Args(0).ToString
            WriteSerialNumber(cmd, value)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, value)

          Case VARS_SM1W.VAR_URT232_OFFSET_PARAMS
            ' The object must already be an OffsetParams. ExecuteVarWrite makes sure of this by
            ' deserializing the GUI's bytes before the task is queued.
            Dim offset As OffsetParams = DirectCast(cmd.Args(0), OffsetParams)
            WriteOffset(cmd, offset)
            SetVarValueByNetRequestEx(cmd.Var, offset)

          Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
            Dim out As OutParams = DirectCast(cmd.Args(0), OutParams)
            WriteOut(cmd, 1, out)
            SetVarValueByNetRequestEx(cmd.Var, out)

          Case VARS_SM1W.VAR_URT232_OUT2_PARAMS
            Dim out As OutParams = DirectCast(cmd.Args(0), OutParams)
            WriteOut(cmd, 2, out)
            SetVarValueByNetRequestEx(cmd.Var, out)

          Case Else
            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_VAR_NAME, "Net Request undefined Var")
        End Select

      ' Only READ_ASCII, READ_BINARY and WRITE reach the device.
      Case Else
        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_VAR_NAME, "undefined Action")
    End Select
  End Sub


  ''' <summary>
  ''' Sends header {14, 2} and decodes the first two reply bytes as an unsigned 16-bit value, low
  ''' byte first. A reply shorter than two bytes raises IndexOutOfRangeException.
  ''' </summary>
  Private Sub ReadDebug(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef ret As Single)

    Dim reading(1) As Byte
    Dim i As Integer
    Dim Command() As Byte = {14, 2}
    cmd.Args.Clear()
    cmd.Args.Add(Command)

    cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
    Dim arg1 As Byte() = CType(cmd.RtnArgs(0), Byte())

    For i = 0 To 1
      reading(i) = arg1(i)
    Next

    ' For example, reply bytes 16 and 1 give 16 + 1 * 256 = 272.
    ret = CInt(reading(0)) + CInt(reading(1)) * 256
  End Sub

  ''' <summary>
  ''' Sends header {13, 2} followed by the rounded value as two bytes, with the high byte at index
  ''' 0. Values outside 0 to 65535 keep only their low 16 bits, so -1 is sent as FF FF.
  ''' </summary>
  Private Sub WriteDebug(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal value As Single)
    Dim var As VARS_SM1W = VARS_SM1W.VAR_DEBUG
    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    Dim intNumber(1) As Byte

    ' Math.Round rounds halves to even, so 2.5 is sent as 2. For 272, index 1 gets 16 and index 0
    ' gets 1.
    intNumber(1) = CByte(CInt(Math.Round(value)) And &HFF&)
    intNumber(0) = CByte((CInt(Math.Round(value)) And &HFF00&) >> 8)
    Dim Command() As Byte = {13, 2}

    With cmd
      With .Args
        .Clear()
        .Add(Command)
        .Add(intNumber)
      End With
      ' Write helpers take the protocol settings from the target var in _vars before the request;
      ' the read helpers leave cmd.ProtocolConfig as it is.
      .ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
      .DriverRequest(args)
    End With


  End Sub

  ''' <summary>
  ''' Sends header {5, 2} and expects at least 16 reply bytes. The three measurements arrive as
  ''' 4-byte floats that CommonSM1W.Value.PicFloattoPC turns into Singles. The two outputs arrive as
  ''' unsigned 16-bit counts scaled by AD420Conversion.
  ''' </summary>
  Private Sub ReadOgniC(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef temperature As Single, ByRef relativeHumidity As Single, ByRef dewPoint As Single, ByRef out1 As Single, ByRef out2 As Single)

    Dim TempReading(3) As Byte
    Dim RhReading(3) As Byte
    Dim DpReading(3) As Byte
    Dim Out1Reading(1) As Byte
    Dim Out2Reading(1) As Byte
    Dim i As Integer
    Dim Command() As Byte = {5, 2}
    cmd.Args.Clear()
    cmd.Args.Add(Command)

    cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
    Dim arg1 As Byte() = CType(cmd.RtnArgs(0), Byte())

    ' Reply layout: bytes 0-3 are temperature, 4-7 relative humidity, 8-11 dew point, 12-13 OUT1
    ' and 14-15 OUT2.
    For i = 0 To 3
      TempReading(i) = arg1(i)
      RhReading(i) = arg1(i + 4)
      DpReading(i) = arg1(i + 8)

    Next

    For i = 0 To 1
      Out1Reading(i) = arg1(i + 12)
      Out2Reading(i) = arg1(i + 14)
    Next

    temperature = CommonSM1W.Value.PicFloattoPC(TempReading)
    relativeHumidity = CommonSM1W.Value.PicFloattoPC(RhReading)
    dewPoint = CommonSM1W.Value.PicFloattoPC(DpReading)
    ' Output counts are low byte first; for example, bytes 16 and 39 give 16 + 39 * 256 = 10000,
    ' which scales to about 3.662.
    out1 = (CInt(Out1Reading(0)) + CInt(Out1Reading(1)) * 256) * AD420Conversion
    out2 = (CInt(Out2Reading(0)) + CInt(Out2Reading(1)) * 256) * AD420Conversion

  End Sub

  ''' <summary>
  ''' Sends header {8, 2} and reads six reply bytes as three 16-bit offsets: temperature at 0-1,
  ''' relative humidity at 2-3 and dew point at 4-5. The values are written into the given object,
  ''' which NetRequest may have taken from the var itself.
  ''' </summary>
  Private Sub ReadOffset(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef offset As OffsetParams)

    Dim Temp(1) As Byte
    Dim hum(1) As Byte
    Dim Dew(1) As Byte
    Dim i As Integer
    Dim Command() As Byte = {8, 2}
    cmd.Args.Clear()
    cmd.Args.Add(Command)

    cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
    Dim arg1 As Byte() = CType(cmd.RtnArgs(0), Byte())

    For i = 0 To 1
      Temp(i) = arg1(i)
      hum(i) = arg1(i + 2)
      Dew(i) = arg1(i + 4)

    Next

    With offset
      ' Each offset is decoded as a signed 16-bit value, low byte first, so it lies in
      ' -32768 to 32767. For example, bytes 2C 01 give 300 and FB FF give -5.
      .Temp = CInt(Temp(0)) + CInt(Temp(1)) * 256 - If(Temp(1) >= 128, 65536, 0)
      .RH = CInt(hum(0)) + CInt(hum(1)) * 256 - If(hum(1) >= 128, 65536, 0)
      .DP = CInt(Dew(0)) + CInt(Dew(1)) * 256 - If(Dew(1) >= 128, 65536, 0)
    End With
  End Sub

  ''' <summary>
  ''' Sends header {9, 2} and a 6-byte payload with the offsets in the same field order that
  ''' ReadOffset uses, each rounded to an integer and placed high byte first.
  ''' </summary>
  Private Sub WriteOffset(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Offset As OffsetParams)
    Dim var As VARS_SM1W = VARS_SM1W.VAR_URT232_OFFSET_PARAMS
    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    Dim intNumber(5) As Byte
    Dim i As Integer

    ' For example, a temperature offset of -5 gives index 1 = FB and index 0 = FF; 300 gives index
    ' 1 = 2C and index 0 = 01.
    intNumber(1) = CByte(CInt(Math.Round(Offset.Temp)) And &HFF&)
    intNumber(0) = CByte((CInt(Math.Round(Offset.Temp)) And &HFF00&) >> 8)

    intNumber(3) = CByte(CInt(Math.Round(Offset.RH)) And &HFF&)
    intNumber(2) = CByte((CInt(Math.Round(Offset.RH)) And &HFF00&) >> 8)

    intNumber(5) = CByte(CInt(Math.Round(Offset.DP)) And &HFF&)
    intNumber(4) = CByte((CInt(Math.Round(Offset.DP)) And &HFF00&) >> 8)

    Dim Command() As Byte = {9, 2}

    With cmd
      With .Args
        .Clear()
        .Add(Command)
        .Add(intNumber)
      End With
      .ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
      .DriverRequest(args)
    End With

  End Sub

  ''' <summary>
  ''' Reads one output's settings and fills the given object in place. Header {3, 2} is used for
  ''' output 1 and {4, 2} for any other number. The reply must hold at least 24 bytes.
  ''' </summary>
  Private Sub ReadOut(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal numOut As Short, ByRef out As OutParams)
    Dim Command() As Byte
    Dim i As Integer
    Dim MinCurrent(3) As Byte
    Dim DeltaCurrent(3) As Byte
    Dim SensorBreakdown(3) As Byte
    Dim MinValue(3) As Byte
    Dim DeltaValue(3) As Byte


    If numOut = 1 Then
      Command = {3, 2}
    Else
      Command = {4, 2}
    End If

    cmd.Args.Clear()
    cmd.Args.Add(Command)

    cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
    Dim arg1 As Byte() = CType(cmd.RtnArgs(0), Byte())

    ' Reply layout: byte 0 is inversion, 1 is value type, 2-5 min current, 6-9 delta current,
    ' 10-13 sensor breakdown, 14-17 delta value, 18-21 min value and 22-23 filter. Each 4-byte
    ' field is a float decoded by PicFloattoPC.
    For i = 0 To 3
      MinCurrent(i) = arg1(i + 2)
      DeltaCurrent(i) = arg1(i + 6)
      SensorBreakdown(i) = arg1(i + 10)
      MinValue(i) = arg1(i + 18)
      DeltaValue(i) = arg1(i + 14)

    Next

    With out
      .Inversion = (arg1(0) <> 0)
      ' CType to the enum does no range check, so a byte above 4 yields an OutValueType value with
      ' no named member.
      .ValueType = CType(arg1(1), OutValueType)
      .MinCurrent = CommonSM1W.Value.PicFloattoPC(MinCurrent)
      .DeltaCurrent = CommonSM1W.Value.PicFloattoPC(DeltaCurrent)
      .SensorBreakdown = CommonSM1W.Value.PicFloattoPC(SensorBreakdown)
      .MinValue = CommonSM1W.Value.PicFloattoPC(MinValue)
      .DeltaValue = CommonSM1W.Value.PicFloattoPC(DeltaValue)
      ' The filter is high byte first, the reverse of the other 16-bit fields in this file; for
      ' example, bytes 1 and 44 give 256 + 44 = 300.
      .Filter = CInt(arg1(22)) * 256 + arg1(23)
    End With
  End Sub

  ''' <summary>
  ''' Encodes an OutParams into the same byte layout that ReadOut decodes and sends it with header
  ''' {1, 2} for output 1 or {2, 2} for any other number. The object is only read, even though it is
  ''' passed ByRef.
  ''' </summary>
  Private Sub WriteOut(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal numOut As Short, ByRef out As OutParams)
    Dim n As Byte
    Dim var As VARS_SM1W
    If numOut = 1 Then
      n = 1
      var = VARS_SM1W.VAR_URT232_OUT1_PARAMS
    Else
      n = 2
      var = VARS_SM1W.VAR_URT232_OUT2_PARAMS
    End If

    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    ' Dim (24) allocates 25 bytes; index 24 is never set and goes out as 0.
    Dim intNumber(24) As Byte

    Dim i As Integer

    ' In VB, CInt(True) is -1, so negating it sends 1 for True and 0 for False.
    intNumber(0) = -CInt(out.Inversion)
    intNumber(1) = CByte(out.ValueType)

    Dim MinCurrent(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(out.MinCurrent, MinCurrent)
    Dim DeltaCurrent(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(out.DeltaCurrent, DeltaCurrent)
    Dim SensorBreakdown(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(out.SensorBreakdown, SensorBreakdown)
    Dim DeltaValue(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(out.DeltaValue, DeltaValue)
    Dim MinValue(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(out.MinValue, MinValue)

    ' Delta value goes at 14-17 and min value at 18-21, matching the positions ReadOut reads them
    ' from.
    For i = 0 To 3
      intNumber(2 + i) = MinCurrent(i)
      intNumber(6 + i) = DeltaCurrent(i)
      intNumber(10 + i) = SensorBreakdown(i)
      intNumber(14 + i) = DeltaValue(i)
      intNumber(18 + i) = MinValue(i)
    Next

    ' The filter is rounded (halves to even) and sent high byte first; only its low 16 bits
    ' survive, so 300 becomes 01 2C.
    intNumber(22) = CByte((CInt(Math.Round(out.Filter)) And &HFF00&) >> 8)
    intNumber(23) = CByte(CInt(Math.Round(out.Filter)) And &HFF&)

    ' VB widens the Byte n into the Byte array literal, so the header is {1, 2} or {2, 2}.
    Dim Command() As Byte = {n, 2}

    With cmd
      With .Args
        .Clear()
        .Add(Command)
        .Add(intNumber)
      End With
      .ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
      .DriverRequest(args)
    End With

  End Sub

  ''' <summary>
  ''' Sends the header that WriteCommands holds for VAR_C116_SET_PRESSURE_ZERO, followed by a single
  ''' 0 byte. Unlike the other write helpers, it does not set cmd.ProtocolConfig before the request.
  ''' </summary>
  Protected Sub Writezero(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal zero As Integer)

    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    Dim byData(0) As Byte
    byData(0) = 0


    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO))
        .Add(byData)
      End With
      .DriverRequest(args)
    End With
  End Sub

  ''' <summary>
  ''' Sends header {9, 0} followed by one byte, 1 for True and 0 for False, using the protocol
  ''' settings of VAR_OUT_PARAMS.
  ''' </summary>
  Protected Sub WriteMinMax(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal MinMax As Boolean)
    Dim var As VARS_SM1W = VARS_SM1W.VAR_OUT_PARAMS
    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    Dim byData(0) As Byte

    If MinMax Then
      byData(0) = 1
    Else
      byData(0) = 0
    End If

    Dim Command() As Byte = {9, 0}

    With cmd
      With .Args
        .Clear()
        .Add(Command)
        .Add(byData)
      End With
      .ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
      .DriverRequest(args)
    End With
  End Sub

  ''' <summary>
  ''' Sends PMin and then PMax as 4-byte floats made by SinglePCtoPicFloat, using the header that
  ''' WriteCommands holds for the calibration var.
  ''' </summary>
  Protected Sub WriteCalib(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef pr As PressureCalib)
    Dim var As VARS_SM1W = VARS_SM1W.VAR_CALIBRATION_PARAMS
    Dim args As New Calcara.TaskCommandEventArgs(cmd)
    ' Nine bytes are allocated: PMin fills 0-3, PMax fills 4-7 and index 8 stays 0.
    Dim intNumber(8) As Byte

    Dim PMinF(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(pr.PMin, PMinF)

    Dim PMaxF(3) As Byte
    CommonSM1W.Value.SinglePCtoPicFloat(pr.PMax, PMaxF)

    For i As Integer = 0 To 3
      intNumber(i) = PMinF(i)
      intNumber(4 + i) = PMaxF(i)
    Next

    ' Unlike the URT232-specific writes, the header is looked up in WriteCommands rather than
    ' written inline.
    Dim Command() As Byte = WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS)

    With cmd
      With .Args
        .Clear()
        .Add(Command)
        .Add(intNumber)
      End With
      .ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
      .DriverRequest(args)
    End With

  End Sub

#End Region

#Region " Overrides informations for GUI "
  'informations for FORM

  Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
    ' This model provides no client listener for any port.
    Return Nothing
  End Function

  ''' <summary>
  ''' Each Get loads the window fSM1WURT232 from the UI wrapper library and initialises it with this
  ''' device, so every access returns a newly loaded and initialised window.
  ''' </summary>
  Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
    Get
      Dim dw As CALRAVEL.Nodes.Devices.iDeviceWindow = Me.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WURT232")
      dw.Init("", Me, Me)
      Return dw
    End Get
  End Property

  ''' <summary>
  ''' Answers only DeviceModel and AddressDriver; any other name yields Nothing.
  ''' </summary>
  Public Overrides Function GetLogVar(ByVal Name As String) As Object
    Select Case Name
      Case "DeviceModel"
        Return "SM1WURT232"
      Case "AddressDriver"
        Return MyBase.Address
    End Select
    Return Nothing
  End Function
  Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
    'empty
  End Sub

  ''' <summary>
  ''' Looks up a var by name and returns one of its properties for the GUI. Vars outside the listed
  ''' ids, unknown property names and any exception (including a failed lookup) all give Nothing, so
  ''' callers cannot tell a missing value from an error.
  ''' </summary>
  Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
    Dim ret As Object
    Try
      Dim var As Vars.Var = _vars.ItemFromID(VarName)
      Select Case CType(var.Address.EnumID, VARS_SM1W)
        Case VARS_SM1W.VAR_DEBUG, _
             VARS_SM1W.VAR_URT_TEMPERATURE, _
             VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
             VARS_SM1W.VAR_URT_DEWPOINT, _
             VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
             VARS_SM1W.VAR_URT232_OUT1, _
             VARS_SM1W.VAR_URT232_OUT2, _
             VARS_SM1W.VAR_URT232_OUT1_PARAMS, _
             VARS_SM1W.VAR_URT232_OUT2_PARAMS
          Select Case PropName

            Case "VarMon"
              ret = CType(var.VarMon, Int16)

            Case "Value"
              ' Parameter objects are returned as bytes from Adranon.BinSerializeEx;
              ' ExecuteVarWrite turns such bytes back into an object. Plain values are returned as
              ' they are.
              If CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OFFSET_PARAMS Or _
                 CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT1_PARAMS Or _
                 CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT2_PARAMS Or _
                 CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Then
                ret = Adranon.BinSerializeEx.ObjectToBytes(var.Value)
              Else
                ret = var.Value
              End If

            Case "PolledValueAcquired"
              ret = var.PolledValueAcquired

            Case "Interval"
              ret = var.Interval

            Case "ValueIsValid"
              ret = var.ValueIsValid

            Case Else
              ret = Nothing
          End Select
        Case Else
          ret = Nothing
      End Select
    Catch ex As Exception
      ret = Nothing
    End Try
    Return ret
  End Function
  Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
  End Sub
  ''' <summary>
  ''' Starts an asynchronous read of the named var with an empty argument list. Ids outside the
  ''' list, which include the write-only ones, return Nothing without starting any read.
  ''' </summary>
  Public Overrides Function ExecuteVarRead(ByVal VarName As String) As Calcara.TaskAsyncResult
    Dim ar As Calcara.TaskAsyncResult
    Dim var As Vars.Var = _vars.ItemFromID(VarName)
    Select Case CType(var.Address.EnumID, VARS_SM1W)
      Case VARS_SM1W.VAR_FIRMWARE_VERSION, _
           VARS_SM1W.VAR_SERIAL_NUMBER, _
           VARS_SM1W.VAR_DEBUG, _
           VARS_SM1W.VAR_URT_TEMPERATURE, _
           VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
           VARS_SM1W.VAR_URT_DEWPOINT, _
           VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT1, _
           VARS_SM1W.VAR_URT232_OUT2, _
           VARS_SM1W.VAR_URT232_OUT1_PARAMS, _
           VARS_SM1W.VAR_URT232_OUT2_PARAMS
        ar = var.Read(New ArrayList())
      Case Else
        ar = Nothing
    End Select
    Return ar
  End Function

  ''' <summary>
  ''' Starts an asynchronous write of the named var. Value goes into args(0), which is where
  ''' NetRequest later looks for it.
  ''' </summary>
  Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As Calcara.TaskAsyncResult
    Dim ar As Calcara.TaskAsyncResult
    Dim args As New ArrayList()
    Dim var As Vars.Var = _vars.ItemFromID(VarName)
    Select Case CType(var.Address.EnumID, VARS_SM1W)
      Case VARS_SM1W.VAR_DEBUG, _
        VARS_SM1W.VAR_CALIBRATION_PARAMS, _
        VARS_SM1W.VAR_OUT_PARAMS, _
        VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, _
        VARS_SM1W.VAR_SERIAL_NUMBER, _
        VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
        VARS_SM1W.VAR_URT232_OUT1_PARAMS, _
        VARS_SM1W.VAR_URT232_OUT2_PARAMS
        If CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OFFSET_PARAMS Or _
             CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT1_PARAMS Or _
             CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT2_PARAMS Or _
             CType(var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_CALIBRATION_PARAMS Then
          ' For the parameter vars, Value must be the byte array produced for GetVarProp; CType
          ' throws if it is anything else.
          args.Add(Adranon.BinSerializeEx.BytesToObject(CType(Value, Byte())))
        Else
          args.Add(Value)
        End If
        ar = var.Write(args)
      Case Else
        ar = Nothing
    End Select
    Return ar
  End Function

#End Region

#Region " Override Method "

  ''' <summary>
  ''' Registers this device's vars with the short-operation protocol settings from the driver. The
  ''' same TheVarAddress object is reused for every var, with ID and EnumID overwritten before each
  ''' Add, so the order of these assignments matters.
  ''' </summary>
  Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
    Dim conf As New Vars.VarConfig

    Dim dv As CALRAVEL.Nodes.Drivers.Driver = Me.Parent.Parent.Driver
    Dim pc As CALRAVEL.Nodes.Drivers.ProtocolConfig = dv.DefaultShortOperation
    Dim pcl As CALRAVEL.Nodes.Drivers.ProtocolConfig = dv.DefaultLongOperation
    Dim New1, New2 As Object

    ' A real device gets fourteen vars. Some receive VVB_STATIC, some VVB_STATIC_PROTECTED and
    ' others keep the default value behaviour.
    If TheVarAddress.NetConfig.Simulating = False Then
      conf.DataloggerSupported = False
      TheVarAddress.VarConfig = conf

      ' ID is the enum member's name, so GUI calls such as GetVarProp("VAR_SERIAL_NUMBER", ...)
      ' find this var by that text.
      TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC)

      TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT2.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT2
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1_PARAMS
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT2_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT2_PARAMS
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_DEBUG.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_DEBUG
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC)

      TheVarAddress.ID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
      New2 = _vars.Add(Me, TheVarAddress)
      CType(New2, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New2, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC)


      TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
      New1 = _vars.Add(Me, TheVarAddress)
      CType(New1, Vars.Var).ProtocolConfig.GetValuesFrom(pc)
      CType(New1, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC)
    Else
      ' The simulated set is SimVarAnalog objects for ten vars. VAR_DEBUG, VAR_OUT_PARAMS,
      ' VAR_C116_SET_PRESSURE_ZERO and VAR_CALIBRATION_PARAMS are not created here, so calls that
      ' look them up by name do not find them in simulation.
      conf.DataloggerSupported = False
      TheVarAddress.VarConfig = conf
      Dim VarSimulated As CALRAVEL.Simulate.Vars.SimVarAnalog

      TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)
      CType(VarSimulated, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT2.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT2
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1_PARAMS
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)
      CType(VarSimulated, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

      TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT2_PARAMS.ToString
      TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT2_PARAMS
      VarSimulated = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
      VarSimulated.ProtocolConfig.GetValuesFrom(pc)
      _vars.Add(VarSimulated)
      CType(VarSimulated, Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VVB_STATIC_PROTECTED)

    End If
  End Sub

  ''' <summary>
  ''' Marks the device as indirect, model DM_URT_232 and origin DO_FIELD. The port settings are
  ''' written into the address's NetConfig before InitBase is called, so InitBase receives them. The
  ''' display name uses FullFriendlyAddress after InitBase has run.
  ''' </summary>
  Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As Vars.VarAddress)
    Me._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_INDIRECT
    Me._deviceModel = DEVICE_MODEL_SM1W.DM_URT_232.ToString
    Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_URT_232
    Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
    Dim addressNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
    With addressNetConfig
      ' The link runs at 2400 baud with 8 data bits, no parity and one stop bit.
      .Port.Settings = New Castiddana.COMMSettings(2400, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString()
      TheVarAddress.NetConfig = addressNetConfig
    End With
    Me.InitBase(TheParent, TheVarAddress)
    Me.Name = "Smart1 Wired URT232 " & TheVarAddress.FullFriendlyAddress
  End Sub

  ''' <summary>
  ''' There are no resources of its own to release.
  ''' </summary>
  Protected Overrides Sub Terminate()
  End Sub

#End Region

#Region "Structures and types"

  ''' <summary>
  ''' The offsets of the three measurements. ReadOffset fills these fields with whole numbers from
  ''' -32768 to 32767, and WriteOffset rounds them before sending. The class is marked Serializable
  ''' because it travels as bytes through BinSerializeEx in the GUI methods.
  ''' </summary>
  <Serializable()> _
  Public Class OffsetParams
    Public Temp As Single
    Public RH As Single
    Public DP As Single
  End Class

  ''' <summary>
  ''' The settings of one output, in the 24-byte layout used by ReadOut and WriteOut. The float
  ''' fields travel as 4-byte device floats; ValueType and Inversion each take one byte.
  ''' </summary>
  <Serializable()> _
  Public Class OutParams
    Public ValueType As OutValueType
    Public MinValue As Single
    Public DeltaValue As Single
    Public MinCurrent As Single
    Public DeltaCurrent As Single
    Public SensorBreakdown As Single
    ''' <summary>
    ''' Stored as a Single, but it travels as a 16-bit integer, so fractions are rounded away and
    ''' values above 65535 lose their high bits.
    ''' </summary>
    Public Filter As Single
    Public Inversion As Boolean

  End Class

  ''' <summary>
  ''' Sent and received as the byte at index 1 of the output settings, so None to Pressure map to 0
  ''' through 4.
  ''' </summary>
  <Serializable()> _
  Public Enum OutValueType
    None
    Temperature
    RelativeHumidity
    DewPoint
    Pressure
  End Enum

  ''' <summary>
  ''' The pressure range that WriteCalib sends as two 4-byte device floats, PMin first.
  ''' </summary>
  <Serializable()> _
  Public Class PressureCalib
    Public PMin As Single
    Public PMax As Single
  End Class

#End Region

End Class
