' Implements the D9018 model of the Smart1 TCP device on top of DeviceSM1TCP. Variables are
' registered at init. Reads and writes of those variables become TaskSM1TCP tasks queued at the
' lowest network-request priority. Each queued command is later executed in NetRequest, where a
' helper runs the driver exchange on the command and the result is stored back into the variable.
' The read helpers expect the reply bytes in cmd.RtnArgs(0), while the write helpers put the
' payload in cmd.Args before DriverRequest. The same lists of variable IDs are repeated in
' CreateVars, ReadVar/WriteVar, NetRequest and the public Execute/GetVarProp filters, so a
' variable added in one place must be added in all of them.
Imports PeldedorLegacy.Dorsara
Imports CALRAVEL
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Tasks

Namespace Nodes.Devices

    Public Class DeviceSM1TCPD9018
        Inherits DeviceSM1TCP


#Region " DEVICE "

#Region "Read Concatenation"

        ''' <summary>
        ''' Decides whether two queued tasks may share one read. It returns True only when both
        ''' tasks are polled reads (normal or test) of the same variable enum ID, for example two
        ''' PolledRead tasks for VAR_FIRMWARE_VERSION. A plain Read, a Write, or polled reads of two
        ''' different variables all return False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
            Select Case task1.Command.Action

                Case CALRAVEL.Tasks.TASK_ACTION.PolledRead, CALRAVEL.Tasks.TASK_ACTION.PolledTestRead
                    Select Case task2.Command.Action
                        Case CALRAVEL.Tasks.TASK_ACTION.PolledRead, CALRAVEL.Tasks.TASK_ACTION.PolledTestRead

                            If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then
                                Return True
                            End If
                    End Select
            End Select
            Return False
        End Function

#End Region

#Region "Read"
        ''' <summary>
        ''' Queues a one-off read for the five listed variables. The task carries the driver taken
        ''' two levels up the parent chain, this device, the variable and the caller's args. Any
        ''' other ID, VAR_MODEL included, throws ERR_CANNOTEXECUTE_NOPERM instead of queuing.
        ''' </summary>
        Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As ArrayList) As TaskAsyncResult
            '--- next method to talk to the device
            Select Case CType(var.Address.EnumID, VARS_SM1TCP)
                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                    VARS_SM1TCP.VAR_MICRO_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN

                    Dim tsk As New Tasks.TaskSM1TCP(CALRAVEL.Tasks.TASK_ACTION.Read, _parent.Parent.Driver, Me, var, args)
                    Return MyBase.TaskAdd(tsk, TASK_PRIORITY.NetRequestLowest)
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANNOTEXECUTE_NOPERM, "ReadVar undefined Var")
            End Select
        End Function

#End Region

#Region "Write"
        ''' <summary>
        ''' Same pattern for writes, except that VAR_FIRMWARE_VERSION is not in the list, so writing
        ''' it throws.
        ''' </summary>
        Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As ArrayList) As TaskAsyncResult
            '--- next method to talk to the device
            Select Case CType(var.Address.EnumID, VARS_SM1TCP)
                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_MICRO_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN
                    Dim tsk As New Tasks.TaskSM1TCP(CALRAVEL.Tasks.TASK_ACTION.Write, _parent.Parent.Driver, Me, var, args)
                    Return MyBase.TaskAdd(tsk, TASK_PRIORITY.NetRequestLowest)
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANNOTEXECUTE_NOPERM, "WriteVar - invalid variable")
            End Select
        End Function
#End Region

