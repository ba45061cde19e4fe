' Drives a Smart1 Wired field device with seven digital inputs by declaring its variables, queuing
' read tasks for them and answering those tasks when they run. ReadVar turns a request for a known
' var into a TaskSM1W on the base task queue. When the task runs, NetRequest reads the device and
' stores results through SetVarValueByNetRequestEx. A request for any one of the eight input vars
' triggers a single ReadInputsStatus call that refreshes the input byte and all seven bit vars,
' which is why ReadTasksAreLinked groups them. Init fixes the device identity and serial settings
' before InitBase, and the remaining overrides return Nothing or do nothing.
Imports CALRAVEL.Exceptions
Imports ZabutLegacy

Public Class DeviceSM1WDigital7Input
    Inherits DeviceSM1W

    ''' <summary>
    ''' Two tasks are linked only when both are READ or WRITE and either target the same var or both
    ''' target input vars. The input range is every enum value from VAR_INPUTBYTE to VAR_INPUTBIT_7
    ''' inclusive, so a bit-3 read and an input-byte read link, since one device read answers both.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.WRITE
                Select Case task2.Command.Action
                    Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.WRITE
                        Dim var1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim var2 As VARS_SM1W = task2.Command.Var.Address.EnumID
                        If var1 = var2 Then
                            Return True
                        ElseIf var1 >= VARS_SM1W.VAR_INPUTBYTE AndAlso var1 <= VARS_SM1W.VAR_INPUTBIT_7 AndAlso var2 >= VARS_SM1W.VAR_INPUTBYTE AndAlso var2 <= VARS_SM1W.VAR_INPUTBIT_7 Then
                            Return True
                        End If
                End Select
        End Select
        ' Any other action, or a var pair outside both rules, is unlinked.
        Return False
    End Function

    ''' <summary>
    ''' Only the serial number, the firmware version and the eight input vars can be read. Each
    ''' request queues a READ task at NORMAL priority and returns the base's async result; any other
    ''' var throws before anything is queued.
    ''' </summary>
    Protected Overrides Function ReadVar(var As CALRAVEL.Vars.Var, args As ArrayList) As Calcara.TaskAsyncResult
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER _
                    , VARS_SM1W.VAR_INPUTBYTE _
                    , VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, VARS_SM1W.VAR_INPUTBIT_3, VARS_SM1W.VAR_INPUTBIT_4 _
                    , VARS_SM1W.VAR_INPUTBIT_5, VARS_SM1W.VAR_INPUTBIT_6, VARS_SM1W.VAR_INPUTBIT_7
                Dim Task = New WrapperLib.Tasks.TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return MyBase.TaskAdd(Task, Calcara.TASK_PRIORITY.NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' No write task is queued, so callers receive Nothing rather than an async result.
    ''' </summary>
    Protected Overrides Function WriteVar(var As CALRAVEL.Vars.Var, args As ArrayList) As Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Protected Overrides Sub VarIsChanged(var As CALRAVEL.Vars.Var, reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs the device I/O for a queued task. A WRITE command is handled exactly like a READ, so it
    ''' reads the device and never sends a value to it.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As Calcara.TaskCommandEventArgs)
        Dim pCMD As CALRAVEL.Tasks.TaskCommand = args.Command

        Select Case pCMD.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ, CALRAVEL.Tasks.TASK_ACTION.WRITE
                Select Case pCMD.Var.Address.EnumID
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        ' str starts empty and is handed to ReadFirmware; whatever it holds
                        ' afterward becomes the var's value.
                        Dim str As String = String.Empty
                        Me.ReadFirmware(pCMD, str)
                        Me.SetVarValueByNetRequestEx(pCMD.Var, str)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim str As String = String.Empty
                        Me.ReadSerialNumber(pCMD, str)
                        Me.SetVarValueByNetRequestEx(pCMD.Var, str)
                    Case VARS_SM1W.VAR_INPUTBYTE,
                    VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, VARS_SM1W.VAR_INPUTBIT_3, VARS_SM1W.VAR_INPUTBIT_4,
                    VARS_SM1W.VAR_INPUTBIT_5, VARS_SM1W.VAR_INPUTBIT_6, VARS_SM1W.VAR_INPUTBIT_7

                        Dim inputByte As Byte = 0
                        Dim inputs As Boolean() = Nothing
                        ' A single input-byte read updates the byte var and all seven bit vars,
                        ' whichever of the eight input vars was requested.
                        Me.ReadInputsStatus(pCMD, inputByte, inputs)
                        ' These calls pass the enum ID instead of pCMD.Var, so the seven vars
                        ' other than the requested one are updated as well.
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBYTE, inputByte)
                        ' inputs(0) holds bit 0 of the device byte and is stored in
                        ' VAR_INPUTBIT_1, so bit k feeds VAR_INPUTBIT_(k+1).
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_1, inputs(0))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_2, inputs(1))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_3, inputs(2))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_4, inputs(3))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_5, inputs(4))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_6, inputs(5))
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_7, inputs(6))
                    Case Else
                        ' A var outside the handled set or an action other than READ or WRITE
                        ' raises ERR_UNDEFINED, and the task receives no value.
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED, "undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_UNDEFINED, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Always requests VAR_INPUTBYTE from the device, whatever var cmd names. The reply is read
    ''' from the command's first return argument as a byte array, and only its first byte is used.
    ''' </summary>
    Private Sub ReadInputsStatus(cmd As CALRAVEL.Tasks.TaskCommand, ByRef inputByte As Byte, ByRef inputs As Boolean())
        SimpleReadRequest(VARS_SM1W.VAR_INPUTBYTE, cmd)
        ' control result
        Dim dres() As Byte = CType(CType(cmd, Calcara.TaskCommand).RtnArgs(0), Byte())
        ' dres must hold at least one byte, otherwise this index throws.
        inputByte = dres(0)

        ' b(8) allocates nine elements, indices 0 to 8. The loop fills indices 0 to 7, and callers
        ' read only 0 to 6.
        Dim b(8) As Boolean
        For n As Byte = 0 To 7
            ' Bit n is tested with the mask 2^n. For an input byte of 5 (binary 00000101), b(0)
            ' and b(2) are True and the rest are False. For n = 7 the mask is 128.
            b(n) = (dres(0) And CByte(2 ^ n)) > 0
        Next
        inputs = b
    End Sub
    ''' <summary>
    ''' None of the overrides from here to ExecuteVarWrite provides a listener, window, log var, var
    ''' property or direct read/write. Each returns Nothing or has an empty body.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property

    Public Overrides Function GetLogVar(Name As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(Name As String, Value As Object)
    End Sub

    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
    End Sub

    Public Overrides Function ExecuteVarRead(VarName As String) As Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As Calcara.TaskAsyncResult
        Return Nothing
    End Function

    ''' <summary>
    ''' Reuses one TheVarAddress object for every var. ID and EnumID must be set immediately before
    ''' each Add or constructor, because that call receives the address as it stands at that moment.
    ''' </summary>
    Protected Overrides Sub CreateVars(TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim pVarConfig As New CALRAVEL.Vars.VarConfig
        With Parent.Parent.Driver
            Dim P As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultShortOperation
            Dim pLong As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultLongOperation

            ' Real hardware gets ten vars: serial number, firmware version, input byte and seven
            ' input bits. Each copies the driver's DefaultShortOperation protocol settings.
            ' Datalogging is disabled for all of them through the shared pVarConfig.
            If Not TheVarAddress.NetConfig.Simulating Then
                pVarConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = pVarConfig
                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBYTE.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBYTE
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                ' dig inputs
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_1.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_1
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_2.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_2
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_3.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_3
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_4.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_4
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_5.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_5
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_6.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_6
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_7.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_7
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(P)

            Else
                pVarConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = pVarConfig
                ' analog 
                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                Dim pAnalogVar As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                pAnalogVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pAnalogVar)
                'DIG INPUT   
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBYTE.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBYTE
                Dim pDigVar As New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_1.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_1
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_2.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_2
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_3.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_3
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_4.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_4
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_5.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_5
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_6.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_6
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)
                TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_7.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_7
                pDigVar = New CALRAVEL.Simulate.Vars.SimVarDigital(Me, TheVarAddress)
                pDigVar.ProtocolConfig.GetValuesFrom(P)
                _vars.Add(pDigVar)

            End If
        End With
    End Sub

    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As CALRAVEL.Vars.VarAddress)
        ' Sets the type, model and origin fields before InitBase, so the base initialisation sees
        ' this device's identity.
        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DEV_SMART1_WIRED
        _deviceModel = DEVICE_MODEL_SM1W.DM_DIGITAL_7_IN.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_DIGITAL_7_IN
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim addressNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        With addressNetConfig
            ' Forces the port to 9600 baud, 8 data bits, no parity and one stop bit on a COMM
            ' port. Any settings already in the address are overwritten.
            .Port.Settings = New Castiddana.COMMSettings(9600, _
                                                          8, _
                                                          System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
            .Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.CPT_COMM
            ' The modified NetConfig is assigned back to the address before InitBase uses it.
            TheVarAddress.NetConfig = addressNetConfig
        End With


        MyBase.InitBase(TheParent, TheVarAddress)
        ' The name is set after InitBase and ends with the address's FullFriendlyAddress.
        Me.Name = "Smart1 Wired Digital 7 Inputs " & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()
    End Sub
End Class
