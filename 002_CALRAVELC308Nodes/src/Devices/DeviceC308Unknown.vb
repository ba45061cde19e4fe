' Fallback C308 device, created when the device model is unknown; it only exposes the serial
' number and a button model name derived from it. A read of either var is queued as a task on the
' parent's driver. ReadTasksAreLinked marks the two reads as linked because NetRequest answers
' both with one serial-number read. NetRequest stores the serial and the model text taken from the
' serial's last two characters. The write, log-var, var-property, client-listener and window
' members return Nothing or do nothing.
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.C308.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.OW.Tasks
Imports CALRAVEL.C308.Nodes.Drivers

Namespace Devices
    Public Class DeviceC308Unknown
        Inherits DeviceC308

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Two tasks are linked only when both are reads or read-alls and they either target the
        ''' same var or both target serial number and model. For example, a read of the serial
        ''' number and a read-all of the model give True, while any write gives False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
            Select Case task1.Command.Action
                Case TASK_ACTION.ACTION_READ, TASK_ACTION.ACTION_READ_ALL
                    Select Case task2.Command.Action
                        Case TASK_ACTION.ACTION_READ, TASK_ACTION.ACTION_READ_ALL
                            Dim task1Enum As VARS_C308 = CType(task1.Command.Var.Address.EnumID, VARS_C308)
                            Dim task2Enum As VARS_C308 = CType(task2.Command.Var.Address.EnumID, VARS_C308)
                            If task1Enum = task2Enum Then Return True
                            Select Case task1Enum
                                Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL
                                    Select Case task2Enum
                                        Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL
                                            Return True
                                    End Select

                            End Select

                    End Select
            End Select
            Return False
        End Function

        ''' <summary>
        ''' Only serial number and model can be read. Each read becomes a normal-priority task on
        ''' the driver of the parent's parent, and any other var throws ERR_VAR_UNDEFINED before a
        ''' task is made.
        ''' </summary>
        Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
            Dim RtnValue As TaskAsyncResult
            Dim theTask As TaskC308
            Dim myEnum As VARS_C308 = CType(var.Address.EnumID, VARS_C308)
            Select Case myEnum
                Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL
                    theTask = New TaskC308(TASK_ACTION.ACTION_READ, _parent.Parent.Driver, Me, var, args)
                    RtnValue = TaskAdd(theTask, TASK_PRIORITY.PRIORITY_NORMAL)
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, "ReadVar undefined Var")
            End Select
            Return RtnValue
        End Function

        ''' <summary>
        ''' No var of this device is writable: nothing is queued, and callers get Nothing instead of
        ''' a TaskAsyncResult.
        ''' </summary>
        Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult
            Return Nothing

        End Function

        Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)

        End Sub

        ''' <summary>
        ''' Accepts only read or read-all commands for serial number or model. Other vars throw
        ''' ERR_VAR_UNDEFINED, and other actions throw the same code with a different message.
        ''' </summary>
        Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
            Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
            Select Case cmd.Action
                Case TASK_ACTION.ACTION_READ, TASK_ACTION.ACTION_READ_ALL
                    Dim myVarEnum As VARS_C308 = CType(cmd.Var.Address.EnumID, VARS_C308)
                    Select Case myVarEnum

                        Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL

                            Dim SerialNumber As String = ""
                            ' The serial number is requested from the driver even when the task
                            ' asked for the model, because the model is derived from it. Both vars
                            ' are then set, which is why the two reads are linked.
                            Me.ReadSerialNumber(cmd, SerialNumber)
                            SetVarValueByNetRequestEx(VARS_C308.VAR_SERIAL_NUMBER, SerialNumber)
                            ' The model text comes from the serial's last two characters: a serial
                            ' ending in 21 gives Temp and one ending in 09 gives Interface. A
                            ' serial shorter than two characters, or one not ending in digits,
                            ' gives Unknown.
                            SetVarValueByNetRequestEx(VARS_C308.VAR_MODEL, CALRAVEL.C308.Nodes.Drivers.C308.ButtonModelFromAddressStr(SerialNumber))
                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, "undefined Var")
                    End Select
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_VAR_UNDEFINED, "undefined Action")
            End Select
        End Sub

        Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
            Return Nothing
        End Function

        Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
            Get
                Return Nothing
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

        Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
            Return Nothing
        End Function

        Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the two vars from one VarAddress object, rewriting its ID and EnumID before each
        ''' var is created. Both vars get the driver's short-operation protocol settings and no
        ''' datalogger support.
        ''' </summary>
        Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
            Dim ourVarConfig As New VarConfig
            Dim ProtocolShort As ProtocolConfig = Me.Parent.Parent.Driver.DefaultShortOperation
            Dim ProtocolLong As ProtocolConfig = Me.Parent.Parent.Driver.DefaultLongOperation
            Dim AddedVar As Var
            ' Outside simulation the var collection creates the vars. When simulating,
            ' SimVarAnalog instances are built here and added directly.
            If Not TheVarAddress.NetConfig.Simulating Then
                ourVarConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = ourVarConfig
                TheVarAddress.ID = VARS_C308.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_C308.VAR_SERIAL_NUMBER
                AddedVar = Me._vars.Add(Me, TheVarAddress)
                AddedVar.ProtocolConfig.GetValuesFrom(ProtocolShort)

                TheVarAddress.ID = VARS_C308.VAR_MODEL.ToString
                TheVarAddress.EnumID = VARS_C308.VAR_MODEL
                AddedVar = Me._vars.Add(Me, TheVarAddress)
                AddedVar.ProtocolConfig.GetValuesFrom(ProtocolShort)
            Else
                ourVarConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = ourVarConfig

                TheVarAddress.ID = VARS_C308.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_C308.VAR_SERIAL_NUMBER
                Dim SimVar As New SimVarAnalog(Me, TheVarAddress)
                SimVar.ProtocolConfig.GetValuesFrom(ProtocolShort)
                Me._vars.Add(SimVar)

                TheVarAddress.ID = VARS_C308.VAR_MODEL.ToString
                TheVarAddress.EnumID = VARS_C308.VAR_MODEL

                SimVar = New SimVarAnalog(Me, TheVarAddress)
                SimVar.ProtocolConfig.GetValuesFrom(ProtocolShort)
                Me._vars.Add(SimVar)

            End If
        End Sub

        ''' <summary>
        ''' Sets the identity to an unknown field device of type none before InitBase. After
        ''' InitBase, it names the device from the address's friendly form.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
            Me._deviceType = DEVICE_TYPE.DEVICE_TYPE_NONE
            Me._deviceModel = DEVICE_MODEL_C308.DM_UNKNOWN.ToString
            Me._enumDeviceModel = DEVICE_MODEL_C308.DM_UNKNOWN
            Me._deviceOrigin = DEVICE_ORIGIN_C308.DO_FIELD.ToString
            Dim ThisNetConfig As NetConfig = TheVarAddress.NetConfig
            TheVarAddress.NetConfig = ThisNetConfig
            Me.InitBase(TheParent, TheVarAddress)

            Me.Name = "C308 Unknown device " & TheVarAddress.FullFriendlyAddress
        End Sub

        Protected Overrides Sub Terminate()

        End Sub
    End Class
End Namespace