#Region "Var Changed"
        ''' <summary>
        ''' Empty: a change of any variable triggers no action on this device.
        ''' </summary>
        Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As VAR_CHANGED_REASON)

        End Sub
#End Region

#Region "Net Request"

        ''' <summary>
        ''' Executes one queued command. The action selects the read or write branch, and the
        ''' variable's enum ID selects the helper. Each helper runs the driver exchange on cmd, and
        ''' only after it returns is the variable updated through SetVarValueByNetRequestEx. If the
        ''' exchange throws, the variable's value is therefore left unchanged.
        ''' </summary>
        Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
            Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
            Select Case cmd.Action

                ' TestRead takes exactly the same path as Read.
                Case CALRAVEL.Tasks.TASK_ACTION.Read, CALRAVEL.Tasks.TASK_ACTION.TestRead
                    Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        Case VARS_SM1TCP.VAR_MODEL
                            Dim Model As String = String.Empty
                            ReadModel(cmd, Model)
                            SetVarValueByNetRequestEx(cmd.Var, Model)

                        Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                            Dim firmware As String = String.Empty
                            ReadFirmware(cmd, firmware)
                            SetVarValueByNetRequestEx(cmd.Var, firmware)

                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            Dim sn As String = String.Empty
                            ReadSerialNumber(cmd, sn)
                            SetVarValueByNetRequestEx(cmd.Var, sn)

                        Case VARS_SM1TCP.VAR_MICRO_RESET_COUNT
                            ' Starts at 0 and is overwritten through the ByRef parameter of the
                            ' helper.
                            Dim MicroReset As UInt16 = 0
                            ReadMicroReset(cmd, MicroReset)
                            SetVarValueByNetRequestEx(cmd.Var, MicroReset)

                        Case VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT
                            Dim ResetCount As UInt16 = 0
                            ReadTimeoutReset(cmd, ResetCount)
                            SetVarValueByNetRequestEx(cmd.Var, ResetCount)

                        Case VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN
                            Dim ResetTimeoutMin As UInt16 = 0
                            ReadTimeoutResetMin(cmd, ResetTimeoutMin)
                            SetVarValueByNetRequestEx(cmd.Var, ResetTimeoutMin)

                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANNOTEXECUTE_NOPERM, "undefined Var")
                    End Select

                Case CALRAVEL.Tasks.TASK_ACTION.Write
                    Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            ' In simulation, a serial-number write returns before any driver
                            ' request, so the variable keeps its previous value.
                            If cmd.Var.Address.NetConfig.Simulating Then
                                Exit Sub
                            End If
                            ' The new serial number is the first argument of the command, taken
                            ' through ToString, so a non-string value is written in its string
                            ' form.
                            Dim SerialNumber As String = cmd.Args(0).ToString
                            WriteSerialNumber(cmd, SerialNumber)
                            ' This case passes the enum ID rather than cmd.Var. The value stored
                            ' is the same string that was just sent.
                            SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, SerialNumber)
                        Case VARS_SM1TCP.VAR_MICRO_RESET_COUNT
                            ' A write to either counter ignores the supplied value: the device is
                            ' sent the reset command and the variable is then set to 0.
                            ResetMicroResetCount(cmd)
                            SetVarValueByNetRequestEx(cmd.Var, 0)
                        Case VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT
                            ResetTimeoutCount(cmd)
                            SetVarValueByNetRequestEx(cmd.Var, 0)
                        Case VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN
                            ' CType throws before anything is sent if the argument cannot convert
                            ' to UInt16, for example 70000 overflows the 0–65535 range.
                            Dim ResetTimeoutMin As UInt16 = CType(cmd.Args(0), UInt16)
                            SetResetTimeoutMin(cmd, ResetTimeoutMin)
                            SetVarValueByNetRequestEx(cmd.Var, ResetTimeoutMin)
                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANNOTEXECUTE_NOPERM, "Net Request undefined Var")
                    End Select

                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_CANNOTEXECUTE_NOPERM, "undefined Action")
            End Select
        End Sub

        ''' <summary>
        ''' SimpleReadRequest performs the exchange and leaves the reply as a byte array in
        ''' cmd.RtnArgs(0). The first two bytes are decoded as an unsigned 16-bit value in the
        ''' platform byte order, little-endian on x86/x64. For example, a reply starting 0x2C 0x01
        ''' gives 0x012C = 300. A reply shorter than two bytes makes BitConverter throw.
        ''' </summary>
        Protected Sub ReadMicroReset(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef tab As UInt16)

            SimpleReadRequest(VARS_SM1TCP.VAR_MICRO_RESET_COUNT, cmd)
            Dim buf() As Byte = CType(cmd.RtnArgs(0), Byte())
            tab = BitConverter.ToUInt16(buf, 0)
        End Sub

        ''' <summary>
        ''' Same exchange and decoding for the timeout-reset counter.
        ''' </summary>
        Protected Sub ReadTimeoutReset(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef tab As UInt16)

            SimpleReadRequest(VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, cmd)
            Dim buf() As Byte = CType(cmd.RtnArgs(0), Byte())
            tab = BitConverter.ToUInt16(buf, 0)
        End Sub

        ''' <summary>
        ''' Same exchange and decoding for VAR_TIMEOUT_RESET_MIN.
        ''' </summary>
        Protected Sub ReadTimeoutResetMin(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef tab As UInt16)
            SimpleReadRequest(VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN, cmd)
            Dim buf() As Byte = CType(cmd.RtnArgs(0), Byte())
            tab = BitConverter.ToUInt16(buf, 0)
        End Sub


        ''' <summary>
        ''' Builds the reset command bytes with WriteCommands and places them alone in cmd.Args. It
        ''' then applies the ProtocolConfig of the micro-reset variable itself, set from the
        ''' driver's short-operation defaults in CreateVars, before handing the command to
        ''' DriverRequest.
        ''' </summary>
        Protected Sub ResetMicroResetCount(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            Dim cmdEA As New TaskCommandEventArgs(cmd)
            Dim buf() As Byte
            buf = WriteCommands(VARS_SM1TCP.VAR_MICRO_RESET_COUNT)

            With cmd
                ' Args is cleared first so the value the caller passed to the write is not sent
                ' along with the command bytes.
                .Args.Clear()
                .Args.Add(buf)
                .ProtocolConfig = _vars.ItemFromID(VARS_SM1TCP.VAR_MICRO_RESET_COUNT).ProtocolConfig
                .DriverRequest(cmdEA)
            End With
        End Sub

        ''' <summary>
        ''' Same sequence for the timeout-reset counter, using that variable's command bytes and
        ''' ProtocolConfig.
        ''' </summary>
        Protected Sub ResetTimeoutCount(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            Dim cmdEA As New TaskCommandEventArgs(cmd)
            Dim buf() As Byte
            buf = WriteCommands(VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT)

            With cmd
                .Args.Clear()
                .Args.Add(buf)
                .ProtocolConfig = _vars.ItemFromID(VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT).ProtocolConfig
                .DriverRequest(cmdEA)
            End With
        End Sub

        ''' <summary>
        ''' Sends the command bytes followed by the new value as a second Args entry. The value is
        ''' two bytes in platform byte order, so 15 becomes 0x0F 0x00 on a little-endian machine.
        ''' The order of the two Add calls therefore matters.
        ''' </summary>
        Protected Sub SetResetTimeoutMin(ByVal cmd As CALRAVEL.Tasks.TaskCommand, _
                                         ByVal ResetTimeoutMin As UInt16)
            Dim cmdEA As New TaskCommandEventArgs(cmd)


            Dim buf() As Byte
            buf = WriteCommands(VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN)

            Dim SetPointBuf() As Byte
            SetPointBuf = BitConverter.GetBytes(ResetTimeoutMin)
            With cmd
                .Args.Clear()
                .Args.Add(buf)
                .Args.Add(SetPointBuf)
                .ProtocolConfig = _vars.ItemFromID(VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN).ProtocolConfig
                .DriverRequest(cmdEA)
            End With

        End Sub


