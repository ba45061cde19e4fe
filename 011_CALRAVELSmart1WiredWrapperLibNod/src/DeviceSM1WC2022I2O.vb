' Drives a field device with two inputs, two relays, output parameters, an address and a serial
' number over the wired Smart1 driver. ReadVar and WriteVar queue TaskSM1W tasks. The driver later
' runs them through NetRequest, which dispatches on the task action and the variable's VARS_SM1W
' id to helper routines. Those helpers rewrite cmd.Args, call DriverRequest, and unpack
' cmd.RtnArgs(0). Results go back through SetVarValueByNetRequestEx, and one reply often updates
' several sibling variables. A firmware read sets version flags that steer ReadUscite, and the
' TestLoop flag set via SetLogVar makes every input read echo the inputs onto the relays.
Imports System.Threading
Imports CALRAVEL.Vars
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Exceptions


Public Class DeviceSM1WC2022I2O
    Inherits DeviceSM1W

#Region " Dichiarazioni "

    ''' <summary>
    ''' Set to True when a firmware read returns "02.01" or "02.10", and reported through GetLogVar
    ''' "VersionOld"; this class never sets it back to False.
    ''' </summary>
    Protected VersionOld As Boolean = False
    ''' <summary>
    ''' Set to True when a firmware read returns exactly "02.00"; ReadUscite then uses
    ''' SimpleReadRequest instead of the raw {2,1} command.
    ''' </summary>
    Protected Version0200 As Boolean = False
    Protected Version0201 As Boolean = False
    Protected Version0210 As Boolean = False

    'Test V0.2.1.0
    Protected _TestLoop As Boolean = False
    Protected _In1LastVal As Boolean = False
    Protected _In2LastVal As Boolean = False

#End Region 'Dichiarazioni

