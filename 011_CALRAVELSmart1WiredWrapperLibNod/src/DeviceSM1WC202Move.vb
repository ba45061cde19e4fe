' Maps the VARS_SM1W variables of one device onto driver requests and turns the replies back into
' variable values. ReadVar and WriteVar check the variable and queue a TaskSM1W at normal
' priority. NetRequest receives a TaskCommand and dispatches on its action and variable to a Read
' or Write helper, which fills cmd.Args, calls cmd.DriverRequest and decodes cmd.RtnArgs; the
' result is then stored with SetVarValueByNetRequestEx. ReadTasksAreLinked groups reads that one
' request answers together. CreateVars registers the variables unless the address is simulating,
' and the name-based Get, Set and Execute members expose them, converting the alarm value to and
' from bytes.
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports ZabutLegacy
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks

''' <summary>
''' Extends the inherited device with alarm-delay and sensor-type variables, carried by the command
''' pairs &amp;H64/&amp;H65 and &amp;H66/&amp;H67, and restates which variables each entry point
''' accepts.
''' </summary>
Public Class DeviceSM1WC202Move
    Inherits DeviceSM1WC2022I2O

#Region "Overridables"

    ''' <summary>
    ''' Decides whether two queued tasks can be served by one device read. Both must be READ or
    ''' NET_REQUEST. They are linked when they target the same variable or two variables of one
    ''' group: NetRequest answers INPUTBYTE, INPUTBIT_1 and INPUTBIT_2 from a single
    ''' ReadInputsStatus call, and RELE_1 and RELE_2 from a single ReadReleStatus call. For example,
    ''' READ of INPUTBIT_1 with NET_REQUEST of INPUTBYTE gives True, while INPUTBIT_1 with RELE_2
    ''' gives False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READ _
             , TASK_ACTION.NET_REQUEST
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ _
                     , TASK_ACTION.NET_REQUEST 'for now ok
                    Case Else
                        Return False
                End Select
                Dim v1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                Dim v2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                If v1 = v2 Then
                    Return True
                Else
                    Select Case v1
                        Case VARS_SM1W.VAR_INPUTBYTE _
                         , VARS_SM1W.VAR_INPUTBIT_1 _
                         , VARS_SM1W.VAR_INPUTBIT_2
                            ' When v2 is outside the input group nothing returns here; control
                            ' leaves both Select blocks and reaches the final Return False.
                            If v2 = VARS_SM1W.VAR_INPUTBYTE _
                             OrElse v2 = VARS_SM1W.VAR_INPUTBIT_1 _
                             OrElse v2 = VARS_SM1W.VAR_INPUTBIT_2 _
                             Then Return True
                        Case VARS_SM1W.VAR_RELE_1 _
                         , VARS_SM1W.VAR_RELE_2
                            If v2 = VARS_SM1W.VAR_RELE_1 _
                             OrElse v2 = VARS_SM1W.VAR_RELE_2 _
                             Then Return True
                        Case Else
                            Return False
                    End Select
                End If
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Accepts only the listed variables; any other, VAR_MODEL included, throws
    ''' NET_REQUEST_UNDEFINED_VAR before a task is built. The READ task is bound to the driver two
    ''' levels up the parent chain, and the TaskAsyncResult from TaskAdd is returned to the caller.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim t As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER _
                , VARS_SM1W.VAR_FIRMWARE_VERSION _
                , VARS_SM1W.VAR_INPUTBYTE _
                , VARS_SM1W.VAR_INPUTBIT_1 _
                , VARS_SM1W.VAR_INPUTBIT_2 _
                , VARS_SM1W.VAR_RELE_1 _
                , VARS_SM1W.VAR_RELE_2 _
                , VARS_SM1W.VAR_OUT_PARAMS _
                , VARS_SM1W.VAR_ADDRESS _
                , VARS_SM1W.VAR_SENSOR_TYPE _
                , VARS_SM1W.VAR_ALARMS
                t = New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NET_REQUEST_UNDEFINED_VAR, "ReadVar undefined Var")
        End Select
        ' TaskAdd is reached only with t assigned, because every variable outside the list throws
        ' first.
        Return TaskAdd(t, Calcara.TASK_PRIORITY.NORMAL)
    End Function

    ''' <summary>
    ''' Same pattern as ReadVar for WRITE tasks, with a narrower list: firmware version and the
    ''' three input variables cannot be written and throw NET_REQUEST_UNDEFINED_VAR.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim t As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER _
                 , VARS_SM1W.VAR_RELE_1 _
                 , VARS_SM1W.VAR_RELE_2 _
                 , VARS_SM1W.VAR_OUT_PARAMS _
                 , VARS_SM1W.VAR_ADDRESS _
                 , VARS_SM1W.VAR_SENSOR_TYPE _
                 , VARS_SM1W.VAR_ALARMS
                t = New TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NET_REQUEST_UNDEFINED_VAR, "WriteVar - invalid variable")
        End Select
        Return TaskAdd(t, Calcara.TASK_PRIORITY.NORMAL)
    End Function

    Protected Overrides Sub VarIsChanged(var As CALRAVEL.Vars.Var, reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Performs the device exchange for a queued command. READ and NET_REQUEST share one branch,
    ''' WRITE has its own, and any other action throws. Each case calls a helper that talks to the
    ''' driver through cmd. It then publishes the result with SetVarValueByNetRequestEx, in some
    ''' cases for sibling variables as well.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = CType(args.Command, TaskCommand)
        Select Case cmd.Action
            Case TASK_ACTION.READ, TASK_ACTION.NET_REQUEST
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_MODEL
                        Dim Model As String = String.Empty
                        ReadModel(cmd, Model)
                        SetVarValueByNetRequestEx(cmd.Var, Model)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim Firmware As String = String.Empty
                        ReadFirmware(cmd, Firmware)
                        SetVarValueByNetRequestEx(cmd.Var, Firmware)
                        ' This branch only ever sets these flags to True and never clears them, so
                        ' a later read reporting another version leaves them as they were.
                        If Firmware = "02.00" Then Version0200 = True
                        If Firmware = "02.01" Or Firmware = "02.10" Then VersionOld = True
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim sn As String = String.Empty
                        ReadSerialNumber(cmd, sn)
                        SetVarValueByNetRequestEx(cmd.Var, sn)

                    Case VARS_SM1W.VAR_ADDRESS
                        Dim addr As Integer = 0
                        ReadAddr(cmd, addr)
                        SetVarValueByNetRequestEx(cmd.Var, addr)

                    ' One ReadInputsStatus call refreshes all three input variables whichever was
                    ' requested, which is why ReadTasksAreLinked groups them. Bits must hold at
                    ' least two entries or the indexing below throws.
                    Case VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2
                        Dim Inputs As Byte = 0
                        Dim Bits() As Boolean = Nothing
                        ReadInputsStatus(cmd, Inputs, Bits)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBYTE, Inputs)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_1, Bits(0))
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_2, Bits(1))

                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim Uscite As Byte() = Nothing
                        ReadUscite(cmd, Uscite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, Uscite)
                    ' Both relay states come from a single ReadReleStatus call and both variables
                    ' are updated, matching the relay group in ReadTasksAreLinked.
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2

                        Dim Stato_Rele1 As Boolean = False
                        Dim Stato_Rele2 As Boolean = False
                        ReadReleStatus(cmd, Stato_Rele1, Stato_Rele2)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_1, Stato_Rele1)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_RELE_2, Stato_Rele2)

                    Case VARS_SM1W.VAR_ALARMS
                        ' A fresh delay object is filled in place by ReadAlarms and then stored as
                        ' the variable value.
                        Dim AL As New C202Move_Delay
                        ReadAlarms(cmd, AL)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ALARMS, AL)

                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        Dim ST As C202MOVE_DEVTYPE
                        ReadSensorType(cmd, ST)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SENSOR_TYPE, ST)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NET_REQUEST_UNDEFINED_VAR, "undefined Var")
                End Select
            Case TASK_ACTION.WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' When simulating, the serial number is neither written nor stored and the
                        ' variable keeps its value; Exit Select skips the rest of this case.
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Select
                        Dim sn As String

                        sn = cmd.Args(0).ToString
                        WriteSerialNumber(cmd, sn)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)
                    Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2
                        Dim Stato_presente As Boolean = False
                        Dim Uscita As Byte
                        ' Output index sent to the device: 0 for RELE_1 and 1 for RELE_2.
                        If CType(cmd.Var.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_RELE_1 Then Uscita = 0 Else Uscita = 1
                        Dim Stato_futuro As Boolean = False
                        Dim Secondi As UInt16 = 0
                        ' Arguments arrive either packed in one byte array or as three separate
                        ' values. In the packed form, byte 0 is the present state and byte 1 the
                        ' future state (any nonzero byte becomes True). Bytes 2 and 3 hold the
                        ' seconds, read by BitConverter in machine byte order. For example, {1, 0,
                        ' &H2C, &H1} on a little-endian machine gives True, False and 300 seconds.
                        ' The array needs at least four bytes.
                        If cmd.Args.Count = 1 Then
                            Dim B() As Byte = CType(cmd.Args(0), Byte())
                            Stato_presente = CType(B(0), Boolean)
                            Stato_futuro = CType(B(1), Boolean)
                            Secondi = CType(BitConverter.ToUInt16(B, 2), UInt16)
                        Else
                            Stato_presente = CBool(cmd.Args(0))
                            Stato_futuro = CBool(cmd.Args(1))
                            ' In the unpacked form, CType to UInt16 throws if the third argument
                            ' is negative or above 65535.
                            Secondi = CType(cmd.Args(2), UInt16)
                        End If
                        Dim Minuti As Byte = CType(Secondi / 100, Byte)
                        ' The seconds are passed as the two bytes from BitConverter.GetBytes,
                        ' again in machine byte order. Only the present state is stored in the
                        ' variable.
                        WriteReleStatus(cmd, Uscita, Stato_presente, Stato_futuro, BitConverter.GetBytes(Secondi))
                        SetVarValueByNetRequestEx(cmd.Var, Stato_presente)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' The output parameter bytes are sent by SetOutState, and the same array
                        ' is stored as the new value.
                        Dim TW() As Byte = CType(cmd.Args(0), Byte())
                        SetOutState(TW, cmd)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, TW)

                    Case VARS_SM1W.VAR_ADDRESS
                        ' CInt accepts any value convertible to Integer, such as a numeric string,
                        ' and throws otherwise.
                        Dim State As Integer = CInt(cmd.Args(0))
                        WriteAddr(cmd, State)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, State)

                    Case VARS_SM1W.VAR_ALARMS

                        ' The argument must already be a C202Move_Delay. ExecuteVarWrite
                        ' deserializes its byte input into an object before calling Write.
                        Dim al As C202Move_Delay = CType(cmd.Args(0), C202Move_Delay)
                        WriteAlarms(cmd, al)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ALARMS, al)
                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        Dim ST As C202MOVE_DEVTYPE = CType(cmd.Args(0), C202MOVE_DEVTYPE)
                        WriteSensorType(cmd, ST)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SENSOR_TYPE, ST)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NET_REQUEST_UNDEFINED_VAR, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NET_REQUEST_UNDEFINED_VAR, "undefined Action")
        End Select
    End Sub

    ''' <summary>
    ''' Sends command bytes &amp;H66, &amp;H0 as the only argument, replacing whatever cmd.Args
    ''' held. It decodes the first four reply bytes as two little-endian 16-bit delays. For example,
    ''' a reply starting {&amp;H2C, &amp;H1, &amp;HA, &amp;H0} gives Delay1 = 44 + 1*256 = 300 and
    ''' Delay2 = 10. A reply shorter than four bytes throws on indexing.
    ''' </summary>
    Protected Overridable Sub ReadAlarms(ByVal cmd As TaskCommand, ByRef Al As C202Move_Delay)
        Dim B() As Byte = {&H66, &H0}

        cmd.Args.Clear()
        cmd.Args.Add(B)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
        Dim Ris() As Byte = CType(cmd.RtnArgs(0), Byte())

        Al.Delay1 = Ris(0) + Ris(1) * 256
        Al.Delay2 = Ris(2) + Ris(3) * 256
    End Sub

    ''' <summary>
    ''' Uses command &amp;H64, &amp;H0. The first reply byte is cast straight to C202MOVE_DEVTYPE,
    ''' so a byte outside 0 to 3 yields an undefined enum value rather than an error.
    ''' </summary>
    Protected Overridable Sub ReadSensorType(ByVal cmd As TaskCommand, ByRef ST As C202MOVE_DEVTYPE)
        Dim B() As Byte = {&H64, &H0}

        cmd.Args.Clear()
        cmd.Args.Add(B)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))

        Dim Ris() As Byte = CType(cmd.RtnArgs(0), Byte())
        ST = CType(Ris(0), C202MOVE_DEVTYPE)
    End Sub

    ''' <summary>
    ''' Counterpart of ReadAlarms: sends command &amp;H67, &amp;H0 followed by each delay as low
    ''' byte then high byte, the layout ReadAlarms decodes. For example, Delay1 = 300 is sent as 44,
    ''' 1. Each delay must be between 0 and 65535; a larger or negative value makes a CType to Byte
    ''' overflow and throw under VB's default overflow checking.
    ''' </summary>
    Protected Overridable Sub WriteAlarms(ByVal cmd As TaskCommand, ByVal Al As C202Move_Delay)
        Dim dea As New Calcara.TaskCommandEventArgs(cmd)
        Dim B() As Byte = {&H67, &H0}
        Dim DLY(3) As Byte
        DLY(0) = CType(Al.Delay1 Mod 256, Byte)
        DLY(1) = CType(Al.Delay1 \ 256, Byte)
        DLY(2) = CType(Al.Delay2 Mod 256, Byte)
        DLY(3) = CType(Al.Delay2 \ 256, Byte)

        cmd.Args.Clear()
        cmd.Args.Add(B)
        cmd.Args.Add(DLY)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))

    End Sub

    ''' <summary>
    ''' Counterpart of ReadSensorType: sends command &amp;H65, &amp;H0 followed by one byte holding
    ''' the enum value, which is 0 to 3 for the defined members.
    ''' </summary>
    Protected Overridable Sub WriteSensorType(ByVal cmd As TaskCommand, ByVal ST As C202MOVE_DEVTYPE)
        Dim dea As New Calcara.TaskCommandEventArgs(cmd)
        Dim B() As Byte = {&H65, &H0}
        Dim Tipo(0) As Byte
        Tipo(0) = CType(ST, Byte)

        cmd.Args.Clear()
        cmd.Args.Add(B)
        cmd.Args.Add(Tipo)
        cmd.DriverRequest(New Calcara.TaskCommandEventArgs(cmd))
    End Sub

