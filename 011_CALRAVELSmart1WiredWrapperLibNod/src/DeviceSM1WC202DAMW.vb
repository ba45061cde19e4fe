' Drives one field-device model over a driver port by turning reads and writes of its variables
' into queued tasks, and those tasks into one-command driver requests. ReadVar and WriteVar check
' the variable id and queue a TaskSM1W at normal priority. NetRequest later receives the task's
' command, dispatches on action and variable id, and calls a Read or Write helper that fills or
' rebuilds the command and sends it; the result is stored with SetVarValueByNetRequestEx. Init
' must set the port defaults before InitBase. CreateVars builds the variable set, with a smaller
' simulated set when the port is simulating, and setup and realtime structures cross GetVarProp
' and ExecuteVarWrite as byte arrays through BinSerializeEx.
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports System.Collections.Concurrent
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports ZabutLegacy
Imports ZabutLegacy.Calcara
Imports TaskCommand = CALRAVEL.Tasks.TaskCommand
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Simulate.Vars
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Nodes
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks


Public Class DeviceSM1WC202DAMW
    Inherits DeviceSM1WC825

#Region " Public Methods "

    ''' <summary>
    ''' Answers log queries by exact name: the fixed model string for "DeviceModel", the base class
    ''' Address for "AddressDriver", and Nothing for any other name.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            Case "DeviceModel" : Return "SM1WC202DAMW"
            Case "AddressDriver" : Return MyBase.Address
            Case Else : Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Sets the model identity and serial defaults first, because the port settings must already be
    ''' on the address when InitBase receives it; the display name is set only after base
    ''' initialisation.
    ''' </summary>
    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)

        'setup parameters
        _deviceType = DEVICE_TYPE.FIELD_DEVICE
        _deviceModel = DEVICE_MODEL_SM1W.DM_C202DAMW.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C202DAMW
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        'di DEFAULT settings per collegamento a driver
        Dim netCfg As NetConfig = TheVarAddress.NetConfig
        With netCfg
            ' COM and infrared ports get 4800 baud and an Ethernet client port gets 9600, both
            ' with 8 data bits, no parity and one stop bit; any other port type keeps whatever
            ' Settings it already carried.
            If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TYPE_COM Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TYPE_IR Then
                .Port.Settings = New Castiddana.COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
            ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TYPE_ETHERNET_CLIENT Then
                .Port.Settings = New Castiddana.COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
            Else
                'unmanaged
            End If
        End With
        ' Stores the edited NetConfig back on the address so InitBase is handed the model defaults
        ' set above.
        TheVarAddress.NetConfig = netCfg
        '---------------------------------------------------------------

        MyBase.InitBase(TheParent, TheVarAddress)

        'di default
        Name = "Smart1 Wired C202-DAMW" & TheVarAddress.FullFriendlyAddress

    End Sub

