' Serves an SM1W wired URT unit that exposes serial number, firmware version, temperature,
' relative humidity, dew point and heater status as variables. CreateVars registers these six vars
' as real or simulated ones, and ReadVar queues a READVARS TaskSM1W for any of them. The base's
' task machinery then hands each command to NetRequest, which does the exchange and stores results
' through SetVarValueByNetRequestEx. One exchange returns all four climate values, so
' ReadTasksAreLinked reports those reads as linked. Init picks the device identity and serial
' speed before InitBase runs.
Imports System.Threading
Imports CALRAVEL.Smart1.Wired.WrapperLib
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Devices
Imports ZabutLegacy.Agnesone
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Simulate.Vars
Imports ZabutLegacy.Marianne
Imports CALRAVEL.Collections
Imports CALRAVEL.FromXML
Imports System.IO.Ports

Public Class DeviceSM1WURT
    Inherits DeviceSM1W

#Region " devices requests "

    ''' <summary>
    ''' Returns True only when both tasks are READVARS or WRITEVARS and they either address the same
    ''' var or both address one of the four climate vars. For example, temperature with dew point
    ''' gives True, while serial number with firmware version gives False because they differ and
    ''' are outside the climate group.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READVARS, TASK_ACTION.WRITEVARS
                Select Case task2.Command.Action
                    Case TASK_ACTION.READVARS, TASK_ACTION.WRITEVARS
                    ' The empty Case lets read/write on task2 fall through to the var comparison;
                    ' any other action on task2 ends the check with False.
                    Case Else
                        Return False
                End Select
                Dim vi As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                Dim vj As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                If (vi = vj) Then Return True
                Select Case vi
                    ' The four climate vars form one group because NetRequest fills all of them
                    ' from a single ReadOgniC call.
                    Case VARS_SM1W.VAR_URT_TEMPERATURE, _
                         VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
                         VARS_SM1W.VAR_URT_DEWPOINT, _
                         VARS_SM1W.VAR_URT_HEATHER_STATUS

                        Select Case vj
                            Case VARS_SM1W.VAR_URT_TEMPERATURE, _
                                 VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
                                 VARS_SM1W.VAR_URT_DEWPOINT, _
                                 VARS_SM1W.VAR_URT_HEATHER_STATUS
                                Return True
                        End Select

                End Select
        End Select
        ' Reached when task1 is not a read/write or the two vars differ outside the climate group.
        Return False
    End Function

#End Region

#Region " devices requests wired "

    ''' <summary>
    ''' Accepts only the six vars that CreateVars registers and throws for any other EnumID. The
    ''' task carries the READVARS action, the driver two levels up the parent chain, this device,
    ''' the var and the caller's args. The returned TaskAsyncResult comes straight from TaskAdd at
    ''' normal priority.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_FIRMWARE_VERSION, _
                 VARS_SM1W.VAR_URT_TEMPERATURE, _
                 VARS_SM1W.VAR_URT_DEWPOINT, _
                 VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
                 VARS_SM1W.VAR_URT_HEATHER_STATUS

                Dim task As TaskSM1W = New TaskSM1W(TASK_ACTION.READVARS, Me._parent.Parent.Driver, Me, [var], args)
                Return MyBase.TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.UNKNOWN_ERROR, "ReadVar undefined Var")
        End Select
    End Function

    Protected Overrides Function WriteVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Protected Overrides Sub VarIsChanged(ByVal [var] As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Runs the actual exchange for a queued command, switching first on the action and then on the
    ''' var's EnumID.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
        Select Case cmd.Action
            Case TASK_ACTION.READVARS, TASK_ACTION.WRITEVARS
                Dim theVar As VARS_SM1W = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                Select Case theVar

                    Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                         VARS_SM1W.VAR_FIRMWARE_VERSION

                        ' Starts empty and is handed to the read call; whatever it holds
                        ' afterwards becomes the value of the requested var.
                        Dim value As String = String.Empty
                        If theVar = VARS_SM1W.VAR_SERIAL_NUMBER Then
                            Me.ReadSerialNumber(cmd, value)
                        Else
                            Me.ReadFirmware(cmd, value)
                        End If
                        MyBase.SetVarValueByNetRequestEx(cmd.Var, value)
                        Return

                    Case VARS_SM1W.VAR_URT_TEMPERATURE, _
                         VARS_SM1W.VAR_URT_DEWPOINT, _
                         VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _
                         VARS_SM1W.VAR_URT_HEATHER_STATUS

                        Dim _temperature As Single
                        Dim _relativeHumidity As Single
                        Dim _dewPoint As Single
                        Dim _heatherStatus As Boolean
                        ' One request yields all four climate values, whichever of them the
                        ' command asked for.
                        Me.ReadOgniC(cmd, _temperature, _relativeHumidity, _dewPoint, _heatherStatus)
                        ' These calls set vars by EnumID rather than through cmd.Var, so a read of
                        ' any one climate var refreshes all four.
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, _temperature)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, _relativeHumidity)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_DEWPOINT, _dewPoint)
                        MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_HEATHER_STATUS, _heatherStatus)
                        Return

                    Case Else
                        ' Any var outside the six known ones ends the request with an exception.
                        Throw New CALRAVELException(CALRAVEL_ERR.UNKNOWN_ERROR, "undefined Var")
                End Select

            Case Else
                ' Actions other than read or write are rejected here as well.
                Throw New CALRAVELException(CALRAVEL_ERR.UNKNOWN_ERROR, "undefined Action")
        End Select
    End Sub

#Region " layer bytes "

    ''' <summary>
    ''' Sends one read request keyed on the temperature var and decodes the reply held in the
    ''' command's first return argument. Bytes 0 to 3 hold the temperature in PIC float form, bytes
    ''' 4 to 7 the relative humidity, and byte 8 the heater status, so the reply must be at least
    ''' nine bytes long. The dew point is not read from the device; it is computed here from the
    ''' other two values.
    ''' </summary>
    Private Sub ReadOgniC(ByVal cmd As CALRAVEL.Tasks.TaskCommand, _
                          ByRef temperature As Single, _
                          ByRef relativeHumidity As Single, _
                          ByRef dewPoint As Single, _
                          ByRef heatherStatus As Boolean)
        ' Upper bound 3 gives four bytes, indices 0 to 3, one PIC float each.
        Dim tempTemp(3) As Byte
        Dim tempHumid(3) As Byte

        MyBase.SimpleReadRequest(VARS_SM1W.VAR_URT_TEMPERATURE, cmd)
        Dim result() As Byte = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        ' Splits the reply in one pass: at i = 0 it copies result(0) and result(4), and at i = 3
        ' it copies result(3) and result(7).
        For i As Integer = 0 To 3
            tempTemp(i) = result(i)
            tempHumid(i) = result(i + 4)
        Next

        ' Uses the shared CommonSM1W.Value instance; setting cs to Nothing afterwards clears only
        ' this local reference.
        Dim cs As CommonSM1W = CommonSM1W.Value
        temperature = cs.PicFloattoPC(tempTemp)
        relativeHumidity = cs.PicFloattoPC(tempHumid)
        ' Derives dewPoint from humidity and temperature through its third, by-reference argument.
        cs.DewPointOf(relativeHumidity, temperature, dewPoint)
        cs = Nothing

        ' Any nonzero byte counts as True and only 0 counts as False.
        heatherStatus = Not (result(8) = 0)
    End Sub

#End Region

#End Region

#Region " client requests "

    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property

#End Region

#Region " devices ole "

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

    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Return Nothing
    End Function

#End Region

#Region " devices vars "

    ''' <summary>
    ''' Registers the same six vars in a fixed order and reuses the single TheVarAddress object,
    ''' rewriting its ID and EnumID before each registration. Neither branch supports datalogging.
    ''' On a real link, every var takes the default short-operation protocol config. When
    ''' simulating, each var becomes a SimVarAnalog; serial number and firmware take the
    ''' short-operation config and the four climate vars take the long-operation one.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        'prepare config var
        Dim vc As New VarConfig

        Dim drv As Driver = Me.Parent.Parent.Driver
        Dim DefShortOpPrtCfg As ProtocolConfig = drv.DefaultShortOperation
        Dim DefLongOpPrtCfg As ProtocolConfig = drv.DefaultLongOperation
        If Not (TheVarAddress.NetConfig.Simulating) Then

            '--------------------------------------------
            '------------var storiche-------------------
            vc.DataloggerSupported = False
            '--------------------------------------------
            TheVarAddress.VarConfig = vc

            ' ID is the enum name as text, while EnumID is the enum value that ReadVar, NetRequest
            ' and ReadTasksAreLinked switch on.
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            ' Adds the var built from the address as it stands now, then copies the
            ' short-operation protocol settings into that var.
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_HEATHER_STATUS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_HEATHER_STATUS
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg)

        Else
            '--------------------------------------------
            '------------var storiche-------------------
            vc.DataloggerSupported = False
            '--------------------------------------------
            TheVarAddress.VarConfig = vc

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            ' The SimVarAnalog is built from the address in its current state, so ID and EnumID
            ' must be set before the constructor runs.
            Dim v As New SimVarAnalog(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg) : _vars.Add(v)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            v = New SimVarAnalog(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(DefShortOpPrtCfg) : _vars.Add(v)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_TEMPERATURE
            v = New SimVarAnalog(Me, TheVarAddress)
            ' The climate vars get the long-operation protocol config in simulation, unlike the
            ' real branch.
            v.ProtocolConfig.GetValuesFrom(DefLongOpPrtCfg) : _vars.Add(v)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_DEWPOINT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_DEWPOINT
            v = New SimVarAnalog(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(DefLongOpPrtCfg) : _vars.Add(v)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY
            v = New SimVarAnalog(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(DefLongOpPrtCfg) : _vars.Add(v)

            TheVarAddress.ID = VARS_SM1W.VAR_URT_HEATHER_STATUS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_URT_HEATHER_STATUS
            v = New SimVarAnalog(Me, TheVarAddress)
            v.ProtocolConfig.GetValuesFrom(DefLongOpPrtCfg) : _vars.Add(v)
        End If
    End Sub

#End Region

#Region " devices construction & destruction "

    ''' <summary>
    ''' Fixes type, model and origin first, then adjusts the port settings, then calls InitBase. The
    ''' name is set last, from the address's friendly form.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        Me._deviceType = DEVICE_TYPE.SMART1
        Me._deviceModel = DEVICE_MODEL_SM1W.DM_URT.ToString
        Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_URT
        Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        '------------ duplicazione netconfig temporanea da usare in questo metodo
        '------------ perchè .NetConfig è ReadOnly...
        Dim tempNetConfig As NetConfig = TheVarAddress.NetConfig
        ' USB and serial ports are set to 4800 baud, 8 data bits, no parity and one stop bit; WI
        ' ports use the same framing at 9600 baud. Any other port type keeps its existing
        ' settings.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.USB Or
           TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SERIAL Then
            tempNetConfig.Port.Settings = New COMMSettings(4800, 8, Parity.None, StopBits.One).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.WI Then
            tempNetConfig.Port.Settings = New COMMSettings(9600, 8, Parity.None, StopBits.One).ToString
        End If
        ' Puts the adjusted config back on the address before InitBase, so the base starts with
        ' the chosen port settings.
        TheVarAddress.NetConfig = tempNetConfig
        '---------------------------------------------------------------------------

        MyBase.InitBase(TheParent, TheVarAddress)

        MyBase.Name = "Smart1 Wired URT " & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class
