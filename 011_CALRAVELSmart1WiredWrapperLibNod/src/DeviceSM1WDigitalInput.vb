' Defines two Smart1 Wired device classes on top of DeviceSM1W: a relay device and a device whose
' model is not known. In each class, Init sets the device identity and the serial port settings,
' then calls InitBase. CreateVars builds the variable set, with real or simulated vars. ReadVar
' and WriteVar turn a var access into a TaskSM1W queued at normal priority. NetRequest carries out
' a task's command, through the base read helpers or a relay write frame, and stores the outcome
' with SetVarValueByNetRequestEx. ReadTasksAreLinked reports which pending reads a single device
' request serves.
Imports System.IO.Ports
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Alarms
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Tasks
Imports System.ComponentModel
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports System.Threading
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Castiddana.Input
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Simulate.Vars
Imports ZabutLegacy.Castiddana

''' <summary>
''' Relay device with two relays. Both relay states come back from one read, and each relay can be
''' switched with an optional monostable flag and time. Its logger and property hooks are stubs that
''' return Nothing or do nothing.
''' </summary>
Public Class DeviceSM1WRele
    Inherits DeviceSM1W


#Region " Properties "

#End Region

#Region " Variables "

#End Region

#Region " Constructors & Destructor "

#End Region

#Region " Methods "

#Region " Abstract methods from DeviceSM1W "

#Region " Task and Read & Write Var "

    ''' <summary>
    ''' Two reads are linked when they target the same var, or when both target relay vars. Reading
    ''' either relay fills both, so a pending read of VAR_RELE_1 and one of VAR_RELE_2 can share one
    ''' device request. Any pair that is not Read/VarRead on both sides returns False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action

            Case TASK_ACTION.Read, TASK_ACTION.VarRead

                Select Case task2.Command.Action

                    Case TASK_ACTION.Read, TASK_ACTION.VarRead

                        ' The EnumID is converted to the VARS_SM1W enum so it can be compared with
                        ' the relay members.
                        Dim TaskVar As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim OtherTaskVar As VARS_SM1W = task2.Command.Var.Address.EnumID

                        If TaskVar = OtherTaskVar Then
                            Return True
                        End If

                        'Legge lo stato del relè
                        If TaskVar = VARS_SM1W.VAR_RELE_1 OrElse TaskVar = VARS_SM1W.VAR_RELE_2 Then
                            If OtherTaskVar = VARS_SM1W.VAR_RELE_1 OrElse OtherTaskVar = VARS_SM1W.VAR_RELE_2 Then
                                Return True
                            End If
                        End If

                End Select

        End Select

        Return False
    End Function

    ''' <summary>
    ''' Only serial number, firmware version and the two relay states are readable. Any other ID,
    ''' including the monostable vars built in CreateVars, raises a CALRAVELException instead of
    ''' queuing a task.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Select Case var.Address.EnumID

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2

                ' The driver comes from the parent's parent, and the caller's args are passed on
                ' unchanged in the task.
                task = New TaskSM1W(TASK_ACTION.Read, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, TASK_PRIORITY.Normal)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"ReadVar undefined Var"})

        End Select
    End Function

    ''' <summary>
    ''' Only the two relay vars accept writes. NetRequest expects the args to hold status,
    ''' monostable flag and monostable time at indexes 0, 1 and 2.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Select Case var.Address.EnumID

            Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2

                task = New TaskSM1W(TASK_ACTION.Write, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, TASK_PRIORITY.Normal)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"WriteVar - invalid variable"})

        End Select
    End Function

    ''' <summary>
    ''' No action on var changes for this device.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Dispatches the command of a queued task by action and var ID. Reads store the value that
    ''' comes back, and writes store the requested status after the frame is sent. Unknown actions
    ''' or vars raise a CALRAVELException.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim Cmd As CALRAVEL.Tasks.TaskCommand = args.Command
        Dim RtnReleStatus As Boolean
        Dim rtnReleMono As Boolean


        Select Case Cmd.Action

            Case TASK_ACTION.Read, TASK_ACTION.VarRead
                Select Case Cmd.Var.Address.EnumID

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        ' The local starts empty and is filled by ReadFirmware through its ByRef
                        ' parameter.
                        Dim RtnFirmware As String = String.Empty
                        ReadFirmware(Cmd, RtnFirmware)
                        SetVarValueByNetRequestEx(Cmd.Var, RtnFirmware)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim RtnSerial As String = String.Empty
                        ReadSerialNumber(Cmd, RtnSerial)
                        SetVarValueByNetRequestEx(Cmd.Var, RtnSerial)

                    ' A read of either relay updates both relay vars, which matches the linking
                    ' rule in ReadTasksAreLinked.
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                        ReadReleStatus(Cmd, RtnReleStatus, rtnReleMono)
                        ' The first returned flag goes to VAR_RELE_1 and the second to VAR_RELE_2,
                        ' whichever relay the command was for.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_1, RtnReleStatus)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_2, rtnReleMono)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"Net Request undefined Var"})

                End Select

            Case TASK_ACTION.Write
                Select Case Cmd.Var.Address.EnumID

                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                        ' Args layout for a write: index 0 is the new state, index 1 the
                        ' monostable flag and index 2 the monostable time as a byte. Fewer than
                        ' three items fails here, before anything is sent.
                        Dim status As Boolean = CBool(Cmd.Args.Item(0))
                        ' The relay index sent to the device is 0 for VAR_RELE_1 and 1 for
                        ' VAR_RELE_2. For example, writing True to VAR_RELE_2 with args (True,
                        ' False, 5) calls WriteReleStatus(cmd, 1, True, False, 5).
                        WriteReleStatus(Cmd, If(Cmd.Var.Address.EnumID = VARS_SM1W.VAR_RELE_1, CByte(0), CByte(1)), status, CBool(Cmd.Args.Item(1)), CByte(Cmd.Args.Item(2)))
                        ' The var takes the requested status once the write request has run. The
                        ' status is not read back from the device.
                        SetVarValueByNetRequestEx(Cmd.Var, status)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"Net Request undefined Var"})

                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"undefined Action"})

        End Select

    End Sub

    ''' <summary>
    ''' Issues one read request keyed on VAR_RELE_1, whichever relay was asked for. It then decodes
    ''' the first two bytes of the returned array: any nonzero byte means that relay is on.
    ''' </summary>
    Private Sub ReadReleStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef rtnRele1Status As Boolean, ByRef rtnRele2Status As Boolean)

        SimpleReadRequest(VARS_SM1W.VAR_RELE_1, cmd)
        'Legge lo stato anche del relè 2
        Dim returnByteArray As Byte() = cmd.RtnArgs(0)
        ' For example, a reply of {1, 0} gives relay 1 on and relay 2 off.
        rtnRele1Status = returnByteArray(0) <> 0
        rtnRele2Status = returnByteArray(1) <> 0


    End Sub

    ''' <summary>
    ''' Builds the four-byte payload for a relay write. It replaces the command's args with the
    ''' write command for the chosen relay followed by that payload, applies the relay var's
    ''' protocol config, and hands the command to the driver.
    ''' </summary>
    Private Sub WriteReleStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal ReleNum As Byte, ByVal status As Boolean, ByVal monoStable As Boolean, ByVal monoStableTime As Byte)

        Dim taskCmdEventArgs As New TaskCommandEventArgs(cmd)
        ' Upper bound 3, so four bytes: state, monostable flag, relay index, monostable time.
        Dim dataArray(3) As Byte
        Dim Rele As VARS_SM1W

        ' alimenta Dati con lo status della Rele
        ' l'indice 0 del buffer da spedire
        ' è gestito in automatico dal
        ' metodo WriteTx della porta COM

        If ReleNum = 0 Then
            Rele = VARS_SM1W.VAR_RELE_1
        Else
            Rele = VARS_SM1W.VAR_RELE_2
        End If
        ' CByte of a Boolean yields 255 for True and 0 for False. So status True, monostable
        ' False, relay 1, time 5 gives {255, 0, 1, 5}.
        dataArray(0) = CByte(status)
        dataArray(1) = CByte(monoStable)
        dataArray(2) = ReleNum
        dataArray(3) = monoStableTime

        With cmd
            With .Args
                ' The caller's args (status, flag, time) have already been read by NetRequest, so
                ' they can be replaced by the driver request layout.
                .Clear()
                .Add(WriteCommands(Rele))
                .Add(dataArray)
            End With
            ' The timing/protocol settings come from the relay var itself, looked up by its enum
            ' value, not from the var the command was created for.
            .ProtocolConfig = _vars.ItemFromID(CInt(Rele)).ProtocolConfig
            .DriverRequest(taskCmdEventArgs)
        End With


    End Sub

#End Region
#End Region

#Region " Logger Methods "
    ''' <summary>
    ''' No client listener and no device window for the relay device; both return Nothing.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The logger accessors and var property hooks below are empty for this class: getters and
    ''' Execute calls return Nothing, setters do nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub

    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub

    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Return Nothing
    End Function

    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates eight vars: serial number, firmware version, and for each relay its state,
    ''' monostable flag and monostable time. All take the driver's default short-operation protocol
    ''' config. The same address object is reused, with its ID and EnumID set before each var is
    ''' created. Datalogging is switched off for every var.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim VarCfg As New VarConfig
        Dim NewVar As Var
        Dim VarsDriver As Driver = Parent.Parent.Driver
        Dim DriverDefaultShortOperationConfig As ProtocolConfig = VarsDriver.DefaultShortOperation
        Dim DriverDefaultLongOperationConfig As ProtocolConfig = VarsDriver.DefaultLongOperation

        ' The real branch lets _vars.Add build the var objects. The simulated branch creates
        ' SimVarAnalog or SimVarDigital objects directly and then adds them.
        If Not TheVarAddress.NetConfig.Simulating Then

            VarCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = VarCfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            ' Relay state vars wait for the value returned by the driver and raise a changed event
            ' even when the value is unchanged. This ensures a relay write or read always notifies
            ' listeners.
            DirectCast(NewVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.WaitForDriverValue Or _
                                                        VAR_VALUE_BEHAVIOUR.ForceSameValueChangedEvent)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1_MONOSTABLE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1_MONOSTABLE
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1_MONOSTABLE_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1_MONOSTABLE_TIME
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            DirectCast(NewVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.WaitForDriverValue Or _
                                                        VAR_VALUE_BEHAVIOUR.ForceSameValueChangedEvent)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2_MONOSTABLE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2_MONOSTABLE
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2_MONOSTABLE_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2_MONOSTABLE_TIME
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

        Else

            VarCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = VarCfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            ' Serial number and firmware use the analog simulated var type.
            Dim VarSimSN As New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1
            ' Relay states are simulated as digital vars and get the same wait-for-driver and
            ' forced-event behaviour as in the real branch.
            Dim varSim As New SimVarDigital(Me, TheVarAddress)
            varSim.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(varSim)
            DirectCast(varSim, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.WaitForDriverValue Or _
                                                        VAR_VALUE_BEHAVIOUR.ForceSameValueChangedEvent)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1_MONOSTABLE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1_MONOSTABLE
            ' In simulation, relay 1's monostable flag is digital, but relay 2's flag is analog.
            varSim = New SimVarDigital(Me, TheVarAddress)
            varSim.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(varSim)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1_MONOSTABLE_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1_MONOSTABLE_TIME
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2
            varSim = New SimVarDigital(Me, TheVarAddress)
            varSim.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(varSim)
            DirectCast(varSim, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.WaitForDriverValue Or _
                                                        VAR_VALUE_BEHAVIOUR.ForceSameValueChangedEvent)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2_MONOSTABLE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2_MONOSTABLE
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2_MONOSTABLE_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2_MONOSTABLE_TIME
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Sets the relay identity and forces an RS232 port at 9600 baud, 8 data bits, no parity, one
    ''' stop bit, overriding any configured settings. This is done before InitBase so the base setup
    ''' sees the final port config.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        Dim NewNetConfig As NetConfig

        'Identifica il modello
        _deviceType = DEVICE_TYPE.DT_SM1W
        _deviceModel = DEVICE_MODEL_SM1W.DM_RELE.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_RELE
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        NewNetConfig = TheVarAddress.NetConfig
        ' The COMMSettings object is stored in its string form in the port settings.
        NewNetConfig.Port.Settings = New COMMSettings(9600, 8, Parity.None, StopBits.One).ToString
        NewNetConfig.Port.Type = PORT_TYPE.RS232
        TheVarAddress.NetConfig = NewNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)
        ' The display name is set after InitBase and includes the address's full friendly form.
        Name = "Smart1 Wired Rele " & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>
    ''' No cleanup is done when the device terminates.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class