#Region " CALRAVEL - ereditate per inquadrare in contesto "

    ''' <summary>
    ''' Two tasks are linked only when both are reads, plain or polled, and they either address the
    ''' same variable or both fall in a group served by one device reply. Those groups are the input
    ''' byte with the two input bits, and the two relays. Example: READ_VALUE on VAR_INPUTBIT_1 and
    ''' READ_POLLED_VALUE on VAR_INPUTBYTE gives True; VAR_RELE_1 against VAR_INPUTBIT_1 falls
    ''' through to False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, _
                                                    ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READ_VALUE, TASK_ACTION.READ_POLLED_VALUE
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ_VALUE, TASK_ACTION.READ_POLLED_VALUE

                        Dim var1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim var2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                        ' The same variable is linked whatever its group, so two reads of the
                        ' serial number count as linked too.
                        If var1 = var2 Then Return True

                        Select Case var1
                            Case VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2
                                Select Case var2
                                    Case VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2
                                        Return True
                                End Select
                            Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                                Select Case var2
                                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                                        Return True
                                End Select
                        End Select
                End Select
        End Select
        ' Reached by any write action and by reads from different groups, for example serial
        ' number against address.
        Return False
    End Function

    ''' <summary>
    ''' Each allowed read becomes a READ_VALUE TaskSM1W bound to the parent's parent driver and
    ''' queued at HIGH_LOWLATENCY, and the queue's async result goes back to the caller. Any id
    ''' outside the list, VAR_MODEL included, throws NODE_INCOMPLETE.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult

        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
                 VARS_SM1W.VAR_INPUTBYTE, _
                 VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, _
                 VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                 VARS_SM1W.VAR_OUT_PARAMS, _
                 VARS_SM1W.VAR_ADDRESS

                Dim task As Smart1.Wired.WrapperLib.Tasks.TaskSM1W = _
                    New Smart1.Wired.WrapperLib.Tasks.TaskSM1W(TASK_ACTION.READ_VALUE, _
                                                               Me._parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.HIGH_LOWLATENCY)
            Case Else : Throw New CALRAVELException(CALRAVEL_ERR.NODE_INCOMPLETE, "ReadVar undefined Var")
        End Select

    End Function

    ''' <summary>
    ''' The writable set is narrower than the readable one: firmware, input byte and input bits are
    ''' missing, so WriteVar on them throws NODE_INCOMPLETE.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult

        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                 VARS_SM1W.VAR_OUT_PARAMS, _
                 VARS_SM1W.VAR_ADDRESS

                Dim task As Smart1.Wired.WrapperLib.Tasks.TaskSM1W = _
                     New Smart1.Wired.WrapperLib.Tasks.TaskSM1W(TASK_ACTION.WRITE_VALUE, _
                                                                Me._parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.HIGH_LOWLATENCY)
            Case Else : Throw New CALRAVELException(CALRAVEL_ERR.NODE_INCOMPLETE, "WriteVar - invalid variable")

        End Select
    End Function

    ''' <summary>
    ''' A change of a variable's value needs no device traffic here; all device access goes through
    ''' queued tasks.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, _
                                         ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
        'do nothing
    End Sub

    ''' <summary>
    ''' Runs a queued command against the device. Reads call a helper that fills a ByRef result and
    ''' then store it. Writes first read their values from cmd.Args, because the helpers clear and
    ''' refill Args before calling the driver.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = CType(args.Command, TaskCommand)

        Select Case cmd.Action
            Case TASK_ACTION.READ_VALUE, TASK_ACTION.READ_POLLED_VALUE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        Me.ReadModel(cmd, model)
                        Me.SetVarValueByNetRequestEx(cmd.Var, model)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim firmware As String = String.Empty
                        ReadFirmware(cmd, firmware)
                        SetVarValueByNetRequestEx(cmd.Var, firmware)

                        'test versione 0.2.0.0
                        If firmware = "02.00" Then Version0200 = True

                        ' The firmware string is compared exactly, so any other text leaves both
                        ' flags as they were; once True, a flag stays True for later reads.
                        If firmware = "02.01" Or firmware = "02.10" Then VersionOld = True
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim SerialNumber As String = String.Empty
                        ReadSerialNumber(cmd, SerialNumber)
                        SetVarValueByNetRequestEx(cmd.Var, SerialNumber)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim address As Integer = 0
                        ReadAddr(cmd, address)
                        SetVarValueByNetRequestEx(cmd.Var, address)
                    ' One reply feeds all three input variables, whichever was requested, which
                    ' matches the grouping in ReadTasksAreLinked. Example: raw byte 2 gives
                    ' INPUTBYTE 2, INPUTBIT_1 False and INPUTBIT_2 True.
                    Case VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2
                        Dim inputByte As Byte = 0
                        Dim inputs() As Boolean = Nothing
                        ReadInputsStatus(cmd, inputByte, inputs)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBYTE, inputByte)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_1, inputs(0))
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_2, inputs(1))

                        ' In the test loop, input 1 is copied to relay number 0 and input 2 to
                        ' relay number 1, as bistable writes with zero time. Each write waits 500
                        ' ms first, so the request blocks for at least one second. The relay
                        ' variables are not updated here.
                        If _TestLoop = True Then

                            Thread.Sleep(500)
                            Dim status As Boolean = inputs(0)
                            Dim ReleNum As Byte = 0
                            Dim monostable As Boolean = False
                            Dim monoTime As UShort = 0
                            WriteReleStatus(cmd, ReleNum, status, monostable, BitConverter.GetBytes(monoTime))

                            Thread.Sleep(500)
                            status = inputs(1)
                            ReleNum = 1
                            WriteReleStatus(cmd, ReleNum, status, monostable, BitConverter.GetBytes(monoTime))

                        End If

                    ' The whole reply byte array from ReadUscite becomes the value of
                    ' VAR_OUT_PARAMS.
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim Uscite As Byte() = Nothing

                        ReadUscite(cmd, Uscite)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, Uscite)

                    ' One relay reply carries both states, so both relay variables are refreshed
                    ' whichever one was asked for.
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                        Dim rele1Status As Boolean = False
                        Dim rele2Status As Boolean = False

                        ReadReleStatus(cmd, rele1Status, rele2Status)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_1, rele1Status)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_2, rele2Status)

                    Case Else : Throw New CALRAVELException(CALRAVEL_ERR.NODE_INCOMPLETE, "undefined Var")
                End Select
            Case TASK_ACTION.WRITE_VALUE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' While simulating, a serial number write sends nothing and leaves the
                        ' stored value unchanged.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim SerialNumber As String = cmd.Args(0).ToString
                            WriteSerialNumber(cmd, SerialNumber)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, SerialNumber)
                        End If
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                        Dim status As Boolean = False
                        Dim ReleNum As Byte
                        ' VAR_RELE_1 maps to relay number 0 and VAR_RELE_2 to 1; WriteReleStatus
                        ' maps the number back to the variable for its command and protocol
                        ' config.
                        If cmd.Var.Address.EnumID = VARS_SM1W.VAR_RELE_1 Then
                            ReleNum = 0
                        Else
                            ReleNum = 1
                        End If
                        Dim monostable As Boolean = False
                        Dim monoTime As UShort = 0

                        ' Two argument shapes are accepted. One is a single packed Byte() of at
                        ' least four bytes: status, monostable, then the time as a UInt16 at
                        ' offset 2. ExecuteVarWrite always produces this one-argument shape. The
                        ' other is three separate values. Example on a little-endian machine: {1,
                        ' 1, &HE8, &H03} gives status True, monostable True and monoTime 1000.
                        If cmd.Args.Count = 1 Then
                            Dim params As Byte() = DirectCast(cmd.Args(0), Byte())

                            status = params(0) <> 0
                            monostable = params(1) <> 0
                            monoTime = BitConverter.ToUInt16(params, 2)
                        Else
                            status = CBool(cmd.Args(0))
                            monostable = CBool(cmd.Args(1))
                            monoTime = CUShort(cmd.Args(2))
                        End If

                        Me.WriteReleStatus(cmd, ReleNum, status, monostable, BitConverter.GetBytes(monoTime))

                        ' Only the on/off status is stored in the variable; the monostable flag
                        ' and time are sent but not kept.
                        SetVarValueByNetRequestEx(cmd.Var, status)

                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' The output states are sent after the fixed {0,1} prefix in SetOutState,
                        ' and the same array is then stored as the new value.
                        Dim States() As Byte = DirectCast(cmd.Args(0), Byte())
                        Me.SetOutState(States, cmd)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, States)

                    Case VARS_SM1W.VAR_ADDRESS
                        ' CInt accepts numbers and numeric strings; WriteAddr then applies CByte,
                        ' so an address outside 0 to 255 throws OverflowException before anything
                        ' is sent.
                        Dim addr As Integer = CInt(cmd.Args(0))

                        WriteAddr(cmd, addr)

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, addr)

                    Case Else : Throw New CALRAVELException(CALRAVEL_ERR.NODE_INCOMPLETE, "Net Request undefined Var")
                End Select
            ' Any other action, for example a polled write, throws NODE_INCOMPLETE.
            Case Else : Throw New CALRAVELException(CALRAVEL_ERR.NODE_INCOMPLETE, "undefined Action")
        End Select
    End Sub


