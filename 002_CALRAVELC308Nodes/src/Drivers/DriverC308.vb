' Drives C308 loggers through one C308dotNet instance. Init sets the serial port number from the
' configured port address, Connect initializes the library and Disconnect disposes it. NetRequest
' takes each task command and dispatches on the action, then on the variable id in Args(0), then
' on the device model (B21 or B22). It calls the matching library method and puts the results into
' RtnArgs. A false return from the library is turned into a hardware error and the library's own
' exception is rethrown. The serializable status and mission classes are the records exchanged
' with those calls for each model.
Imports System.Net.Sockets
Imports Microsoft.Win32.SafeHandles
Imports System.Runtime.InteropServices
Imports PeldedorLegacy.Dorsara
Imports PeldedorLegacy.PeldedorFunctions.ZF
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Metabase
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers

Namespace Drivers


    ''' <summary>
    ''' Status record for B21 devices, used by the status, log, start/stop and clock-disable calls.
    ''' Its Mission object is created with it, so Mission is not Nothing after construction.
    ''' </summary>
    <Serializable()> _
    Public Class Status21New
        Public Mission As New MissionData21New
        Public RTCDate As Date
        Public IsClockEnabled As Boolean
        Public State() As Byte

    End Class

    ''' <summary>
    ''' Configuration block carried as Status22New.Config; it is created together with every
    ''' Status22New.
    ''' </summary>
    <Serializable()> _
    Public Class Config22New
        Public HighTemp As Integer
        Public LowTemp As Integer
        Public configByte As Byte
        Public hasHumidity As Integer
        Public useUmidityCalibration As Integer
        Public useTemperatureCalibration As Integer
        Public useTempCalforHumidity As Integer
        Public adDeviceBits As Integer
        Public adReferenceVoltage As Double
        Public humCoeffA As Double
        Public humCoeffB As Double
        Public humCoeffC As Double
        Public tempCoeffA As Double
        Public tempCoeffB As Double
        Public tempCoeffC As Double
    End Class

    ''' <summary>
    ''' Mission record for B22 devices, carried as Status22New.Mission and created with it.
    ''' </summary>
    <Serializable()> _
    Public Class MissionData22New ' questo per i dati del configuratore
        Public InProgress As Boolean
        Public UnixDate As Double
        Public FirstSampleDate As Date
        Public MissionSamples As Integer
        Public TotMissionSamples As Integer
        Public TotDeviceSamples As Integer
        Public MaxSamples As Integer
        Public RolloverOccurred As Boolean
        Public Rate As Integer
        Public Delay As Integer
        Public Rollover As Boolean
        Public TimeSync As Boolean
        Public tempEnabled As Boolean
        Public HighTempResolution As Boolean
        Public dataEnabled As Short 'flow o pressure (0 flow, 1 pressure)
        Public highDataResolution As Short
        Public highTempAlarm As Boolean
        Public lowTempAlarm As Boolean
        Public highDataAlarm As Short
        Public lowDataAlarm As Short
        Public tempAlarm As Short
        Public HighTemp As Single 'Valori DAC temperatura Alta
        Public LowTemp As Single 'Valori DAC temperatura Bassa
        Public highData As Single
        Public lowData As Single
        Public tempBytes As Integer ' per specificare quanti bytes occupano le temperature nel logdata
        Public dataBytes As Integer ' per specificare quanti bytes occupano i dati analogici nel logdata
        Public LogSize As Integer
    End Class

    ''' <summary>
    ''' B22 status. NetRequest returns it for VAR_SETUP_PARAMS and VAR_BATTERY reads. The caller
    ''' supplies one in Args for the log read, start/stop and clock-disable commands.
    ''' </summary>
    <Serializable()> _
    Public Class Status22New
        Public Config As New Config22New
        Public Mission As New MissionData22New
        Public RTCDate As Date
        Public IsClockEnabled As Boolean
        Public BatteryAlarm As Boolean
        Public State() As Byte
    End Class

    Public Class DriverC308
        Inherits Driver

        ''' <summary>
        ''' The only library instance this driver uses; it is never reassigned. Connect calls
        ''' Initialize on it and Disconnect calls Dispose, so a reconnect initializes the same
        ''' instance again.
        ''' </summary>
        Private mC308 As New C308dotNet
        ''' <summary>
        ''' Set by Connect and cleared by Disconnect.
        ''' </summary>
        Private _connected As Boolean = False
        Private _portInitialized As Boolean = False
        '----------------------------------------------------------------------------
        ' Name:         NetRequest
        ' Parameters:   args.Command
        '               args.Command.var
        ' Candidates:
        '  Command Level are the items below that includes:
        '   - the called method (area to be populated)
        '   - var.name and var.address may be used
        '   - command.device can be used to make distincion 
        '     among different devices
        '   - Task related to commands marked as System 
        '     level are given to driver instance without matching device
        '     (it can be nothing).
        ' Usage:
        '  Handle connection to Drive Function via i.e. Socket/ComPort.
        '  NB. the Drive library is a specific library for every
        '  kind of device protocol.
        '  Represents usually the Driver API
        ' Side Effects:
        '----------------------------------------------------------------------------
        Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)

            Dim taskCmd As CALRAVEL.Tasks.TaskCommand
            ' In simulation the command returns untouched (RtnArgs is not cleared and the error
            ' fields are not reset), except the serial read: the simulated button is the one saved
            ' in the .308 file named by SimulatingSettings, and answers with its serial number.
            If _config.Simulating Then
                If args.Command.Args(0) = Devices.VARS_C308.VAR_SERIAL_NUMBER Then args.Command.RtnArgs.Add(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(IO.File.ReadAllBytes(_config.SimulatingSettings)).SerialNumber)
                Return
            End If

            taskCmd = args.Command
            ' Args(0) holds the variable id for every action. Item returns Object, which is
            ' converted to the enum here.
            Dim vid As Devices.VARS_C308 = taskCmd.Args.Item(0)

            'Per default il comando eseguito con successo
            taskCmd.RtnArgs.Clear()

            ' Dispatch works on two levels: the action picks the group, then the variable id picks
            ' the library call. A variable id not listed under its action falls through, and so
            ' does a device model other than B21 or B22. In both cases RtnArgs stays empty and
            ' _errNumber and _errDescr keep their previous values.
            Select Case taskCmd.Action
                Case TASK_ACTION.ACT_READ, TASK_ACTION.ACT_POLL
                    Select Case vid

                        ' Both ids ask the library for the list of connected devices and return
                        ' its first entry; the device address is not used. With a list of two
                        ' devices, only the first comes back. With none found,
                        ' VAR_DEVICE_CONNECTED returns an empty string as a normal result, while
                        ' VAR_SERIAL_NUMBER raises a timeout.
                        Case Devices.VARS_C308.VAR_SERIAL_NUMBER, Devices.VARS_C308.VAR_DEVICE_CONNECTED
                            Dim devList As New List(Of String)
                            If mC308.GetDeviceList(devList) Then
                                If devList.Count > 0 Then
                                    _errNumber = 0
                                    _errDescr = ""
                                    taskCmd.RtnArgs.Add(devList.Item(0))
                                Else
                                    If vid = Devices.VARS_C308.VAR_DEVICE_CONNECTED Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add("")
                                    Else

                                        ' For the serial number, an empty device list is reported
                                        ' as a timeout both in the error fields and in the code of
                                        ' the thrown exception.
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_TIMEOUT
                                        _errDescr = "Timeout"
                                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_TIMEOUT)
                                    End If
                                End If
                            Else
                                ' On a false return the code reads the library's MyEx. It copies
                                ' the message into _errDescr and then rethrows that same exception
                                ' object; every later failure branch follows this pattern.
                                _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                _errDescr = mC308.MyEx.Message
                                Throw mC308.MyEx
                            End If

                        ' Battery comes only from B22 status. A B21 raises NOTSUPPORTED. For a B22
                        ' the whole Status22New is returned, the same object a VAR_SETUP_PARAMS
                        ' read gives.
                        Case Devices.VARS_C308.VAR_BATTERY
                            Select Case taskCmd.Device.EnumDeviceModel
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_NOTSUPPORTED
                                    _errDescr = "Unsupported Var"
                                    Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_NOTSUPPORTED)
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    Dim statusVar As New Status22New
                                    If mC308.GetDeviceStatus22(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add(statusVar)
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                            End Select

                        ' Returns the full status object of the model in RtnArgs(0). The class
                        ' differs by model (Status21New or Status22New), so a caller has to cast
                        ' it according to EnumDeviceModel.
                        Case Devices.VARS_C308.VAR_SETUP_PARAMS

                            Select Case taskCmd.Device.EnumDeviceModel

                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    Dim statusVar As New Status21New
                                    If mC308.GetDeviceStatus21(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add(statusVar)
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    Dim statusVar As New Status22New
                                    If mC308.GetDeviceStatus22(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add(statusVar)
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                            End Select

                    End Select

                ' Batch reads are handled only for VAR_TEMPLOG; any other id returns nothing.
                Case TASK_ACTION.ACT_READ_BATCH, TASK_ACTION.ACT_POLL_BATCH
                    Select Case vid

                        Case Devices.VARS_C308.VAR_TEMPLOG

                            Select Case taskCmd.Device.EnumDeviceModel

                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    ' Args(1) must hold a Status21New. It is first passed to
                                    ' GetDeviceStatus21, and if that succeeds the same variable is
                                    ' handed to GetTempLog21. A status failure throws before any
                                    ' log read.
                                    Dim statusVar As Status21New = taskCmd.Args.Item(1)
                                    Dim Log As New List(Of Single)
                                    If Not mC308.GetDeviceStatus21(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If

                                    ' On success RtnArgs holds two items in order: the status at
                                    ' index 0 and the List(Of Single) log at index 1.
                                    If mC308.GetTempLog21(taskCmd.Device.Address, statusVar, Log) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add(statusVar)
                                        taskCmd.RtnArgs.Add(Log)
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    ' Same steps as B21, using GetDeviceStatus22 and GetTempLog22
                                    ' with a Status22New from Args(1).
                                    Dim statusVar As Status22New = taskCmd.Args.Item(1)
                                    Dim Log As New List(Of Single)
                                    If Not mC308.GetDeviceStatus22(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If

                                    If mC308.GetTempLog22(taskCmd.Device.Address, statusVar, Log) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                        taskCmd.RtnArgs.Add(statusVar)
                                        taskCmd.RtnArgs.Add(Log)
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                            End Select

                    End Select


                ' Writes never add to RtnArgs. Success shows only as cleared error fields; failure
                ' shows as the thrown exception.
                Case TASK_ACTION.ACT_WRITE
                    Select Case vid
                        ' VAR_TEMPLOG and VAR_DEVICE_CONNECTED writes are accepted and do nothing.
                        Case Devices.VARS_C308.VAR_TEMPLOG
                        Case Devices.VARS_C308.VAR_DEVICE_CONNECTED
                        Case Devices.VARS_C308.VAR_START
                            Select Case taskCmd.Device.EnumDeviceModel
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    ' Args(1) is the flag choosing start (True) or stop (False).
                                    ' Args(2) is the B21 status passed to either call.
                                    Dim startMission As Boolean = taskCmd.Args.Item(1)
                                    Dim statusVar As Status21New = taskCmd.Args.Item(2)
                                    If startMission Then
                                        If mC308.StartMission21(taskCmd.Device.Address, statusVar) Then
                                            _errNumber = 0
                                            _errDescr = ""
                                        Else
                                            _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                            _errDescr = mC308.MyEx.Message
                                            Throw mC308.MyEx
                                        End If
                                    Else
                                        If mC308.StopMission21(taskCmd.Device.Address, statusVar) Then
                                            _errNumber = 0
                                            _errDescr = ""
                                        Else
                                            _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                            _errDescr = mC308.MyEx.Message
                                            Throw mC308.MyEx
                                        End If
                                    End If
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    Dim startMission As Boolean = taskCmd.Args.Item(1)
                                    ' Args(2) is cast to Status22New even when stopping, so it
                                    ' must hold one or Nothing. The B22 stop call below takes only
                                    ' the address.
                                    Dim statusVar As Status22New = taskCmd.Args.Item(2)
                                    If startMission Then
                                        If mC308.StartMission22(taskCmd.Device.Address, statusVar) Then
                                            _errNumber = 0
                                            _errDescr = ""
                                        Else
                                            _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                            _errDescr = mC308.MyEx.Message
                                            Throw mC308.MyEx
                                        End If
                                    Else
                                        If mC308.StopMission22(taskCmd.Device.Address) Then
                                            _errNumber = 0
                                            _errDescr = ""
                                        Else
                                            _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                            _errDescr = mC308.MyEx.Message
                                            Throw mC308.MyEx
                                        End If
                                    End If
                            End Select

                        ' Args(1) must hold the status object of the device's model; an object of
                        ' the other model's class fails the cast.
                        Case Devices.VARS_C308.VAR_DISABLE_CLOCK
                            Select Case taskCmd.Device.EnumDeviceModel
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    Dim statusVar As Status21New = taskCmd.Args.Item(1)
                                    If mC308.DisableClock21(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    Dim statusVar As Status22New = taskCmd.Args.Item(1)
                                    If mC308.DisableClock22(taskCmd.Device.Address, statusVar) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                            End Select

                        ' Clearing the mission takes only the address; nothing beyond the id in
                        ' Args is read.
                        Case Devices.VARS_C308.VAR_CLEAR_MISSION
                            Select Case taskCmd.Device.EnumDeviceModel
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B21
                                    If mC308.ClearMission21(taskCmd.Device.Address) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                                Case Devices.DEVICE_MODEL_C308.DM_C308_B22
                                    If mC308.ClearMission22(taskCmd.Device.Address) Then
                                        _errNumber = 0
                                        _errDescr = ""
                                    Else
                                        _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_HARDWARE ' rimappiamo il tipo di errore
                                        _errDescr = mC308.MyEx.Message
                                        Throw mC308.MyEx
                                    End If
                            End Select

                    End Select

            End Select
        End Sub


        ''' <summary>
        ''' The only failure path is an exception from Initialize. It records OW_NOTPRESENT with the
        ''' exception text, calls Disconnect to dispose the library instance, and returns False
        ''' instead of rethrowing.
        ''' </summary>
        Public Overrides Function Connect() As Boolean
            Try
                mC308.Initialize()
                _connected = True
                _netWorking = False
                Connect = True
            Catch ex As Exception
                _errNumber = CALRAVEL_ERR.CALRAVEL_ERR_OW_NOTPRESENT
                _errDescr = ex.Message
                Disconnect()
                Connect = False
            End Try
        End Function

        ''' <summary>
        ''' Disposes the library whether or not Connect succeeded. A failed Connect and Terminate
        ''' both end here.
        ''' </summary>
        Public Overrides Sub Disconnect()
            mC308.Dispose()
            _netWorking = False
            _connected = False
        End Sub

        Public Overrides Sub Init(ByVal TheParent As Node, ByVal TheNetConfig As NetConfig)

            ' Init noponent common vaiables
            MyBase.InitBase(TheParent, TheNetConfig)

            Dim to1 As ProtocolConfigTimeouts
            to1 = _defaultShortOperation.Timeouts
            ' Both defaults use 1000 ms read and write timeouts; only the retry count differs, 3
            ' for short operations and 10 for long ones.
            to1.Retry = 3
            to1.ReadTimeoutMsecs = 1000
            to1.WriteTimeoutMsecs = 1000

            Dim to2 As ProtocolConfigTimeouts
            to2 = _defaultLongOperation.Timeouts
            to2.Retry = 10
            to2.ReadTimeoutMsecs = 1000
            to2.WriteTimeoutMsecs = 1000

            ' The port address must be a three-character prefix followed by a number. Substring(3)
            ' drops the prefix and Integer.Parse reads the rest, so "COM4" gives 4. An address of
            ' three characters or fewer, or one with a non-numeric remainder, makes Init throw.
            mC308.SerialPort = Integer.Parse(TheNetConfig.Port.Address.Substring(3))

        End Sub

        ''' <summary>
        ''' Terminate only disconnects, which disposes the library instance and clears the
        ''' connection flags.
        ''' </summary>
        Protected Overrides Sub Terminate()
            Disconnect()
        End Sub


    End Class

End Namespace