''' <summary>
''' Device of unknown model that exposes only identification data: serial number, firmware version
''' and model, all read-only. It provides a device window and a small set of logger values.
''' </summary>
Public Class DeviceSM1WUnknown
    Inherits DeviceSM1W


    ''' <summary>
    ''' Two reads are linked only when they target the same var ID. There is no grouping across
    ''' different vars here.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action

            Case TASK_ACTION.Read, TASK_ACTION.VarRead

                Select Case task2.Command.Action

                    Case TASK_ACTION.Read, TASK_ACTION.VarRead

                        ' TaskVar is an Integer while OtherTaskVar is the enum, so the comparison
                        ' works on their numeric values.
                        Dim TaskVar As Integer = task1.Command.Var.Address.EnumID
                        Dim OtherTaskVar As VARS_SM1W = task2.Command.Var.Address.EnumID

                        If TaskVar = OtherTaskVar Then
                            Return True
                        End If

                End Select

        End Select

        Return False

    End Function

    ''' <summary>
    ''' Serial number, firmware version and model are readable. Any other ID raises a
    ''' CALRAVELException.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
        Dim task As TaskSM1W
        Select Case var.Address.EnumID

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_MODEL
                task = New TaskSM1W(TASK_ACTION.Read, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, TASK_PRIORITY.Normal)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"ReadVar undefined Var"})

        End Select
    End Function

    ''' <summary>
    ''' Writes are not supported: no task is queued and Nothing is returned.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
        Return Nothing
    End Function

    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Handles only Read and VarRead. Each identification value is fetched with the matching base
    ''' helper into a string and stored in the command's var. Any write action or other var raises a
    ''' CALRAVELException.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim Cmd As CALRAVEL.Tasks.TaskCommand = args.Command


        Select Case Cmd.Action

            Case TASK_ACTION.Read, TASK_ACTION.VarRead
                Select Case Cmd.Var.Address.EnumID

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim RtnFirmware As String = String.Empty
                        ReadFirmware(Cmd, RtnFirmware)
                        SetVarValueByNetRequestEx(Cmd.Var, RtnFirmware)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim RtnSerial As String = String.Empty
                        ReadSerialNumber(Cmd, RtnSerial)
                        SetVarValueByNetRequestEx(Cmd.Var, RtnSerial)

                    Case VARS_SM1W.VAR_MODEL
                        Dim RtnModel As String = String.Empty
                        ' ReadModel fills RtnModel by reference. The empty initial value is what
                        ' gets stored if the helper leaves it untouched.
                        ReadModel(Cmd, RtnModel)
                        SetVarValueByNetRequestEx(Cmd.Var, RtnModel)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"undefined Var"})

                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_GENERIC, New String() {"undefined Action"})

        End Select


    End Sub

