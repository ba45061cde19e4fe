' Adapts the Smart1 wired analog probe to the device framework. Init picks serial line settings by
' port type before calling InitBase, and CreateVars registers the probe's variables. ReadVar and
' WriteVar turn client requests into TaskSM1W tasks queued at normal priority. NetRequest receives
' a task command, dispatches on action and variable, performs the device read and stores the
' result with SetVarValueByNetRequestEx. The window, listener, log-var and var-property hooks
' return Nothing or do nothing.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.CALRAVELLib
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Tasks
Imports CALRAVEL.Commons
Imports CALRAVEL.Exceptions
Imports System.IO.Ports
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.Common

Partial Public Class DeviceSM1WProbe : Inherits DeviceSM1W

#Region "Overloads"
    ''' <summary>
    ''' Two tasks count as linked only when both are GET_VAR or REFRESH_VAR and their variables
    ''' share the same EnumID. For example, a GET_VAR and a REFRESH_VAR on EnumID 3 give True, while
    ''' any other action on either side falls through to False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.GET_VAR, TASK_ACTION.REFRESH_VAR
                Select Case task2.Command.Action
                    Case TASK_ACTION.GET_VAR, TASK_ACTION.REFRESH_VAR
                        If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then
                            Return True
                        End If
                    Case Else
                        Return False
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only serial number, firmware version and temperature are readable. Each read is wrapped in a
    ''' GET_VAR task on the parent's parent driver and queued, so the caller receives the task's
    ''' async result rather than the value itself.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim InstTask As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_TEMPERATURE
                InstTask = New TaskSM1W(TASK_ACTION.GET_VAR, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(InstTask, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ILLEGAL_ARGUMENT, "ReadVar undefined Var")
        End Select
    End Function
    ''' <summary>
    ''' Calibration parameters are the only writable variable; any other EnumID raises
    ''' ILLEGAL_ARGUMENT before a task is created.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim InstTask As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                InstTask = New TaskSM1W(TASK_ACTION.SET_VAR, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(InstTask, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ILLEGAL_ARGUMENT, "WriteVar - invalid variable")
        End Select
    End Function
    ''' <summary>
    ''' Variable change notifications are ignored by this device.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As Vars.Var, ByVal reason As Vars.VAR_CHANGED_REASON)
    End Sub
    ''' <summary>
    ''' Each read fills a local through the matching Read routine and then publishes it with
    ''' SetVarValueByNetRequestEx; an exception thrown by a read propagates before any value is set.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand
        Dim Temp As Single
        Dim fVersion As String
        Dim sNumber As String
        cmd = args.Command
        Select Case cmd.Action
            Case TASK_ACTION.GET_VAR, TASK_ACTION.REFRESH_VAR
                Select Case cmd.Var.Address.EnumID
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        fVersion = String.Empty
                        ReadFirmware(cmd, fVersion)
                        SetVarValueByNetRequestEx(cmd.Var, fVersion)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        sNumber = String.Empty
                        ReadSerialNumber(cmd, sNumber)
                        SetVarValueByNetRequestEx(cmd.Var, sNumber)
                    Case VARS_SM1W.VAR_TEMPERATURE
                        ReadTemperature(cmd, Temp)
                        SetVarValueByNetRequestEx(cmd.Var, Temp)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ILLEGAL_ARGUMENT, "undefined Var")
                End Select
            ' The inner Select has only Case Else, so a SET_VAR for any variable raises
            ' ILLEGAL_ARGUMENT here.
            Case TASK_ACTION.SET_VAR
                Select Case cmd.Var.Address.EnumID
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ILLEGAL_ARGUMENT, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ILLEGAL_ARGUMENT, "undefined Action")
        End Select
    End Sub
#End Region

#Region "Var Access"
#Region "Read"
    ''' <summary>
    ''' Sends a simple read for the temperature and expects cmd.RtnArgs(0) to hold a Byte array of
    ''' at least four bytes; a shorter array makes the copy loop throw IndexOutOfRangeException.
    ''' </summary>
    Private Sub ReadTemperature(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Temp As Single)
        SimpleReadRequest(VARS_SM1W.VAR_TEMPERATURE, cmd)
        Dim rtnBytes() As Byte = CType(cmd.RtnArgs(0), Byte())
        ' VB array bounds are inclusive, so this declares a four-byte buffer with indices 0 to 3,
        ' the size of one single-precision value.
        Dim tempBytes(3) As Byte
        Dim i As Short
        For i = 0 To 3
            tempBytes(i) = rtnBytes(i)
        Next
        ' CommonSM1W.Value.PicFloattoPC converts the four raw bytes into the Single returned
        ' through Temp; any bytes after index 3 are ignored.
        Temp = CommonSM1W.Value.PicFloattoPC(tempBytes)
    End Sub