#Region " Read / Write Var rinviati a Task "
    ''' <summary>
    ''' Accepts a read only for the listed ids and queues it as a GET task on the grandparent's
    ''' driver; the returned TaskAsyncResult lets the caller wait for NetRequest to complete it.
    ''' </summary>
    Protected Overrides Function ReadVar(var As Var, args As ArrayList) As TaskAsyncResult
        Dim t As TaskSM1W

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
                 VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, _
                 VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS, _
                 VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS

                t = New TaskSM1W(TASK_ACTION.ACTION_NETREQUEST_GET, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(t, TASK_PRIORITY.PRIORITY_NORMAL)

            ' VAR_CALIBRATION_PARAMS, VAR_OUT_PARAMS and any other id end up here, so those
            ' variables cannot be read through a task.
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_INVALID_VAR_ADDRESS, "ReadVar undefined Var")

        End Select

    End Function

    ''' <summary>
    ''' Same queuing pattern as ReadVar but with a SET action; firmware, realtime and analog input
    ''' are absent from the list, so writing them throws.
    ''' </summary>
    Protected Overrides Function WriteVar(var As Var, args As ArrayList) As TaskAsyncResult
        Dim t As TaskSM1W

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, _
            VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS, _
            VARS_SM1W.VAR_OUT_PARAMS
                t = New TaskSM1W(TASK_ACTION.ACTION_NETREQUEST_SET, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(t, TASK_PRIORITY.PRIORITY_NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_INVALID_VAR_ADDRESS, "WriteVar - invalid variable")
        End Select

    End Function

    ''' <summary>
    ''' Empty override: a change to a variable's value sends nothing to the device, and device
    ''' writes go through WriteVar instead.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)
    End Sub
#End Region

    ''' <summary>
    ''' Runs when the driver executes a queued task: the outer Select picks read or write by action
    ''' (polling reads are treated like plain reads), the inner Select picks the helper by variable
    ''' id, and each branch stores the helper's result on the variable.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim Task As TaskCommand = args.Command

        Select Case Task.Action
            Case TASK_ACTION.ACTION_NETREQUEST_GET, TASK_ACTION.ACTION_NETREQUEST_GET_POLLING
                Select Case Task.Var.Address.EnumID

                    ' VAR_MODEL is handled here although ReadVar does not list it, so this branch
                    ' is reached only by a command built elsewhere.
                    Case VARS_SM1W.VAR_MODEL
                        Dim rtnMod As String = String.Empty
                        ReadModel(Task, rtnMod)
                        SetVarValueByNetRequestEx(Task.Var, rtnMod)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim rtnVer As String = String.Empty
                        ReadFirmware(Task, rtnVer)
                        SetVarValueByNetRequestEx(Task.Var, rtnVer)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim rtnSN As String = String.Empty
                        ReadSerialNumber(Task, rtnSN)
                        SetVarValueByNetRequestEx(Task.Var, rtnSN)

                    ' One realtime read serves both ids: a request for either one refreshes
                    ' VAR_REALTIME_PARAMS with the whole structure and VAR_ANALOG_INPUT with its
                    ' Temperature.
                    Case VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT
                        ' While simulating, the branch returns before any device traffic and
                        ' leaves both values untouched.
                        If Task.Var.Address.NetConfig.Simulating Then Exit Sub
                        ' Reuses the variable's current RealTime object when it holds one, so
                        ' ReadRealTime fills an existing instance; a new one is created only when
                        ' the value is empty or of another type.
                        Dim rtnRealTime As RealTime = TryCast(Task.Var.Value, RealTime)
                        If rtnRealTime Is Nothing Then rtnRealTime = New RealTime
                        ReadRealTime(Task, rtnRealTime)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, rtnRealTime)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ANALOG_INPUT, rtnRealTime.Temperature)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If Task.Var.Address.NetConfig.Simulating Then Exit Sub
                        Dim rtnSetup As SetupParams = TryCast(Task.Var.Value, SetupParams)
                        If rtnSetup Is Nothing Then rtnSetup = New SetupParams
                        ReadSetup(Task, rtnSetup)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, rtnSetup)
                    Case VARS_SM1W.VAR_RF_CHANNEL
                        Dim rtnrfchannel As Integer = 0
                        Readrfchannel(Task, rtnrfchannel)
                        SetVarValueByNetRequestEx(Task.Var, rtnrfchannel)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim rtnAddr As Integer = 0
                        ReadAddress(Task, rtnAddr)
                        SetVarValueByNetRequestEx(Task.Var, rtnAddr)
                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim rtnschannel As Integer = 0
                        ReadSchannel(Task, rtnschannel)
                        SetVarValueByNetRequestEx(Task.Var, rtnschannel)
                    Case VARS_SM1W.VAR_CHANNELS
                        Dim rtnchannel As Integer = 0
                        Readchannel(Task, rtnchannel)
                        SetVarValueByNetRequestEx(Task.Var, rtnchannel)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_INVALID_VAR_ADDRESS, "undefined Var")

                End Select

            ' For writes, the new value is taken from Task.Args(0) before the helper is called,
            ' because the Write helpers below clear cmd.Args to build their frame and the value
            ' would otherwise be lost.
            Case TASK_ACTION.ACTION_NETREQUEST_SET
                Select Case Task.Var.Address.EnumID

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        If Task.Var.Address.NetConfig.Simulating Then Exit Sub

                        Dim sn As String = Task.Args(0).ToString
                        WriteSerialNumber(Task, sn)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If Task.Var.Address.NetConfig.Simulating Then Exit Sub
                        ' TryCast yields Nothing when Args(0) is not a SetupParams, and that
                        ' Nothing is passed to WriteSetup and stored as the value.
                        Dim tmpParams As SetupParams = TryCast(Task.Args(0), SetupParams)
                        WriteSetup(Task, tmpParams)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, tmpParams)

                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        WriteCalibration(Task)

                    Case VARS_SM1W.VAR_RF_CHANNEL
                        ' CInt accepts any numeric or numeric string argument; a value outside 0
                        ' to 255 later fails when the helper converts it to the single payload
                        ' byte.
                        Dim wval As Integer = CInt(Task.Args(0))
                        Writerfchannel(Task, wval)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RF_CHANNEL, wval)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim val As Integer = CInt(Task.Args(0))
                        WriteAddress(Task, val)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, val)
                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim val As Integer = CInt(Task.Args(0))
                        WriteSchannel(Task, val)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SCHANNEL, val)
                    Case VARS_SM1W.VAR_CHANNELS
                        Dim val As Integer = CInt(Task.Args(0))
                        Writechannel(Task, val)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CHANNELS, val)
                    ' The caller's integer is recorded as the variable's value, although WriteCorr
                    ' does not put it into the frame.
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim val As Integer = CInt(Task.Args(0))
                        WriteCorr(Task, val)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, val)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_INVALID_VAR_ADDRESS, "Net Request undefined Var")

                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_DEVICE_INVALID_VAR_ADDRESS, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Issues the read command for the RF channel and takes only the first byte of the reply in
    ''' RtnArgs(0), so the result is always 0 to 255 and any further reply bytes are ignored.
    ''' </summary>
    Protected Sub Readrfchannel(cmd As TaskCommand, ByRef rfchannel As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_RF_CHANNEL, cmd)
        Dim rtnval() As Byte = cmd.RtnArgs(0)
        rfchannel = rtnval(0)

    End Sub

    ''' <summary>
    ''' Rebuilds the command in place: Args becomes exactly two items, the write command for this
    ''' variable followed by a one-byte payload, and the same command is then sent through
    ''' DriverRequest.
    ''' </summary>
    Protected Sub Writerfchannel(cmd As TaskCommand, rfchannel As Integer)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim arg(0) As Byte
        ' Assigning an Integer to a Byte is a checked conversion in VB, so a channel below 0 or
        ' above 255 throws OverflowException here, before anything is sent, unless integer
        ' overflow checks are turned off for the project.
        arg(0) = rfchannel
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_RF_CHANNEL))
                .Add(arg)
            End With
            .DriverRequest(e)
        End With

    End Sub
    ''' <summary>
    ''' Same single-byte read pattern as Readrfchannel, for the device address.
    ''' </summary>
    Protected Sub ReadAddress(cmd As TaskCommand, ByRef Address As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        Dim rtnval() As Byte = cmd.RtnArgs(0)
        Address = rtnval(0)

    End Sub

    ''' <summary>
    ''' Same two-item frame as Writerfchannel; the address must fit in one byte.
    ''' </summary>
    Protected Sub WriteAddress(cmd As TaskCommand, Address As Integer)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim arg(0) As Byte
        arg(0) = Address
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
                .Add(arg)
            End With
            .DriverRequest(e)
        End With

    End Sub
    ''' <summary>
    ''' The raw byte is not the channel number; it is converted to one, and values that are not
    ''' multiples of 16 land on the nearest channel.
    ''' </summary>
    Protected Sub ReadSchannel(cmd As TaskCommand, ByRef Schannel As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)
        Dim rtnval() As Byte = cmd.RtnArgs(0)
        Schannel = rtnval(0)
        ' The raw byte is divided with "/", which is floating-point in VB, and CInt rounds halves
        ' to even. For example, 48 gives 3 + 11 = 14, and 40 gives 2.5 + 11 = 13.5, which rounds
        ' to 14. WriteSchannel applies the inverse conversion before sending the single byte.
        Schannel = CInt((Schannel / 16) + 11)
    End Sub

    Protected Sub WriteSchannel(cmd As TaskCommand, Schannel As Integer)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim arg(0) As Byte
        ' Inverse of the read mapping: channel 14 gives (14 - 11) * 16 = 48. Only channels 11 to
        ' 26 fit in the byte (26 gives 240, 27 gives 256), and anything outside that range
        ' overflows the Byte conversion.
        arg(0) = (Schannel - 11) * 16
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_SCHANNEL))
                .Add(arg)
            End With
            .DriverRequest(e)
        End With

    End Sub

    ''' <summary>
    ''' Same single-byte read pattern, for VAR_CHANNELS, with no scaling.
    ''' </summary>
    Protected Sub Readchannel(cmd As TaskCommand, ByRef channelS As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_CHANNELS, cmd)
        Dim rtnval() As Byte = cmd.RtnArgs(0)
        channelS = rtnval(0)

    End Sub

    ''' <summary>
    ''' Same two-item frame, sending the channel count as one unscaled byte.
    ''' </summary>
    Protected Sub Writechannel(cmd As TaskCommand, channelS As Integer)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim arg(0) As Byte
        arg(0) = channelS
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_CHANNELS))
                .Add(arg)
            End With
            .DriverRequest(e)
        End With

    End Sub
    ''' <summary>
    ''' Sends the VAR_OUT_PARAMS write command with a constant payload byte; Addr does not appear in
    ''' the frame, so every value given produces the same request.
    ''' </summary>
    Protected Sub WriteCorr(cmd As TaskCommand, Addr As Integer)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim arg(0) As Byte
        arg(0) = &HFE
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
                .Add(arg)
            End With
            .DriverRequest(e)
        End With

    End Sub

    ''' <summary>
    ''' Reports a variable property by name for the listed ids only; RF channel, channels,
    ''' calibration and out params return Nothing, as do unknown property names.
    ''' </summary>
    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Try
            Dim var As Var = Vars.ItemFromID(VarName)

            Select Case var.Address.EnumID
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
                        VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, _
                        VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, _
                        VARS_SM1W.VAR_SCHANNEL


                    Select Case PropName
                        Case "VarMon" : Return CShort(var.VarMon)
                        Case "Value"
                            ' Setup and realtime values are structures, so they are returned as a
                            ' byte array from BinSerializeEx; ExecuteVarWrite accepts setup in the
                            ' same byte form.
                            If var.Address.EnumID = VARS_SM1W.VAR_SETUP_PARAMS Or var.Address.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS Then
                                Return BinSerializeEx.ObjectToBytes(var.Value)
                            Else
                                Return var.Value
                            End If
                        Case "PolledValueAcquired" : Return var.PolledValueAcquired
                        Case "Interval" : Return var.Interval
                        Case "ValueIsValid" : Return var.ValueIsValid
                        Case Else : Return Nothing
                    End Select

                Case Else : Return Nothing

            End Select

        Catch ex As Exception
            ' Any exception raised in the lookup or in property access is swallowed and reported
            ' as Nothing, so callers cannot tell a failure from an absent property.
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' Empty override: property writes from outside are ignored for this model.
    ''' </summary>
    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)

    End Sub
    ''' <summary>
    ''' Starts a read for the listed ids with an empty argument list and returns the task result;
    ''' other ids return Nothing. The lookup is not inside a Try, so unlike GetVarProp its
    ''' exceptions reach the caller.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(VarName As String) As TaskAsyncResult
        Dim var As Var = Vars.ItemFromID(VarName)

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION,
                 VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS,
                 VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS,
                 VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS
                Return var.Read(New ArrayList)
            Case Else
                Return Nothing

        End Select

    End Function

    ''' <summary>
    ''' Starts a write for the listed ids, wrapping the value as the single argument that NetRequest
    ''' later takes from Args(0); other ids return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As TaskAsyncResult
        Dim var As Var = Vars.ItemFromID(VarName)

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS,
            VARS_SM1W.VAR_RF_CHANNEL, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_CHANNELS,
            VARS_SM1W.VAR_OUT_PARAMS
                Dim args As New ArrayList
                ' Calibration and setup values must arrive as a byte array and are deserialized
                ' back into objects; CType throws InvalidCastException for any other type. Other
                ' values are passed through unchanged.
                If var.Address.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS Or var.Address.EnumID = VARS_SM1W.VAR_SETUP_PARAMS Then
                    args.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    args.Add(Value)
                End If
                Return var.Write(args)
            Case Else
                Return Nothing

        End Select

    End Function
    ''' <summary>
    ''' Each access calls LoadWindow for the named UI library and form and initialises the result
    ''' with this device before returning it.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance As iDeviceWindow
        Get
            Dim w As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC202W")
            w.Init("", Me, Me)

            Return w
        End Get
    End Property
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Builds the variable collection from a single address object whose ID and EnumID are
    ''' overwritten before each Add; every variable copies its protocol timing from the driver's
    ''' default short operation.
    ''' </summary>
    Protected Overrides Sub CreateVars(TheVarAddress As VarAddress)
        Dim cfg As New VarConfig
        Dim shortOp As ProtocolConfig
        Dim longOp As ProtocolConfig
        With Parent.Parent.Driver
            shortOp = .DefaultShortOperation
            longOp = .DefaultLongOperation
        End With
        Dim netCfg As NetConfig = TheVarAddress.NetConfig
        With netCfg
            ' DTR and RTS are enabled on the port and the settings are written back to the address
            ' before any variable is created from it.
            .Port.DTREnabled = True
            .Port.RTSEnabled = True
        End With
        TheVarAddress.NetConfig = netCfg
        Dim v As Var
        ' The real-device set covers every id the read and write dispatch handles except
        ' VAR_MODEL.
        If Not TheVarAddress.NetConfig.Simulating Then
            cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = cfg

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(shortOp)

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            ' The serial number is marked not changeable and not settable, while still being
            ' written through the SET task path.
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)

            TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(shortOp)

            TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(shortOp)

            TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            ' Setup parameters are also excluded from polling, so they are refreshed only by
            ' explicit reads.
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_POLLABLE Or VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            ' Calibration is excluded from polling and setting but, unlike the other variables,
            ' stays changeable.
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_POLLABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)

            TheVarAddress.ID = VARS_SM1W.VAR_RF_CHANNEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RF_CHANNEL
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
            TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
            TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
            TheVarAddress.ID = VARS_SM1W.VAR_CHANNELS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CHANNELS
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
            v = _vars.Add(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(shortOp)
            CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
        Else
            ' The simulated branch creates SimVarAnalog objects and adds them directly, for serial
            ' number, firmware, pressure and calibration only.
            cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = cfg
            Dim s As SimVarAnalog
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            s = New SimVarAnalog(Me, TheVarAddress)
            s.ProtocolConfig.GetValuesFrom(shortOp)
            _vars.Add(s)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            s = New SimVarAnalog(Me, TheVarAddress)
            s.ProtocolConfig.GetValuesFrom(shortOp)
            _vars.Add(s)

            ' VAR_PRESSURE exists only in the simulated set; NetRequest has no branch for it, so a
            ' task for it would throw.
            TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
            s = New SimVarAnalog(Me, TheVarAddress)
            s.ProtocolConfig.GetValuesFrom(shortOp)
            _vars.Add(s)


            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            s = New SimVarAnalog(Me, TheVarAddress)
            s.ProtocolConfig.GetValuesFrom(shortOp)
            _vars.Add(s)
            ' The behaviour flags are set after the variable has already been added to the
            ' collection, on the same object that was added.
            CType(s, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.NOT_CHANGEABLE Or VAR_VALUE_BEHAVIOUR.NOT_SETTABLE)
        End If
    End Sub

#End Region

End Class