#End Region 'CALRAVEL - ereditate per inquadrare in contesto

#Region " Generiche SM1W "

    ''' <summary>
    ''' SimpleReadRequest for VAR_INPUTBYTE leaves the reply in cmd.RtnArgs(0), and only its first
    ''' byte is used. Bit 0 becomes input 1 and bit 1 becomes input 2. The returned array has nine
    ''' elements, and elements 2 to 8 stay False.
    ''' </summary>
    Protected Overridable Sub ReadInputsStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, _
                                               ByRef inputByte As Byte, ByRef inputs() As Boolean)
        SimpleReadRequest(VARS_SM1W.VAR_INPUTBYTE, cmd)
        Dim rtn() As Byte = DirectCast(cmd.RtnArgs(0), Byte())

        inputByte = rtn(0)

        Dim rtnBits(8) As Boolean
        rtnBits(0) = ((rtn(0) And 1) <> 0)
        rtnBits(1) = ((rtn(0) And 2) <> 0)


        inputs = rtnBits
    End Sub

    ''' <summary>
    ''' Both relays come from the first byte of one VAR_RELE_1 reply: bit 0 is relay 1 and bit 1 is
    ''' relay 2. Example: byte 3 reports both on, byte 2 only relay 2.
    ''' </summary>
    Protected Overridable Sub ReadReleStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, _
                                             ByRef rtnRele1Status As Boolean, ByRef rtnRele2Status As Boolean)

        SimpleReadRequest(VARS_SM1W.VAR_RELE_1, cmd)

        Dim rtn() As Byte = DirectCast(cmd.RtnArgs(0), Byte())

        rtnRele1Status = ((rtn(0) And 1) <> 0)
        rtnRele2Status = ((rtn(0) And 2) <> 0)

    End Sub

    ''' <summary>
    ''' Builds a five-byte payload: status, monostable, relay number and the two time bytes.
    ''' CByte(True) is 255 in Visual Basic, so the first two bytes are 255 or 0. monoStableTime
    ''' needs at least two bytes; both callers pass BitConverter.GetBytes of a UShort.
    ''' </summary>
    Protected Overridable Sub WriteReleStatus(ByVal cmd As TaskCommand, ByVal ReleNum As Byte, _
                                              ByVal status As Boolean, ByVal monoStable As Boolean, _
                                              ByVal monoStableTime As Byte())
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim var As VARS_SM1W
        Dim params(4) As Byte
        If ReleNum = 0 Then var = VARS_SM1W.VAR_RELE_1 Else var = VARS_SM1W.VAR_RELE_2
        params(0) = CByte(status)
        params(1) = CByte(monoStable)
        params(2) = ReleNum
        params(3) = monoStableTime(0)
        params(4) = monoStableTime(1)

        With cmd
            ' The caller's arguments are discarded here, so NetRequest parses the relay arguments
            ' before calling. Args become the relay's write command followed by the payload.
            .Args.Clear()
            .Args.Add(WriteCommands(var))
            .Args.Add(params)
            ' The command takes the protocol timing of the relay variable being written, which
            ' CreateVars set from the driver's short-operation defaults.
            .ProtocolConfig = Me._vars.ItemFromID(var).ProtocolConfig
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Only the first reply byte is used, so the address read back is always between 0 and 255.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Addr As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)

        Dim rtn() As Byte = DirectCast(cmd.RtnArgs(0), Byte())

        Addr = rtn(0)

    End Sub

    ''' <summary>
    ''' Sends a one-byte payload after the VAR_ADDRESS write command. Unlike WriteReleStatus, it
    ''' leaves cmd.ProtocolConfig as the command already had it.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Addr As Integer)

        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim params(0) As Byte
        params(0) = CByte(Addr)

        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
            .Args.Add(params)
            .DriverRequest(args)
        End With

    End Sub

#End Region 'Generiche SM1W

#Region " Generiche C2022I2O "

    ''' <summary>
    ''' The Args are a fixed {0,1} prefix followed by the caller's state bytes, with no
    ''' WriteCommands lookup and no change of ProtocolConfig.
    ''' </summary>
    Protected Sub SetOutState(ByVal State As Byte(), ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim Parametri() As Byte = {0, 1} 'Set (caratteristico di questa apparecchiatura)

        With cmd
            .Args.Clear()
            .Args.Add(Parametri)
            .Args.Add(State)

            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Only firmware "02.00" uses SimpleReadRequest. Every other case sends the raw {2,1} command,
    ''' including when the firmware has not been read yet and Version0200 is still False. Either way
    ''' the reply array is returned as it is.
    ''' </summary>
    Protected Overridable Sub ReadUscite(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Uscite As Byte())

        If Me.Version0200 = True Then
            SimpleReadRequest(VARS_SM1W.VAR_OUT_PARAMS, cmd)
        Else 'versione maggiore dalla 0.2.0.0 in poi

            Dim Parametri() As Byte = {&H2, &H1} 'Command per ultima versione 02.10 da listino

            With cmd
                .Args.Clear()
                .Args.Add(Parametri)
                .DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
            End With
        End If

        Dim rtn() As Byte = DirectCast(cmd.RtnArgs(0), Byte())
        Uscite = rtn

    End Sub

