' Extends the C312 datalogger with two single-byte read/write variables, VAR_HIGH_LEVEL and
' VAR_LOW_LEVEL, and identifies itself with its own model enum and the string "SM1WC312RT".
' CreateVars registers both variables after the base set and raises the short-operation timing to
' minimum values. Reads and writes of the two are queued as TaskSM1W jobs at normal priority. The
' net-request handlers then exchange one byte with the device through the command's Args and
' RtnArgs and store that value on the variable. Each dispatcher here treats any other variable as
' undefined, either throwing ERR_UNDEFINED_VAR or returning Nothing.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports ZabutLegacy.Calcara


Public Class DeviceSM1WC312RadioTest
    Inherits DeviceSM1WC312

    ''' <summary>
    ''' Sets the type, model name, model enum and origin for this variant. _deviceModel and
    ''' _enumDeviceModel come from the same enum member, so the name and the enum stay consistent.
    ''' </summary>
    Protected Overrides Sub DefineDevice()
        _deviceType = DEVICE_TYPE.DT_DATALOGGER
        _deviceModel = DEVICE_MODEL_SM1W.DM_C312_RADIO_TEST.ToString()
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C312_RADIO_TEST
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString()
    End Sub

    Protected Overrides Function GetDeviceModel() As String
        Return "SM1WC312RT"
    End Function

    ''' <summary>
    ''' Replaces the command's Args with the write code for VAR_HIGH_LEVEL followed by a one-byte
    ''' payload, then sends it with DriverRequest.
    ''' </summary>
    Protected Sub SetHighLevel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal HL As Byte)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim data(0) As Byte
        data(0) = HL
        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_HIGH_LEVEL))
                .Add(data)
            End With
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Reads VAR_HIGH_LEVEL and keeps the first byte of the first returned argument. RtnArgs(0)
    ''' must be a non-empty Byte array, or the cast or the index fails.
    ''' </summary>
    Protected Sub GetHighLevel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef HL As Byte)
        SimpleReadRequest(VARS_SM1W.VAR_HIGH_LEVEL, cmd)
        Dim data() As Byte = CType(cmd.RtnArgs(0), Byte())
        HL = data(0)
    End Sub

    ''' <summary>
    ''' Same sequence as SetHighLevel, but sends the write code for VAR_LOW_LEVEL.
    ''' </summary>
    Protected Sub SetLowLevel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal LL As Byte)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim data(0) As Byte
        data(0) = LL
        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_LOW_LEVEL))
                .Add(data)
            End With
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Same sequence as GetHighLevel, but reads VAR_LOW_LEVEL.
    ''' </summary>
    Protected Sub GetLowLevel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef LL As Byte)
        SimpleReadRequest(VARS_SM1W.VAR_LOW_LEVEL, cmd)
        Dim data() As Byte = CType(cmd.RtnArgs(0), Byte())
        LL = data(0)
    End Sub

    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        MyBase.CreateVars(TheVarAddress)

        Dim config As VarConfig
        config = Nothing

        Dim shortOperation As ProtocolConfig
        Dim longOperation As ProtocolConfig
        With Parent.Parent.Driver
            shortOperation = .DefaultShortOperation
            ' Applies a floor of 300 ms between requests and a 3000 ms read timeout. For example,
            ' a driver default of 100 ms and 1000 ms becomes 300 ms and 3000 ms, while larger
            ' values are kept.
            If shortOperation.Timeouts.BetweenRequestsMsecs < 300 Then
                shortOperation.Timeouts.BetweenRequestsMsecs = 300
            End If
            If shortOperation.Timeouts.ReadTimeoutMsecs < 3000 Then
                shortOperation.Timeouts.ReadTimeoutMsecs = 3000
            End If
            longOperation = .DefaultLongOperation
        End With

        config.DataloggerSupported = False

        ' One VarAddress is reused for both variables. ID and EnumID are overwritten before each
        ' Add, so each variable is registered under its own enum name and number.
        TheVarAddress.ID = VARS_SM1W.VAR_HIGH_LEVEL.ToString()
        TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_HIGH_LEVEL)
        Dim highLevelVar As Var = _vars.Add(Me, TheVarAddress)
        ' Both variables take the adjusted short-operation timings and are set to read/write value
        ' behaviour.
        highLevelVar.ProtocolConfig.GetValuesFrom(shortOperation)
        DirectCast(highLevelVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_READ_WRITE)

        TheVarAddress.ID = VARS_SM1W.VAR_LOW_LEVEL.ToString()
        TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_LOW_LEVEL)
        Dim lowLevelVar As Var = _vars.Add(Me, TheVarAddress)
        lowLevelVar.ProtocolConfig.GetValuesFrom(shortOperation)
        DirectCast(lowLevelVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_READ_WRITE)
    End Sub

    ''' <summary>
    ''' Only the two level variables are queued, as a TA_READ TaskSM1W at normal priority on the
    ''' parent's driver. Any other ID throws ERR_UNDEFINED_VAR.
    ''' </summary>
    Protected Overrides Function ReadVarElse(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Dim result As TaskAsyncResult
        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL, VARS_SM1W.VAR_LOW_LEVEL
                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, theVar, args)
                result = TaskAdd(task, TASK_PRIORITY.TP_NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_VAR, New String() {"ReadVar undefined Var"})
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Mirrors ReadVarElse with TA_WRITE and the same two accepted variables.
    ''' </summary>
    Protected Overrides Function WriteVarElse(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Dim result As TaskAsyncResult
        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL, VARS_SM1W.VAR_LOW_LEVEL
                task = New TaskSM1W(TASK_ACTION.TA_WRITE, _parent.Parent.Driver, Me, theVar, args)
                result = TaskAdd(task, TASK_PRIORITY.TP_NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_VAR, New String() {"WriteVar - invalid variable"})
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Does the device read for the level variables and stores the byte it gets on the variable.
    ''' </summary>
    Protected Overrides Sub NetRequestGetVarElse(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = DirectCast(args.Command, CALRAVEL.Tasks.TaskCommand)
        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL
                Dim highLevel As Byte = 0
                GetHighLevel(cmd, highLevel)
                SetVarValueByNetRequestEx(cmd.Var, highLevel)
            Case VARS_SM1W.VAR_LOW_LEVEL
                Dim lowLevel As Byte = 0
                GetLowLevel(cmd, lowLevel)
                SetVarValueByNetRequestEx(cmd.Var, lowLevel)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_VAR, New String() {"undefined Var"})
        End Select
    End Sub

    ''' <summary>
    ''' Takes the value to write from cmd.Args(0). CByte throws if that value is outside 0 to 255,
    ''' for example 300. After the write, the same value is stored on the variable without being
    ''' read back.
    ''' </summary>
    Protected Overrides Sub NetRequestSetVarElse(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = DirectCast(args.Command, CALRAVEL.Tasks.TaskCommand)
        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL
                Dim highLevel As Byte = CByte(cmd.Args(0))
                SetHighLevel(cmd, highLevel)
                SetVarValueByNetRequestEx(cmd.Var, highLevel)
            Case VARS_SM1W.VAR_LOW_LEVEL
                Dim lowLevel As Byte = CByte(cmd.Args(0))
                SetLowLevel(cmd, lowLevel)
                SetVarValueByNetRequestEx(cmd.Var, lowLevel)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED_VAR, New String() {"undefined Var"})
        End Select
    End Sub

    ''' <summary>
    ''' Answers property queries only for the two level variables, and returns VarMon as a Short.
    ''' Unknown property names fall through to the base class, while other variables give Nothing.
    ''' Any exception during the lookup also yields Nothing instead of propagating.
    ''' </summary>
    Public Overrides Function GetVarPropElse(ByVal VarName As String, ByVal PropName As String) As Object
        Dim result As Object
        Try
            Dim v As Var = Vars.ItemFromID(VarName)
            Select Case CType(v.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_HIGH_LEVEL, VARS_SM1W.VAR_LOW_LEVEL
                    Select Case PropName
                        Case "VarMon"
                            result = CShort(v.VarMon)
                        Case "Value"
                            result = v.Value
                        Case "PolledValueAcquired"
                            result = v.PolledValueAcquired
                        Case "Interval"
                            result = v.Interval
                        Case "ValueIsValid"
                            result = v.ValueIsValid
                        Case Else
                            result = MyBase.GetVarPropElse(VarName, PropName)
                    End Select
                Case Else
                    result = Nothing
            End Select
        Catch ex As Exception
            result = Nothing
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Starts a read with an empty argument list for the two level variables and returns its async
    ''' result. Other variables give Nothing. Unlike GetVarPropElse, this method has no Try, so an
    ''' exception from ItemFromID propagates.
    ''' </summary>
    Public Overrides Function ExecuteVarReadElse(ByVal VarName As String) As TaskAsyncResult
        Dim result As TaskAsyncResult
        Dim v As Var = Vars.ItemFromID(VarName)
        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL, VARS_SM1W.VAR_LOW_LEVEL
                result = v.Read(New ArrayList())
            Case Else
                result = Nothing
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Wraps the single value in a one-element list before calling Write. Other variables give
    ''' Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWriteElse(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim result As TaskAsyncResult
        Dim v As Var = Vars.ItemFromID(VarName)
        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_HIGH_LEVEL, VARS_SM1W.VAR_LOW_LEVEL
                Dim values As New ArrayList()
                values.Add(Value)
                result = v.Write(values)
            Case Else
                result = Nothing
        End Select
        Return result
    End Function

End Class