#End Region
#End Region


#Region "Overriding API"

    ''' <summary>
    ''' No client listener or device window is provided; callers get Nothing.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance As iDeviceWindow
        Get
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' Access to log variables and variable properties by name is not supported: the getters and
    ''' ExecuteVarRead/ExecuteVarWrite return Nothing, and the setters discard the value.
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
    ''' Reuses the single TheVarAddress object, rewriting ID and EnumID before each registration.
    ''' Every variable created here takes its protocol values from the driver's
    ''' DefaultShortOperation and has datalogging disabled.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim varCfg1 As New VarConfig
        Dim driver1 As Driver = Parent.Parent.Driver
        Dim proto_config1 As ProtocolConfig = driver1.DefaultShortOperation
        Dim proto_config2 As ProtocolConfig = driver1.DefaultLongOperation
        Dim kId As Integer

        ' A real device registers four variables through _vars.Add(Me, address), with EnumIDs 1, 2
        ' and 3 and then 47 for the calibration parameters.
        If Not TheVarAddress.NetConfig.Simulating Then
            '«REAL DEVICE
            varCfg1.DataloggerSupported = False         'Datalogger is inactive
            TheVarAddress.VarConfig = varCfg1
            'VarAddress param
            kId = 1
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = kId
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proto_config1)
            kId += 1
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = kId
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proto_config1)
            kId += 1
            TheVarAddress.ID = VARS_SM1W.VAR_TEMPERATURE.ToString
            TheVarAddress.EnumID = kId
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proto_config1)
            kId = 47
            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
            TheVarAddress.EnumID = kId
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(proto_config1)
        Else
            ' In simulation each variable is a SimVarAnalog built from the current address and
            ' added directly. Only the three readable variables, EnumIDs 1 to 3, are created in
            ' this branch.
            varCfg1.DataloggerSupported = False         'Datalogger is inactive
            TheVarAddress.VarConfig = varCfg1
            'VarAddress param
            kId = 1
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = kId
            Dim myVar As New SimVarAnalog(Me, TheVarAddress)
            myVar.ProtocolConfig.GetValuesFrom(proto_config1)
            _vars.Add(myVar)
            kId += 1
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = kId
            myVar = New SimVarAnalog(Me, TheVarAddress)
            myVar.ProtocolConfig.GetValuesFrom(proto_config1)
            _vars.Add(myVar)
            kId += 1
            TheVarAddress.ID = VARS_SM1W.VAR_TEMPERATURE.ToString
            TheVarAddress.EnumID = kId
            myVar = New SimVarAnalog(Me, TheVarAddress)
            myVar.ProtocolConfig.GetValuesFrom(proto_config1)
            _vars.Add(myVar)
        End If
    End Sub

    ''' <summary>
    ''' The identity fields and port settings are set first, so they are already in place when
    ''' InitBase runs.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        _deviceType = DEVICE_TYPE.DT_ANALOG
        _deviceModel = DEVICE_MODEL_SM1W.DM_ANALOG_PROBE.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_ANALOG_PROBE
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
        '«Protocol config
        Dim netConfig1 As NetConfig
        netConfig1 = TheVarAddress.NetConfig
        ' COM and serial-server TCP ports use 4800 baud and USB uses 9600, both with 8 data bits,
        ' no parity and one stop bit. Any other port type keeps its existing Settings string.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TT_COM Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TT_SERIALSERVER_TCP Then
            netConfig1.Port.Settings = (New COMMSettings(4800, 8, Parity.None, StopBits.One)).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.TT_USB Then
            netConfig1.Port.Settings = (New COMMSettings(9600, 8, Parity.None, StopBits.One)).ToString
        End If
        TheVarAddress.NetConfig = netConfig1
        '«CALRAVELComponent init
        MyBase.InitBase(TheParent, TheVarAddress)

        ' The name is composed after InitBase, from the address's FullFriendlyAddress.
        MyBase.Name = "Smart1 Wired Analog Probe " & TheVarAddress.FullFriendlyAddress
    End Sub
    ''' <summary>
    ''' Termination does nothing for this device.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class