#End Region

#Region "Window"

    ''' <summary>
    ''' Each access calls LoadWindow and Init again with this device as both owner arguments;
    ''' nothing is cached here.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim w As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", _
            "fSM1WC202DIG")
            w.Init("", Me, Me)
            Return w
        End Get
    End Property

#End Region

#Region "Utils"

    ''' <summary>
    ''' Sensor types exchanged with the device as a single byte by ReadSensorType and
    ''' WriteSensorType.
    ''' </summary>
    Public Enum C202MOVE_DEVTYPE As Integer
        DT_2I2O = 0
        DT_4I = 1
        DT_4O = 2
        DT_MOVE = 3
    End Enum

#End Region

#Region "log methods"

    ''' <summary>
    ''' Answers three fixed names for logging, and any other name gives Nothing. DeviceModel is a
    ''' constant string, not the value read into VAR_MODEL.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WC202MOVE"
            Case "VersionOld"
                Return VersionOld
            Case "AddressDriver"
                Return Me.Address
        End Select
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
    End Sub

    ''' <summary>
    ''' Returns one property of a named variable. VAR_INPUTBYTE and VAR_MODEL are not in the list
    ''' and give Nothing, as do unknown property names. Any exception, such as a failed variable
    ''' lookup, is swallowed and also gives Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim TheVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)

            Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER _
                        , VARS_SM1W.VAR_FIRMWARE_VERSION _
                        , VARS_SM1W.VAR_INPUTBIT_1 _
                        , VARS_SM1W.VAR_INPUTBIT_2 _
                        , VARS_SM1W.VAR_RELE_1 _
                        , VARS_SM1W.VAR_RELE_2 _
                        , VARS_SM1W.VAR_OUT_PARAMS _
                        , VARS_SM1W.VAR_ADDRESS _
                        , VARS_SM1W.VAR_SENSOR_TYPE _
                        , VARS_SM1W.VAR_ALARMS
                    Select Case PropName
                        Case "VarMon"
                            Return CType(TheVar.VarMon, Short)
                        Case "Value"
                            ' The alarm value is a C202Move_Delay object, so it is handed out as
                            ' bytes from BinSerializeEx; ExecuteVarWrite performs the reverse
                            ' conversion.
                            If CType(TheVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_ALARMS Then
                                Return BinSerializeEx.ObjectToBytes(TheVar.Value)
                            Else
                                Return TheVar.Value
                            End If
                        Case "PolledValueAcquired"
                            Return TheVar.PolledValueAcquired
                        Case "Interval"
                            Return TheVar.Interval
                        Case "ValueIsValid"
                            Return TheVar.ValueIsValid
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
    ''' Only the relay and input variables accept changes, and only to VarMon (a Short converted to
    ''' VAR_MON) and Interval (a Double). Other variables and property names are ignored, and
    ''' conversion or lookup errors are swallowed without notice.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try
            Dim TheVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
            Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2 _
                    , VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2
                    Select Case PropName
                        Case "VarMon"
                            TheVar.VarMon = CType(CType(Value, Short), VAR_MON)
                        Case "Interval"
                            TheVar.Interval = CType(Value, Double)
                    End Select
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts a read with an empty argument list for the listed variables and returns its result;
    ''' VAR_INPUTBYTE and VAR_MODEL give Nothing. Unlike GetVarProp this has no Try, so an exception
    ''' from the lookup reaches the caller.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(VarName As String) As Calcara.TaskAsyncResult
        Dim tar As Calcara.TaskAsyncResult
        Dim TheVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
        Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER _
              , VARS_SM1W.VAR_FIRMWARE_VERSION _
              , VARS_SM1W.VAR_INPUTBIT_1 _
              , VARS_SM1W.VAR_INPUTBIT_2 _
              , VARS_SM1W.VAR_RELE_1 _
              , VARS_SM1W.VAR_RELE_2 _
              , VARS_SM1W.VAR_OUT_PARAMS _
              , VARS_SM1W.VAR_ADDRESS _
              , VARS_SM1W.VAR_SENSOR_TYPE _
              , VARS_SM1W.VAR_ALARMS
                tar = TheVar.Read(New ArrayList)
            Case Else
                tar = Nothing
        End Select
        Return tar
    End Function

    ''' <summary>
    ''' Wraps the value in a one-element argument list and starts a write; variables outside the
    ''' list give Nothing. The alarm variable expects serialized bytes, the same form GetVarProp
    ''' returns for its Value.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As Calcara.TaskAsyncResult
        Dim tar As Calcara.TaskAsyncResult
        Dim TheVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
        Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER _
                 , VARS_SM1W.VAR_INPUTBIT_1 _
                 , VARS_SM1W.VAR_INPUTBIT_2 _
                 , VARS_SM1W.VAR_RELE_1 _
                 , VARS_SM1W.VAR_RELE_2 _
                 , VARS_SM1W.VAR_OUT_PARAMS _
                 , VARS_SM1W.VAR_ADDRESS _
                 , VARS_SM1W.VAR_SENSOR_TYPE _
                 , VARS_SM1W.VAR_ALARMS
                Dim al As New ArrayList

                If CType(TheVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_ALARMS Then
                    al.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    al.Add(Value)
                End If
                tar = TheVar.Write(al)
            Case Else
                tar = Nothing
        End Select
        Return tar
    End Function

#End Region

#Region "addressing block varlist"

    ''' <summary>
    ''' Registers the device variables on a real address; a simulating address gets none from this
    ''' method. Every variable takes its protocol settings from the driver's default short
    ''' operation. The address is given a VarConfig with datalogging disabled before any variable is
    ''' added from it.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim varcfg As New CALRAVEL.Vars.VarConfig
        Dim proCfgSh, proCfgLo As ProtocolConfig
        With Parent.Parent.Driver
            proCfgSh = .DefaultShortOperation
            proCfgLo = .DefaultLongOperation
        End With
        If Not TheVarAddress.NetConfig.Simulating Then
            varcfg.DataloggerSupported = False
            TheVarAddress.VarConfig = varcfg

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            ' The one address object is reused: ID is set to the enum member's name and EnumID to
            ' its value just before each Add. EnumID is the value every dispatch in this class
            ' casts back to VARS_SM1W.
            Dim varSerial As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varSerial.ProtocolConfig.GetValuesFrom(proCfgSh)
            ' The behaviour setter is reached only through the iVarToDriver interface, so the Var
            ' is cast to it first.
            CType(varSerial, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proCfgSh)

            TheVarAddress.ID = VARS_SM1W.VAR_INPUTBYTE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBYTE
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proCfgSh)

            TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_1.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_1
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proCfgSh)

            TheVarAddress.ID = VARS_SM1W.VAR_INPUTBIT_2.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBIT_2
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proCfgSh)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_1.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1
            Dim varRele1 As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varRele1.ProtocolConfig.GetValuesFrom(proCfgSh)
            ' Serial number, relays, output parameters, address, alarms and sensor type get
            ' SET_VAR_VALUE_AFTER_NET_REQUEST. Firmware and inputs keep the default behaviour.
            CType(varRele1, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_RELE_2.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_2
            Dim varRele2 As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varRele2.ProtocolConfig.GetValuesFrom(proCfgSh)
            CType(varRele2, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
            Dim varOutParams As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varOutParams.ProtocolConfig.GetValuesFrom(proCfgSh)
            CType(varOutParams, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
            Dim varAddress As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varAddress.ProtocolConfig.GetValuesFrom(proCfgSh)
            CType(varAddress, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_ALARMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ALARMS
            Dim varAlarms As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varAlarms.ProtocolConfig.GetValuesFrom(proCfgSh)
            CType(varAlarms, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)

            TheVarAddress.ID = VARS_SM1W.VAR_SENSOR_TYPE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SENSOR_TYPE
            Dim varSensorType As CALRAVEL.Vars.Var = _vars.Add(Me, TheVarAddress)
            varSensorType.ProtocolConfig.GetValuesFrom(proCfgSh)
            CType(varSensorType, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.SET_VAR_VALUE_AFTER_NET_REQUEST)
        End If
    End Sub

#End Region

End Class