#Region " Logger Methods "
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Each access loads the window class from the Smart1 Wired UI library and initialises it with
    ''' this device. Callers get a new instance every time rather than a cached one.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim UI As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WUnknown")
            UI.Init("", Me, Me)
            Return UI
        End Get
    End Property

    ''' <summary>
    ''' Answers two logger keys: "DeviceModel" gives a fixed model string and "AddressDriver" gives
    ''' the base Address. Any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WUnknown"
            Case "AddressDriver"
                Return MyBase.Address
        End Select
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' Var property hooks are not used by this device.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Return Nothing
    End Function

    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub

    ''' <summary>
    ''' Looks up the var by its string ID and starts a read with empty args, which ends in ReadVar
    ''' and so accepts only the three identification vars.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Return Vars.ItemFromID(VarName).Read(New ArrayList)
    End Function

    ''' <summary>
    ''' Writing through the logger is not supported and returns Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates the three identification vars with the driver's short-operation protocol config and
    ''' datalogging off. In simulation each is a SimVarAnalog. The address object is reused with its
    ''' ID and EnumID changed before each creation.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim VarCfg As New VarConfig
        Dim NewVar As Var
        Dim VarsDriver As Driver = Parent.Parent.Driver
        Dim DriverDefaultShortOperationConfig As ProtocolConfig = VarsDriver.DefaultShortOperation
        Dim DriverDefaultLongOperationConfig As ProtocolConfig = VarsDriver.DefaultLongOperation

        If Not TheVarAddress.NetConfig.Simulating Then

            VarCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = VarCfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

            TheVarAddress.ID = VARS_SM1W.VAR_MODEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_MODEL
            NewVar = _vars.Add(Me, TheVarAddress)
            NewVar.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)

        Else

            VarCfg.DataloggerSupported = False
            TheVarAddress.VarConfig = VarCfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim VarSimSN As New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

            TheVarAddress.ID = VARS_SM1W.VAR_MODEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_MODEL
            VarSimSN = New SimVarAnalog(Me, TheVarAddress)
            VarSimSN.ProtocolConfig.GetValuesFrom(DriverDefaultShortOperationConfig)
            _vars.Add(VarSimSN)

        End If

    End Sub
#End Region

    ''' <summary>
    ''' Sets the unknown-device identity, adjusts the port settings by port type, then runs InitBase
    ''' and sets the display name.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        Dim NewNetConfig As NetConfig

        'Identifica il modello
        _deviceType = DEVICE_TYPE.DT_UNKNOWN
        _deviceModel = DEVICE_MODEL_SM1W.DM_UNKNOWN.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_UNKNOWN
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        NewNetConfig = TheVarAddress.NetConfig
        ' TCP/IP and RS485 ports get 2400 baud 8N1 only when no settings are configured, so
        ' existing settings are kept. For any other port type besides RS232, the settings are left
        ' as they are.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TCP_IP Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.RTU_RS485 Then
            If Info.IsEmptyOrNull(NewNetConfig.Port.Settings) Then
                NewNetConfig.Port.Settings = New COMMSettings(2400, 8, Parity.None, StopBits.One).ToString
            End If
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.RS232 Then
            ' RS232 is always forced to 9600 baud 8N1, replacing any configured value.
            NewNetConfig.Port.Settings = New COMMSettings(9600, 8, Parity.None, StopBits.One).ToString
        End If
        TheVarAddress.NetConfig = NewNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)
        Name = "Smart1 Wired Unknown device " & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>
    ''' No cleanup is done when the device terminates.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

End Class
