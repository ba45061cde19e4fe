' Drives a device node with four relays on top of DeviceSM1WC2022I2O, reached through the driver
' of its parent's parent. ReadVar and WriteVar (also reached by name through ExecuteVarRead and
' ExecuteVarWrite) check the variable and queue a TaskSM1W at normal priority. The driver then
' hands the command back to NetRequest, which talks to the device and stores the result with
' SetVarValueByNetRequestEx. A firmware read sets the Version0200 and VersionOld flags, and
' ReadUscite chooses its request format from Version0200, so the firmware version should be read
' before the output parameters. CreateVars registers eight variables only when the address is not
' simulating, and Init fixes the serial port settings before calling InitBase.
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Commands
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers
Imports System.IO.Ports
Imports CALRAVEL.My.Resources
Imports CALRAVEL.Vars


Imports CALRAVEL.Nodes.Internal
Imports CALRAVEL.Vars.Internal

Public Class DeviceSM1WC2024O
    Inherits DeviceSM1WC2022I2O

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Two reads are linked when both are READ_VAR or MULTI_VAR_READ and either target the same
    ''' variable or both target relay variables, because one relay read in NetRequest refreshes all
    ''' four relays; e.g. RELE_2 with RELE_4 gives True, RELE_1 with FIRMWARE_VERSION gives False,
    ''' and any write gives False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean

        Select Case task1.Command.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ_VAR, CALRAVEL.Tasks.TASK_ACTION.MULTI_VAR_READ
                If task2.Command.Action = CALRAVEL.Tasks.TASK_ACTION.READ_VAR _
                    Or task2.Command.Action = CALRAVEL.Tasks.TASK_ACTION.MULTI_VAR_READ Then
                    Select Case CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Case CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                            Return True
                        Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                            Select Case CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                                Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                                    Return True
                            End Select
                    End Select
                End If
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Accepts reads of serial number, firmware version, the four relays, output parameters and
    ''' address; any other variable throws ERR_INVALID_ARGUMENTS before a task is queued.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal Var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
        Select Case CType(Var.Address.EnumID, VARS_SM1W)

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                Dim tsk As TaskSM1W = New TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.READ_VAR, Me._parent.Parent.Driver, Me, Var, args)
                Return MyBase.TaskAdd(tsk, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INVALID_ARGUMENTS, "ReadVar undefined Var")
        End Select
    End Function


    ''' <summary>
    ''' Same set as ReadVar without the firmware version, which can only be read; other variables
    ''' throw ERR_INVALID_ARGUMENTS.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal Var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult

        Select Case CType(Var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS _
                , VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                Dim tsk As TaskSM1W = New TaskSM1W(CALRAVEL.Tasks.TASK_ACTION.WRITE_VAR, Me._parent.Parent.Driver, Me, Var, args)
                Return MyBase.TaskAdd(tsk, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INVALID_ARGUMENTS, "WriteVar - invalid variable")
        End Select
    End Function

    Protected Overrides Sub VarIsChanged(ByVal Var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Runs on the driver side for each queued task: every supported action and variable pair
    ''' performs its device exchange and then stores the value, and any other pair throws
    ''' ERR_INVALID_ARGUMENTS.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command
        Select Case cmd.Action
            Case CALRAVEL.Tasks.TASK_ACTION.READ_VAR, CALRAVEL.Tasks.TASK_ACTION.MULTI_VAR_READ
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        Dim st As String = String.Empty
                        Me.ReadModel(cmd, st)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, st)
                        Exit Sub
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim val As String = String.Empty
                        Me.ReadFirmware(cmd, val)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, val)
                        ' These flags are only ever set to True in this class, so a later read of
                        ' another version string does not clear them.
                        If val = "02.00" Then
                            Version0200 = True
                        End If
                        If val = "02.01" Or val = "02.10" Then
                            VersionOld = True
                        End If
                        Exit Sub
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim val As String = String.Empty
                        Me.ReadSerialNumber(cmd, val)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, val)
                        Exit Sub
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim val As Integer = 0
                        Me.ReadAddr(cmd, val)
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, val)
                        Exit Sub
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim val() As Byte = Nothing
                        Me.ReadUscite(cmd, val)
                        ' The value is stored under the numeric ID 48 instead of cmd.Var, the same
                        ' ID the write branch uses.
                        MyBase.SetVarValueByNetRequestEx(48, val)
                        Exit Sub
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                        ' One read returns all four relay states, so all four relay variables are
                        ' updated whichever relay was asked for.
                        Dim sr1 As Boolean = False, sr2 As Boolean = False, sr3 As Boolean = False, sr4 As Boolean = False
                        Me.ReadReleStatus(cmd, sr1, sr2, sr3, sr4)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_1, sr1)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_2, sr2)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_3, sr3)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_4, sr4)

                        Exit Sub
                    Case Else
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INVALID_ARGUMENTS, "undefined Var")
                End Select
            Case CALRAVEL.Tasks.TASK_ACTION.WRITE_VAR
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' In simulation the serial number write returns without contacting the
                        ' device or updating the stored value.
                        If cmd.Var.Address.NetConfig.Simulating = True Then

                            Exit Sub
                        End If

                        Dim val As String = cmd.Args.Item(0).ToString

                        Me.WriteSerialNumber(cmd, val)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, val)
                        Exit Sub

                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                        Dim status As Boolean = Nothing
                        Dim monoStable As Boolean = Nothing
                        Dim monoStableTime As UShort = Nothing

                        ' Two argument forms are accepted: one packed byte array of at least four
                        ' bytes (status, monostable flag, then the time as a UInt16 at offset 2),
                        ' or three separate values. On a little-endian machine {1, 1, &H10, &H27}
                        ' gives status True, monostable True and time &H2710 = 10000.
                        ' ExecuteVarWrite always passes a single argument, so it uses the packed
                        ' form.
                        If cmd.Args.Count = 1 Then
                            Dim TmpStatChangeVal As Byte() = CType(cmd.Args(0), Byte())
                            status = CBool(TmpStatChangeVal(0))
                            monoStable = CBool(TmpStatChangeVal(1))
                            monoStableTime = BitConverter.ToUInt16(TmpStatChangeVal, 2)
                        Else

                            status = CBool(cmd.Args(0))
                            monoStable = CBool(cmd.Args(1))
                            monoStableTime = CUShort(cmd.Args(2))
                        End If

                        ' The relay variable becomes an index 0 to 3; WriteReleStatus maps it back
                        ' to choose the write command and also sends it in the payload.
                        Dim ReleNum As Byte
                        Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                            Case VARS_SM1W.VAR_RELE_1
                                ReleNum = 0
                            Case VARS_SM1W.VAR_RELE_2
                                ReleNum = 1
                            Case VARS_SM1W.VAR_RELE_3
                                ReleNum = 2
                            Case VARS_SM1W.VAR_RELE_4
                                ReleNum = 3
                        End Select


                        ' The time goes out as the two bytes from BitConverter.GetBytes, in
                        ' machine byte order, and becomes bytes 3 and 4 of the payload.
                        Me.WriteReleStatus(cmd, ReleNum, status, monoStable, BitConverter.GetBytes(monoStableTime))


                        ' Only the written relay is updated, with the requested status rather than
                        ' a value read back from the device.
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, status)

                        Exit Sub
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' The output parameters arrive as a raw byte array in Args(0) and are
                        ' handed unchanged to SetOutState.
                        Dim val() As Byte = CType(cmd.Args.Item(0), Byte())

                        Me.SetOutState(val, cmd)
                        MyBase.SetVarValueByNetRequestEx(48, val)

                        Exit Sub
                    Case VARS_SM1W.VAR_ADDRESS
                        ' The new address comes from Args(0) through CInt, so a value that can't
                        ' be converted throws before anything is sent.
                        Dim val As Integer = CInt(cmd.Args.Item(0))

                        Me.WriteAddr(cmd, val)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, val)
                        Exit Sub


                    Case Else
                        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INVALID_ARGUMENTS, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INVALID_ARGUMENTS, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Reads VAR_INPUTBYTE and returns the raw byte together with one Boolean per bit, where bit i
    ''' goes to inputs(i); e.g. &amp;H05 makes inputs(0) and inputs(2) True. The array has nine
    ''' elements (0 to 8), and element 8 is always False.
    ''' </summary>
    Protected Overrides Sub ReadInputsStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef inputByte As Byte, ByRef inputs() As Boolean)
        Me.SimpleReadRequest(VARS_SM1W.VAR_INPUTBYTE, cmd)

        'leggiamo nell'ordine gli stati degli ingressi
        Dim ByteCheck As Byte() = CType(cmd.RtnArgs.Item(0), Byte())

        inputByte = ByteCheck(0)
        Dim result As Boolean() = New Boolean(8) {}

        For i As Byte = 0 To 7
            result(i) = CBool(ByteCheck(0) And CByte(2 ^ i))
        Next i

        inputs = result

    End Sub

    ''' <summary>
    ''' A single read of VAR_RELE_1 returns a byte whose low four bits are relays 1 to 4; e.g.
    ''' &amp;H0A means relays 2 and 4 are on and relays 1 and 3 are off.
    ''' </summary>
    Private Overloads Sub ReadReleStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef rtnRele1Status As Boolean, ByRef rtnRele2Status As Boolean, ByRef rtnRele3Status As Boolean, ByRef rtnRele4Status As Boolean)
        Me.SimpleReadRequest(VARS_SM1W.VAR_RELE_1, cmd)

        'leggiamo nell'ordine gli stati dei relè
        Dim ByteCheck As Byte() = CType(cmd.RtnArgs.Item(0), Byte())

        rtnRele1Status = CBool(ByteCheck(0) And 1)
        rtnRele2Status = CBool(ByteCheck(0) And 2)
        rtnRele3Status = CBool(ByteCheck(0) And 4)
        rtnRele4Status = CBool(ByteCheck(0) And 8)

    End Sub

    ''' <summary>
    ''' Builds the five-byte payload status, monostable flag, relay index, time byte 0, time byte 1.
    ''' CByte(True) yields 255 and CByte(False) yields 0. monoStableTime must have at least two
    ''' bytes.
    ''' </summary>
    Private Shadows Sub WriteReleStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal ReleNum As Byte, ByVal status As Boolean, ByVal monoStable As Boolean, ByVal monoStableTime As Byte())

        Dim evArgs As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim rele As VARS_SM1W
        Dim var() As Byte = New Byte(4) {}

        Select Case ReleNum
            Case 0
                rele = VARS_SM1W.VAR_RELE_1
            Case 1
                rele = VARS_SM1W.VAR_RELE_2
            Case 2
                rele = VARS_SM1W.VAR_RELE_3
            Case 3
                rele = VARS_SM1W.VAR_RELE_4
        End Select

        'primo byte = stato del relè
        var(0) = CByte(status)

        'secondo byte = modalità monostabile
        var(1) = CByte(monoStable)

        'terzo byte = numero rele'(TASTO 1 o TASTO 2 o TASTO 3 o TASTO 4)
        var(2) = CByte(ReleNum)
        var(3) = CByte(monoStableTime(0))
        var(4) = CByte(monoStableTime(1))

        ' The command's arguments are replaced with the relay's write command and the payload, and
        ' the relay variable's protocol configuration is applied before the request goes to the
        ' driver.
        With cmd
            .Args.Clear()
            .Args.Add(MyBase.WriteCommands(rele))
            .Args.Add(var)
            .ProtocolConfig = MyBase._vars.ItemFromID(CInt(rele)).ProtocolConfig
            .DriverRequest(evArgs)
        End With



    End Sub

    'Lettura  dell'uscita
    Private Shadows Sub ReadUscite(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Uscite() As Byte)
        Dim Stato() As Byte
        ' With firmware "02.00" the normal VAR_OUT_PARAMS read is used; otherwise a fixed two-byte
        ' array is sent as the only argument. Either way the first returned byte array is passed
        ' back unchanged. If the firmware was never read, Version0200 is not set here and the
        ' second path is taken.
        If Version0200 = True Then
            Me.SimpleReadRequest(VARS_SM1W.VAR_OUT_PARAMS, cmd)
        Else
            Dim Colore() As Byte = New Byte() {2, 1}

            cmd.Args.Clear()
            cmd.Args.Add(Colore)
            Dim ev As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            cmd.DriverRequest(ev)
        End If

        Stato = CType(cmd.RtnArgs.Item(0), Byte())
        Uscite = Stato

    End Sub
    ''' <summary>
    ''' Returns the value for a known log key and Nothing for any other name.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        Select Case Name
            Case "DeviceModel"
                Return "SM1WC2024OUT"
            Case "VersionOld"
                Return VersionOld
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing

        End Select
    End Function

    ''' <summary>
    ''' Reports VarMon (as Int16), Value, PolledValueAcquired, Interval and ValueIsValid for the
    ''' eight supported variables. Unknown properties, other variables and any exception during the
    ''' lookup all give Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        Try
            Dim v As CALRAVEL.Vars.Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(v.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                    VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                    Select Case PropName
                        Case "VarMon"
                            Return CType(v.VarMon, Int16)
                        Case "Value"
                            Return v.Value
                        Case "PolledValueAcquired"
                            Return v.PolledValueAcquired
                        Case "Interval"
                            Return v.Interval
                        Case "ValueIsValid"
                            Return v.ValueIsValid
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
    ''' Only the relay variables accept changes, and only to VarMon (converted through CShort) and
    ''' Interval. Other variables or properties are ignored, and conversion or lookup errors are
    ''' swallowed, so a failed set leaves no trace.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

        Try
            Dim v As CALRAVEL.Vars.Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(v.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                    Select Case PropName
                        Case "VarMon"
                            v.VarMon = CType(CShort(Value), CALRAVEL.Vars.VAR_MON)
                        Case "Interval"
                            v.Interval = CType(Value, Double)
                    End Select
            End Select
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads the named variable with an empty argument list if it is one of the eight supported
    ''' variables; otherwise returns Nothing without queuing anything.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim v As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, _
                VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                Return v.Read(New Collections.ArrayList)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Wraps the value as the only argument, so a relay write reaches NetRequest through the packed
    ''' byte-array form. The firmware version and unsupported variables return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim v As Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS _
                , VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
                Dim args As New ArrayList
                args.Add(Value)
                Return v.Write(args)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' One TheVarAddress instance is reused: ID and EnumID are set just before each Add, so every
    ''' Add must come right after its own two assignments. All eight variables take the driver's
    ''' short-operation protocol defaults. In simulation only the config is assigned and no
    ''' variables are registered.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)


        Dim cfg As New CALRAVEL.Vars.VarConfig
        With MyBase.Parent.Parent.Driver
            Dim DefaultProtocolConfig As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultShortOperation
            Dim DefaultProtocolSAS As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultLongOperation
            If TheVarAddress.NetConfig.Simulating = False Then

                cfg.DataloggerSupported = False
                TheVarAddress.VarConfig = cfg




                'A
                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
                Dim A As Var = MyBase._vars.Add(Me, TheVarAddress)
                A.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)
                CType(A, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'B
                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
                MyBase._vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                'C
                TheVarAddress.ID = VARS_SM1W.VAR_RELE_1.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_RELE_1)
                Dim C As Var = MyBase._vars.Add(Me, TheVarAddress)
                C.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                ' Serial number, relays, output parameters and address use CHANGE_REASON
                ' behaviour; firmware keeps the default.
                CType(C, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'D
                TheVarAddress.ID = VARS_SM1W.VAR_RELE_2.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_RELE_2)
                Dim D As Var = MyBase._vars.Add(Me, TheVarAddress)
                D.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                CType(D, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'E
                TheVarAddress.ID = VARS_SM1W.VAR_RELE_3.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_RELE_3)
                Dim E As Var = MyBase._vars.Add(Me, TheVarAddress)
                E.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                CType(E, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'F
                TheVarAddress.ID = VARS_SM1W.VAR_RELE_4.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_RELE_4)
                Dim F As Var = MyBase._vars.Add(Me, TheVarAddress)
                F.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                CType(F, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'G 
                TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_OUT_PARAMS)
                Dim G As Var = MyBase._vars.Add(Me, TheVarAddress)
                G.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                CType(G, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)

                'H 
                TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
                TheVarAddress.EnumID = CInt(VARS_SM1W.VAR_ADDRESS)
                Dim H As Var = MyBase._vars.Add(Me, TheVarAddress)
                H.ProtocolConfig.GetValuesFrom(DefaultProtocolConfig)

                CType(H, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.CHANGE_REASON)
            Else
                cfg.DataloggerSupported = False
                TheVarAddress.VarConfig = cfg


            End If
        End With
    End Sub
    ''' <summary>
    ''' The device type, model and origin are set before InitBase runs. COM and RS485_M1 ports get
    ''' 4800 baud and SERVERCOM ports get 9600 baud, both 8N1; any other port type keeps its
    ''' existing settings.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Me._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.SM1W_DEVICE
        MyBase._deviceModel = CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.DEVICE_MODEL_SM1W.DM_C2024O.ToString
        MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_C2024O
        MyBase._deviceOrigin = CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
        Dim n As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig


        If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_COM Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_RS485_M1 Then
            Dim sm1wcomm As New ZabutLegacy.Castiddana.COMMSettings(4800, 8, Parity.None, StopBits.One)
            n.Port.Settings = sm1wcomm.ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_SERVERCOM Then
            Dim sm1wcomm As New ZabutLegacy.Castiddana.COMMSettings(9600, 8, Parity.None, StopBits.One)
            n.Port.Settings = sm1wcomm.ToString
        End If
        TheVarAddress.NetConfig = n


        MyBase.InitBase(TheParent, TheVarAddress)
        ' The name is the fixed model text followed directly by the friendly address.
        Me.Name = "Smart1 Wired C202_4OUT" & TheVarAddress.FullFriendlyAddress

    End Sub

End Class
