' Defines serializable data holders for K factors, media values, real-time counters, auto-reset
' times, print settings and offsets, and a device class for a Smart1 TCP unit whose model is not
' known. The device exposes three string variables: serial number, firmware version and model.
' CreateVars registers them as simulated or real variables. ReadVar queues a medium-priority task
' for any of them, ReadTasksAreLinked matches tasks that address the same variable, and NetRequest
' runs a task by calling a read helper and storing its string in the variable. Writes, log
' variables, variable properties and the client listener all do nothing or return Nothing.
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tasks


Namespace Nodes.Devices

#Region "Structures"

    ''' <summary>
    ''' Holds one K value with its minute and hour times, a type byte and reset times; Counter
    ''' starts True for every new instance, and the other fields start at zero.
    ''' </summary>
    <Serializable>
    Public Class Kfactor
        Public K As Single
        Public TimeM As Byte
        Public TimeH As Byte
        Public Type As Byte
        Public Counter As Boolean = True
        Public ResetTimeM As Byte
        Public ResetTimeH As Byte
    End Class


    <Serializable>
    Public Class KfactorStruct
        ''' <summary>
        ''' K(3) sets the upper bound, so the array has four slots with indexes 0 to 3; the
        ''' constructor fills each one so no slot is Nothing.
        ''' </summary>
        Public K(3) As Kfactor
        Public Sub New()
            For i = 0 To 3
                K(i) = New Kfactor
            Next
        End Sub
    End Class

    <Serializable>
    Public Class MediaCount
        Public media1 As Single
        Public media2 As Single
        Public media3 As Single
        Public media4 As Single
        Public mediatime As Byte

        Public Sub New()

        End Sub
    End Class

    <Serializable>
    Public Class RealTimeCountStruct
        ''' <summary>
        ''' Counters has four slots and DigIn has six bytes that start at zero; only Counters needs
        ''' filling in the constructor, because bytes are value types.
        ''' </summary>
        Public Counters(3) As RealTimeCount
        Public DigIn(5) As Byte
        Public Sub New()
            For i = 0 To 3
                Counters(i) = New RealTimeCount
            Next
        End Sub

    End Class

    <Serializable>
    Public Class RealTimeCount
        Public Medio As Single
        Public Totale As Single
        Public MedioRT As Single
        Public TotaleRes As Single

        Public Sub New()

        End Sub
    End Class

    <Serializable>
    Public Class AutoReset
        Public Hours As Byte
        Public Minutes As Byte
        Public Enable As Boolean

        Public Sub New()

        End Sub
    End Class

    <Serializable>
    Public Class PrintSettings
        ''' <summary>
        ''' Holds four PrintCounter slots, each created in the constructor; the two header strings
        ''' start as Nothing, and EnablePrinter starts False.
        ''' </summary>
        Public Counters(3) As PrintCounter
        Public Intestazione_1 As String
        Public Intestazione_2 As String
        Public EnablePrinter As Boolean = False
        Public Sub New()
            For i = 0 To 3
                Counters(i) = New PrintCounter
            Next
        End Sub
    End Class
    <Serializable>
    Public Class PrintCounter
        Public Enable As Boolean
        Public EnMedia As Boolean
        Public EnTotale As Boolean
        Public EnMediaRT As Boolean
        Public EnTotaleRes As Boolean
        Public UM As String

        Public Sub New()

        End Sub
    End Class

    <Serializable>
    Public Class Offsets
        Public choice As Byte
        ''' <summary>
        ''' Offset(3) holds four Single values, all zero until they are set, so the empty
        ''' constructor leaves nothing unset.
        ''' </summary>
        Public Offset(3) As Single

        Public Sub New()

        End Sub
    End Class

#End Region


    Public Class DeviceSM1TCPUnknown
        Inherits DeviceSM1TCP