#End Region

#Region "Tools"
        ''' <summary>
        ''' Returns Nothing: this device supplies no client listener for any port.
        ''' </summary>
        Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
            Return Nothing
        End Function

        ''' <summary>
        ''' Every Get loads the window by assembly file name and form name, then initialises it with
        ''' this device in both object parameters. Nothing is cached here.
        ''' </summary>
        Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
            Get
                Dim win As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPD9018")
                win.Init("", Me, Me)
                Return win
            End Get
        End Property

#End Region

#Region "Public Vars are shared with ext world"


        ''' <summary>
        ''' Answers two fixed names: DeviceModel gives a constant model string and AddressDriver
        ''' gives the device Address. Any other name returns Nothing.
        ''' </summary>
        Public Overrides Function GetLogVar(ByVal Name As String) As Object

            Select Case Name
                Case "DeviceModel"
                    Return "SM1TCPD9018"
                Case "AddressDriver"
                    Return Address
                Case Else
                    Return Nothing
            End Select

        End Function

        ''' <summary>
        ''' Empty: no log variable can be set on this device.
        ''' </summary>
        Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

        End Sub

        ''' <summary>
        ''' Returns one named property of a variable looked up by name, but only for the five IDs
        ''' listed. An unknown property name, a variable outside the list, or any exception (such as
        ''' a failed lookup) all yield Nothing. A caller therefore cannot tell those cases from a
        ''' property whose value is Nothing.
        ''' </summary>
        Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
            Try
                Dim tmpVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
                Select Case CType(tmpVar.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                        VARS_SM1TCP.VAR_MICRO_RESET_COUNT, _
                        VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, _
                        VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN, _
                        VARS_SM1TCP.VAR_SERIAL_NUMBER

                        Select Case PropName
                            Case "VarMon"
                                ' VarMon is converted to Int16 before it is returned.
                                Return CType(tmpVar.VarMon, Int16)
                            Case "Value"
                                Return tmpVar.Value
                            Case "PolledValueAcquired"
                                Return tmpVar.PolledValueAcquired
                            Case "Interval"
                                Return tmpVar.Interval
                            Case "ValueIsValid"
                                Return tmpVar.ValueIsValid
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
        ''' Empty: no variable property can be set through this entry point.
        ''' </summary>
        Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

        End Sub

        ''' <summary>
        ''' Starts a read by variable name with an empty argument list. There is no Try here, so a
        ''' failing lookup propagates to the caller. An ID outside the list returns Nothing and
        ''' queues nothing.
        ''' </summary>
        Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
            Dim tmpVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
            Select Case CType(tmpVar.Address.EnumID, VARS_SM1TCP)
                Case VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                    VARS_SM1TCP.VAR_MICRO_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN, _
                    VARS_SM1TCP.VAR_SERIAL_NUMBER
                    Return tmpVar.Read(New ArrayList)
                Case Else
                    Return Nothing
            End Select
        End Function

        Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
            Dim tmpVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
            Select Case CType(tmpVar.Address.EnumID, VARS_SM1TCP)
                Case VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_MICRO_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT, _
                    VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN

                    ' The value goes first in the argument list, which is the position NetRequest
                    ' reads back through cmd.Args(0).
                    Dim prms As New ArrayList
                    prms.Add(Value)
                    Return tmpVar.Write(prms)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#End Region

#Region " INIT "

        ''' <summary>
        ''' Registers the device's variables by reusing one TheVarAddress object. Its ID and EnumID
        ''' are overwritten before each Add, so each variable must get its own pair set immediately
        ''' before its Add call. In real mode, five variables are added with the driver's
        ''' short-operation protocol settings. In simulation, only the serial number and firmware
        ''' version are added, as SimVarAnalog objects.
        ''' </summary>
        Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

            Dim varConf As VarConfig

            varConf = New VarConfig
            Dim theDriver As CALRAVEL.Nodes.Drivers.Driver = Parent.Parent.Driver
            Dim protConfig As ProtocolConfig = theDriver.DefaultShortOperation
            Dim protConfig_Long As ProtocolConfig = theDriver.DefaultLongOperation
            Dim netConf As NetConfig = TheVarAddress.NetConfig

            Dim varTemp As CALRAVEL.Vars.Var


            ' DTR and RTS are enabled before the simulation check, and the NetConfig is assigned
            ' back to the address, so both modes carry these port settings.
            netConf.Port.DTREnabled = True
            netConf.Port.RTSEnabled = True
            TheVarAddress.NetConfig = netConf

            If TheVarAddress.NetConfig.Simulating = False Then


                '------------------------
                'FIRMWARE_VERSION
                '------------------------
                varConf.DataloggerSupported = False
                ' One VarConfig with datalogging turned off is attached once and used by every
                ' variable added in this branch.
                TheVarAddress.VarConfig = varConf
                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(protConfig)

                '------------------------
                'SERIAL_NUMBER
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                varTemp = _vars.Add(Me, TheVarAddress)
                varTemp.ProtocolConfig.GetValuesFrom(protConfig)
                ' The four writable variables get AllowDifferentValueAfterNetRequest combined with
                ' AllowRequestBeforeResponse. Firmware version is added without these flags.
                CType(varTemp, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.AllowDifferentValueAfterNetRequest Or VAR_VALUE_BEHAVIOUR.AllowRequestBeforeResponse)

                '------------------------
                'MICRO_RESET
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_MICRO_RESET_COUNT.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_MICRO_RESET_COUNT
                varTemp = _vars.Add(Me, TheVarAddress)
                varTemp.ProtocolConfig.GetValuesFrom(protConfig)
                CType(varTemp, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.AllowDifferentValueAfterNetRequest Or VAR_VALUE_BEHAVIOUR.AllowRequestBeforeResponse)
                '------------------------
                'TIMEOUT_RESET
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_TIMEOUT_RESET_COUNT
                varTemp = _vars.Add(Me, TheVarAddress)
                varTemp.ProtocolConfig.GetValuesFrom(protConfig)
                CType(varTemp, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.AllowDifferentValueAfterNetRequest Or VAR_VALUE_BEHAVIOUR.AllowRequestBeforeResponse)


                '------------------------
                'TIMEOUT_RESET_MIN
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_TIMEOUT_RESET_MIN
                varTemp = _vars.Add(Me, TheVarAddress)
                varTemp.ProtocolConfig.GetValuesFrom(protConfig)
                CType(varTemp, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.AllowDifferentValueAfterNetRequest Or VAR_VALUE_BEHAVIOUR.AllowRequestBeforeResponse)


            Else

                varConf.DataloggerSupported = False
                TheVarAddress.VarConfig = varConf
                '------------------------
                'SERIAL_NUMBER 
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                ' In simulation a SimVarAnalog is constructed here and then added to _vars, rather
                ' than _vars creating the variable from the address.
                Dim varSM As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                varSM.ProtocolConfig.GetValuesFrom(protConfig)
                _vars.Add(varSM)
                '------------------------
                'FIRMWARE_VERSION
                '------------------------
                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                varSM = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                varSM.ProtocolConfig.GetValuesFrom(protConfig)
                _vars.Add(varSM)
            End If


        End Sub

        ''' <summary>
        ''' Sets the device type, model and origin fields before InitBase is called. The name is set
        ''' afterwards and appends the full friendly address directly after the model text, with no
        ''' separator.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
            _deviceType = DEVICE_TYPE.FieldDevice
            '----------------------------------------------
            _deviceModel = DEVICE_MODEL_SM1TCP.DM_D9018.ToString
            _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_D9018
            '----------------------------------------------
            _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString
            '----------------------------------------------

            MyBase.InitBase(TheParent, TheVarAddress)
            Name = "Smart1 TCP D9018" & TheVarAddress.FullFriendlyAddress
        End Sub

        ''' <summary>
        ''' Empty: termination performs no action for this device.
        ''' </summary>
        Protected Overrides Sub Terminate()

        End Sub

#End Region

    End Class

End Namespace