#End Region 'Generiche C2022I2O

#Region " Device "

    Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        ' No client listener is created for this device.
        Return Nothing
    End Function
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            ' The window is loaded at run time by assembly file name and class name, then
            ' initialised with an empty string and this device in both object arguments.
            Dim wnd As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC202DIG")
            wnd.Init("", Me, Me)
            Return wnd
        End Get
    End Property

    'LOGICHE
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        ' Names are matched exactly, and unknown names return Nothing; "AddressDriver" returns the
        ' base device address.
        Select Case Name
            Case "DeviceModel" : Return "SM1WC2022I2O"
            Case "VersionOld" : Return VersionOld
            Case "AddressDriver" : Return MyBase.Address
            Case Else : Return Nothing
        End Select
    End Function
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        Select Case Name
            ' Only "TestLoop" is recognised and other names are ignored; a value that CBool cannot
            ' convert throws.
            Case "TestLoop" : _TestLoop = CBool(Value)
        End Select
    End Sub

    'VARIABILI 
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        ' Every exception, including one from looking up the variable, is caught and turned into
        ' Nothing, so Nothing cannot tell a failed lookup from an unknown property. VAR_INPUTBYTE
        ' is not in the list, so its properties also read as Nothing, and VarMon is returned as a
        ' Short.
        Try
            Dim var As Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(var.Address.EnumID, VARS_SM1W)

                Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                     VARS_SM1W.VAR_FIRMWARE_VERSION, _
                     VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, _
                     VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                    VARS_SM1W.VAR_OUT_PARAMS, _
                    VARS_SM1W.VAR_ADDRESS

                    Select Case PropName
                        Case "VarMon" : Return CShort(var.VarMon)
                        Case "Value" : Return var.Value
                        Case "PolledValueAcquired" : Return var.PolledValueAcquired
                        Case "Interval" : Return var.Interval
                        Case "ValueIsValid" : Return var.ValueIsValid
                        Case Else : Return Nothing
                    End Select

                Case Else : Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        ' Only the input bits and relays accept VarMon and Interval changes; other names or
        ' variables are ignored, and conversion errors are silently swallowed.
        Try
            Dim var As Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(var.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                    Select Case PropName
                        Case "VarMon" : var.VarMon = CType(CShort(Value), VAR_MON)
                        Case "Interval" : var.Interval = CDbl(Value)
                    End Select
            End Select
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Starts a read with an empty argument list on the listed variables; VAR_INPUTBYTE and other
    ''' ids return Nothing without reading.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_FIRMWARE_VERSION, _
                 VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, _
                 VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                    VARS_SM1W.VAR_OUT_PARAMS, _
                 VARS_SM1W.VAR_ADDRESS

                Return var.Read(New ArrayList)

            Case Else : Return Nothing
        End Select

    End Function
    ''' <summary>
    ''' The value is wrapped as the single argument, so a relay write from here must be the packed
    ''' four-byte array that NetRequest expects when Args.Count is 1.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim var As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
             VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, _
             VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
             VARS_SM1W.VAR_OUT_PARAMS, _
             VARS_SM1W.VAR_ADDRESS

                Dim args As New ArrayList
                args.Add(Value)
                Return var.Write(args)

            Case Else : Return Nothing
        End Select
    End Function

    'OVVERIDES
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

        ' Outside simulation, nine variables are created, all with the driver's short-operation
        ' protocol settings. In simulation, only the serial number and the three input variables
        ' are created, as simulated analog and digital variables.
        Dim theVarConfig As New VarConfig
        Dim prtcsc As ProtocolConfig = Me.Parent.Parent.Driver.DefaultShortOperation
        Dim prtclg As ProtocolConfig = Me.Parent.Parent.Driver.DefaultLongOperation
        Dim var2add As VARS_SM1W

        ' The same VarAddress instance is changed and added again for each variable. The
        ' dispatchers cast EnumID back to VARS_SM1W.
        If TheVarAddress.NetConfig.Simulating = False Then
            ' The datalogger is disabled for every variable in both branches, because all of them
            ' share the same VarConfig through the reused address.
            theVarConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = theVarConfig

            var2add = VARS_SM1W.VAR_SERIAL_NUMBER : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim serialVar As Var = _vars.Add(Me, TheVarAddress)
            serialVar.ProtocolConfig.GetValuesFrom(prtcsc)
            DirectCast(serialVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VB_POLLED)
            var2add = VARS_SM1W.VAR_FIRMWARE_VERSION : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prtcsc)
            var2add = VARS_SM1W.VAR_INPUTBYTE : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prtcsc)
            var2add = VARS_SM1W.VAR_INPUTBIT_1 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prtcsc)
            var2add = VARS_SM1W.VAR_INPUTBIT_2 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prtcsc)

            ' Relays, output parameters and address are marked polled, as the serial number above;
            ' firmware and inputs keep the default behaviour.
            var2add = VARS_SM1W.VAR_RELE_1 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim rele1Var As Var = _vars.Add(Me, TheVarAddress)
            rele1Var.ProtocolConfig.GetValuesFrom(prtcsc)
            DirectCast(rele1Var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VB_POLLED)


            var2add = VARS_SM1W.VAR_RELE_2 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim rele2Var As Var = _vars.Add(Me, TheVarAddress)
            rele2Var.ProtocolConfig.GetValuesFrom(prtcsc)
            DirectCast(rele2Var, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VB_POLLED)

            var2add = VARS_SM1W.VAR_OUT_PARAMS : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim outParamsVar As Var = _vars.Add(Me, TheVarAddress)
            outParamsVar.ProtocolConfig.GetValuesFrom(prtcsc)
            DirectCast(outParamsVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VB_POLLED)

            var2add = VARS_SM1W.VAR_ADDRESS : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim addressVar As Var = _vars.Add(Me, TheVarAddress)
            addressVar.ProtocolConfig.GetValuesFrom(prtcsc)
            DirectCast(addressVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VB_POLLED)
            'MODO SIMULAZIONE


        Else
            ' With no relay, output, address or firmware variables in simulation, lookups of those
            ' ids by name find no variable.
            theVarConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = theVarConfig

            var2add = VARS_SM1W.VAR_SERIAL_NUMBER : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim var As New SimVarAnalog(Me, TheVarAddress)
            var.ProtocolConfig.GetValuesFrom(prtcsc)
            _vars.Add(var)

            var2add = VARS_SM1W.VAR_INPUTBYTE : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            Dim digVar As New SimVarDigital(Me, TheVarAddress)
            digVar.ProtocolConfig.GetValuesFrom(prtcsc)
            _vars.Add(digVar)

            var2add = VARS_SM1W.VAR_INPUTBIT_1 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            digVar = New SimVarDigital(Me, TheVarAddress)
            digVar.ProtocolConfig.GetValuesFrom(prtcsc)
            _vars.Add(digVar)

            var2add = VARS_SM1W.VAR_INPUTBIT_2 : TheVarAddress.ID = var2add.ToString : TheVarAddress.EnumID = var2add
            digVar = New SimVarDigital(Me, TheVarAddress)
            digVar.ProtocolConfig.GetValuesFrom(prtcsc)
            _vars.Add(digVar)
        End If

    End Sub
    ''' <summary>
    ''' Model and type fields are set before InitBase runs. RS-232 and USB ports get 4800 baud 8N1,
    ''' RS-422/485 ports get 9600 baud 8N1, and any other port type keeps its existing settings
    ''' string.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, _
                              ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        MyBase._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_DEVICE
        MyBase._deviceModel = DEVICE_MODEL_SM1W.DM_C2022I2O.ToString
        MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_C2022I2O
        MyBase._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim neCfg As NetConfig = TheVarAddress.NetConfig
        If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.RS232 Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.USB Then
            neCfg.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.RS422_485 Then
            neCfg.Port.Settings = New ZabutLegacy.Castiddana.COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
        End If
        TheVarAddress.NetConfig = neCfg
        MyBase.InitBase(TheParent, TheVarAddress)
        ' The display name is built after InitBase, from the address's full friendly form.
        MyBase.Name = "Smart1 Wired C202-2I2O " & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Nothing is released on termination; this class holds no resources of its own.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

#End Region 'Device

End Class