#Region "Base Device Function"

        ''' <summary>
        ''' Two tasks are linked only when both are read or write actions on the same EnumID. For
        ''' example, a read and a write of VAR_MODEL give True, while reads of VAR_MODEL and
        ''' VAR_SERIAL_NUMBER give False. Any other action on either task falls through to False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
            Dim tcmd1 As TaskCommand = task1.Command
            Dim tcmd2 As TaskCommand = task2.Command

            Select Case (tcmd1.Action)
                Case TASK_ACTION.DO_READ_VALUE, TASK_ACTION.DO_WRITE_VALUE
                    Select Case (tcmd2.Action)
                        Case TASK_ACTION.DO_READ_VALUE, TASK_ACTION.DO_WRITE_VALUE
                            If (tcmd1.Var.Address.EnumID = tcmd2.Var.Address.EnumID) Then
                                Return True
                            End If
                    End Select
            End Select

            Return False
        End Function

        ''' <summary>
        ''' Each of the three supported variables gets a new TaskSM1TCP bound to the driver two
        ''' levels up the parent chain, and the task is queued at medium priority. The caller
        ''' receives the TaskAsyncResult that TaskAdd returns. Any other EnumID throws, so this
        ''' device can only read the variables that CreateVars registers.
        ''' </summary>
        Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
            Dim tsk As TaskSM1TCP

            Select Case (var.Address.EnumID)
                Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                    tsk = New TaskSM1TCP(TASK_ACTION.DO_READ_VALUE, _parent.Parent.Driver, Me, var, args)
                    Return MyBase.TaskAdd(tsk, TASK_PRIORITY.MEDIUM_PRIORITY)
                Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                    tsk = New TaskSM1TCP(TASK_ACTION.DO_READ_VALUE, _parent.Parent.Driver, Me, var, args)
                    Return MyBase.TaskAdd(tsk, TASK_PRIORITY.MEDIUM_PRIORITY)
                Case VARS_SM1TCP.VAR_MODEL
                    tsk = New TaskSM1TCP(TASK_ACTION.DO_READ_VALUE, _parent.Parent.Driver, Me, var, args)
                    Return MyBase.TaskAdd(tsk, TASK_PRIORITY.MEDIUM_PRIORITY)
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_DO_ON_THIS_DEVICE_INSTANCE, "ReadVar undefined Var")
            End Select
        End Function

        ''' <summary>
        ''' Writes are never queued; callers receive Nothing instead of a TaskAsyncResult.
        ''' </summary>
        Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As ArrayList) As TaskAsyncResult
            Return Nothing
        End Function

        Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)
        End Sub

        ''' <summary>
        ''' Runs a queued task. A write action is handled the same way as a read. The helper gets
        ''' the command and a local string that starts empty, and whatever that string holds
        ''' afterwards is stored in the variable through SetVarValueByNetRequestEx.
        ''' </summary>
        Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
            Dim tcmd As TaskCommand = args.Command

            Select Case (tcmd.Action)
                Case TASK_ACTION.DO_READ_VALUE, TASK_ACTION.DO_WRITE_VALUE
                    Select Case (tcmd.Var.Address.EnumID)
                        Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                            Dim Firmware As String = String.Empty
                            ReadFirmware(tcmd, Firmware)
                            MyBase.SetVarValueByNetRequestEx(tcmd.Var, Firmware)

                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            Dim Serial As String = String.Empty
                            ReadSerialNumber(tcmd, Serial)
                            MyBase.SetVarValueByNetRequestEx(tcmd.Var, Serial)

                        Case VARS_SM1TCP.VAR_MODEL
                            Dim Model As String = String.Empty
                            ReadModel(tcmd, Model)
                            MyBase.SetVarValueByNetRequestEx(tcmd.Var, Model)

                        Case Else
                            ' Accepts the same three EnumIDs that ReadVar queues; any other
                            ' variable, or any action besides read or write, raises
                            ' ERR_INVALID_DO_ON_THIS_DEVICE_INSTANCE.
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_DO_ON_THIS_DEVICE_INSTANCE, "undefined Var")
                    End Select
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_DO_ON_THIS_DEVICE_INSTANCE, "undefined Action")
            End Select
        End Sub

        ''' <summary>
        ''' Returns Nothing, so this device supplies no client listener for any port configuration.
        ''' </summary>
        Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
            Return Nothing
        End Function

        Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
            Get
                ' Each Get calls LoadWindow with the UI assembly file name and the form name, then
                ' Init; no window is kept between calls.
                Dim win As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPUnknown")

                ' Init receives an empty string and passes this device in both of its other
                ' arguments.
                win.Init("", Me, Me)

                Return win
            End Get
        End Property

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

        ''' <summary>
        ''' Looks up the variable by its ID string and starts a read with an empty argument list;
        ''' for the registered variables that ID is the enum name set in CreateVars.
        ''' </summary>
        Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
            Return Vars.ItemFromID(VarName).Read(New ArrayList)
        End Function

        Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
            Return Nothing
        End Function

        ''' <summary>
        ''' Both branches register the same three variables in the same order, with datalogging off
        ''' and settings copied from the driver's short-operation protocol config. A single
        ''' TheVarAddress object is changed between additions, so its ID and EnumID must be set
        ''' before each variable is created. When the address is simulating, SimVarAnalog instances
        ''' are added directly.
        ''' </summary>
        Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
            Dim varCfg As New VarConfig
            Dim drv As Driver = Parent.Parent.Driver
            Dim DefaultShortOperation As ProtocolConfig = drv.DefaultShortOperation
            Dim DefaultLongOperation As ProtocolConfig = drv.DefaultLongOperation

            If TheVarAddress.NetConfig.Simulating Then
                Dim var As SimVarAnalog

                ' The same VarConfig instance is attached to the address for all three variables.
                varCfg.DataloggerSupported = False
                TheVarAddress.VarConfig = varCfg

                'Serial Number
                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                ' Created right after ID and EnumID are set, so this variable takes the
                ' serial-number identity from the shared address.
                var = New SimVarAnalog(Me, TheVarAddress)
                var.ProtocolConfig.GetValuesFrom(DefaultShortOperation)
                _vars.Add(var)

                'Firmware Version
                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                var = New SimVarAnalog(Me, TheVarAddress)
                var.ProtocolConfig.GetValuesFrom(DefaultShortOperation)
                _vars.Add(var)

                'Modello
                TheVarAddress.ID = VARS_SM1TCP.VAR_MODEL.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_MODEL
                var = New SimVarAnalog(Me, TheVarAddress)
                var.ProtocolConfig.GetValuesFrom(DefaultShortOperation)
                _vars.Add(var)
            Else
                varCfg.DataloggerSupported = False
                TheVarAddress.VarConfig = varCfg

                'Serial Number
                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                ' Add returns the new variable, which lets its ProtocolConfig take the driver's
                ' short-operation values in the same statement.
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefaultShortOperation)

                'Firmware Version
                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefaultShortOperation)

                'Modello
                TheVarAddress.ID = VARS_SM1TCP.VAR_MODEL.ToString
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_MODEL
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(DefaultShortOperation)
            End If
        End Sub

        ''' <summary>
        ''' The type, model and origin fields are set before InitBase so they are already in place
        ''' when base initialisation runs. Name is set afterwards from the address's
        ''' FullFriendlyAddress.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
            _deviceType = DEVICE_TYPE.DT_CUSTOM
            _deviceModel = DEVICE_MODEL_SM1TCP.DM_UNKNOWN.ToString
            _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_UNKNOWN
            _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString

            MyBase.InitBase(TheParent, TheVarAddress)

            MyBase.Name = "Smart1 TCP Unknown device " & TheVarAddress.FullFriendlyAddress

            Return
        End Sub

        ''' <summary>
        ''' Nothing is released when the device terminates.
        ''' </summary>
        Protected Overrides Sub Terminate()
        End Sub

#End Region


    End Class


End Namespace
