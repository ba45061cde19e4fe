' Implements a Smart1 TCP watchdog device on top of DeviceSM1TCP. ReadVar and WriteVar check the
' variable against a fixed list, throw CALRAVELException for anything else, and otherwise queue a
' high-priority TaskSM1TCP (TR for reads, TW for writes). When the driver serves a task it calls
' NetRequest, which does the device exchange through the inherited read and write helpers and
' stores the result with SetVarValueByNetRequestEx. The setup window enters through
' ExecuteVarRead, ExecuteVarWrite and GetVarProp. Every Select Case here dispatches on the
' VARS_SM1TCP enum IDs that CreateVars assigns.
Imports CALRAVEL
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Module1
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Smart1.TCP.WrapperLib.Tasks
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports System.Net.Sockets
Imports Zabut = ZabutLegacy

Namespace Nodes.Devices

  Public Class DeviceSM1TCPWD
    Inherits DeviceSM1TCP

    ''' <summary>
    ''' Two tasks count as linked only when both are reads (TR or TRP) on the same variable enum ID.
    ''' For example, a TR and a TRP on VAR_PING are linked, while a TR on VAR_PING and a TW on
    ''' VAR_PING are not.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As Task, task2 As Task) As Boolean
      Select Case task1.Command.Action
        Case TASK_ACTION.TR, TASK_ACTION.TRP
          Select Case task2.Command.Action
            Case TASK_ACTION.TR, TASK_ACTION.TRP
              If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then
                Return True
              Else
                Return False
              End If
            Case Else
              Return False
          End Select
        Case Else
          Return False
      End Select
    End Function

    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As ArrayList) As Zabut.Calcara.TaskAsyncResult
      Dim res As Zabut.Calcara.TaskAsyncResult
      Select Case var.Address.EnumID
        Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME, VARS_SM1TCP.VAR_PING
          ' The task takes the driver reached through the parent's parent, and the read arguments
          ' are passed through unchanged.
          Dim tr As New TaskSM1TCP(TASK_ACTION.TR, _parent.Parent.Driver, Me, var, args)
          res = TaskAdd(tr, Zabut.Calcara.TASK_PRIORITY.TP_HIGH)
        Case Else
          Throw New CALRAVELException(CALRAVEL_ERR.INVALID_VARIABLE, "ReadVar undefined Var")
      End Select
      Return res
    End Function

    ''' <summary>
    ''' Only DL time, trigger time, start and the serial number can be queued for writing. Any other
    ''' variable throws before a task is created.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As ArrayList) As Zabut.Calcara.TaskAsyncResult
      Dim res As Zabut.Calcara.TaskAsyncResult
      Select Case var.Address.EnumID
        Case VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME, VARS_SM1TCP.VAR_AVVIO, VARS_SM1TCP.VAR_SERIAL_NUMBER
          ' The caller's args travel with the task, and NetRequest later reads the new value from
          ' Args(0).
          Dim tw As New TaskSM1TCP(TASK_ACTION.TW, _parent.Parent.Driver, Me, var, args)
          res = TaskAdd(tw, Zabut.Calcara.TASK_PRIORITY.TP_HIGH)
        Case Else
          Throw New CALRAVELException(CALRAVEL_ERR.INVALID_VARIABLE, "WriteVar - invalid variable")
      End Select
      Return res
    End Function

    Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Serves one queued task. It selects first on the action (TR/TRP read or TW write), then on
    ''' the variable enum ID, runs the matching exchange, and writes the outcome back to the
    ''' variable. An unlisted action or variable throws CALRAVELException.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As Zabut.Calcara.TaskCommandEventArgs)

      Dim cmd As TaskCommand = args.Command

      Select Case cmd.Action
        Case TASK_ACTION.TR, TASK_ACTION.TRP
          Select Case cmd.Var.Address.EnumID
            Case VARS_SM1TCP.VAR_MODEL, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_SERIAL_NUMBER
              ' str starts empty, and exactly one of the three readers below fills it by
              ' reference, chosen by the enum ID.
              Dim str As String = ""
              If cmd.Var.Address.EnumID = VARS_SM1TCP.VAR_MODEL Then ReadModel(cmd, str)
              If cmd.Var.Address.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION Then ReadFirmware(cmd, str)
              If cmd.Var.Address.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER Then ReadSerialNumber(cmd, str)
              SetVarValueByNetRequestEx(cmd.Var, str)
            Case VARS_SM1TCP.VAR_DL_TIME
              Dim dt As DateTime
              If cmd.Var.Address.EnumID = VARS_SM1TCP.VAR_DL_TIME Then ReadDLTime(cmd, dt)
              SetVarValueByNetRequestEx(cmd.Var, dt)
            Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
              Dim val As Double
              ReadDLTriggerTime(cmd, val)
              SetVarValueByNetRequestEx(cmd.Var, val)
            Case VARS_SM1TCP.VAR_PING
              cmd = args.Command
              cmd.RtnArgs.Clear()
              ' The ping target and the timeout come from the variable's network config and the
              ' command's protocol timeouts.
              Dim netConf As NetConfig = cmd.Var.Address.NetConfig
              Dim timeouts As ProtocolConfigTimeouts = cmd.ProtocolConfig.Timeouts
              Dim pingOk As Boolean = False
              Dim retryCount As Integer = 0
              ' With Retry = 2, failures raise retryCount to 1, 2 and 3, and the loop exits once 2
              ' < 3. That allows up to Retry + 1 attempts, each waiting at most ReadTimeoutMsecs.
              While Not pingOk
                ' Only the host part is pinged: the address text before the first colon, so
                ' "host:port" yields "host".
                pingOk = My.Computer.Network.Ping(netConf.Port.Address.Split(":"c)(0), timeouts.ReadTimeoutMsecs)
                If Not pingOk Then
                  retryCount += 1
                  If timeouts.Retry < retryCount Then
                    Exit While
                  End If
                End If
              End While
              ' Reachability is stored as an integer: 1 if a ping succeeded, 0 if every attempt
              ' failed.
              If pingOk Then
                SetVarValueByNetRequestEx(cmd.Var, 1)
              Else
                SetVarValueByNetRequestEx(cmd.Var, 0)
              End If
            Case Else
              Throw New CALRAVELException(CALRAVEL_ERR.INVALID_VARIABLE, "undefined Var")
          End Select
        Case TASK_ACTION.TW
          Select Case cmd.Var.Address.EnumID
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER
              ' While simulating, a serial number write neither reaches the device nor changes the
              ' stored value.
              If cmd.Var.Address.NetConfig.Simulating Then
              Else
                ' The new value is the first task argument, and each branch below converts it to
                ' the variable's type.
                Dim sn As String = args.Command.Args(0).ToString
                WriteSerialNumber(cmd, sn)
                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, sn)
              End If
            Case VARS_SM1TCP.VAR_DL_TIME
              ' CType throws InvalidCastException if the argument cannot be converted to Date, and
              ' the value is not stored.
              Dim val As Date = CType(args.Command.Args(0), Date)
              WriteDLTime(val, cmd)
              SetVarValueByNetRequestEx(cmd.Var, val)
            Case VARS_SM1TCP.VAR_AVVIO
              Dim val As Integer = CType(args.Command.Args(0), Integer)
              WriteAvvio(cmd, val)
              SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_AVVIO, val)
            Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
              Dim val As Double = CType(args.Command.Args(0), Double)
              WriteDLTriggerTime(val, cmd)
              SetVarValueByNetRequestEx(cmd.Var, val)
            Case Else
              Throw New CALRAVELException(CALRAVEL_ERR.INVALID_VARIABLE, "Net Request undefined Var")
          End Select
        Case Else
          Throw New CALRAVELException(CALRAVEL_ERR.INVALID_VARIABLE, "undefined Action")
      End Select

    End Sub

    ''' <summary>
    ''' Builds a VAR_AVVIO request and sends it. cmd.Args is cleared and refilled with the command
    ''' bytes from WriteCommands, followed by a one-byte value. The command then takes VAR_AVVIO's
    ''' protocol config before DriverRequest is called.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As TaskCommand, ByVal TriggerTime As Integer)
      Dim sa As VARS_SM1TCP = VARS_SM1TCP.VAR_AVVIO
      Dim cmdargs As New Zabut.Calcara.TaskCommandEventArgs(cmd)
      ' The Integer becomes a single Byte. Values outside 0 to 255 throw OverflowException unless
      ' integer overflow checks are turned off.
      Dim timearray() As Byte = {TriggerTime}
      Dim farr As Byte() = WriteCommands(VARS_SM1TCP.VAR_AVVIO)
      With cmd
        With .Args : .Clear()
          ' le WriteCommands del device o della variabile ritornano l'array di byte da spedire, 
          .Add(farr)
          .Add(timearray)
        End With
        .ProtocolConfig = _vars.ItemFromID(sa).ProtocolConfig '<----------------- attenzione CRTICO!! QUESTO È IMPORTANTE!
        ' The request is sent only after the arguments and the protocol config are in place.
        .DriverRequest(cmdargs)
      End With

    End Sub


    ''' <summary>
    ''' Only "DeviceModel" is answered, with a fixed model string. Any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
      Select Case Name
        Case "DeviceModel"
          Return "SM1TCPWD"
      End Select
      Return Nothing
    End Function

    ''' <summary>
    ''' Log variables are read-only for this device, so assignments are ignored.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub


#Region "servizi user per la finestra di setup"

    ''' <summary>
    ''' Returns a selected property of a listed variable. Unknown property names, unlisted variables
    ''' and any exception, including a failed lookup by name, all give Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
      Try
        Dim _var As Var = _vars.ItemFromID(VarName)
        Select Case _var.Address.EnumID
          Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME, VARS_SM1TCP.VAR_AVVIO, VARS_SM1TCP.VAR_PING
            Select Case PropName
              Case "VarMon"
                ' VarMon is handed to the window as an Int16.
                Return CType(_var.VarMon, Int16)
              Case "Value"
                Return _var.Value
              Case "PolledValueAcquired"
                Return _var.PolledValueAcquired
              Case "Interval"
                Return _var.Interval
              Case "ValueIsValid"
                Return _var.ValueIsValid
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

    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
    End Sub

    'punto d'ingresso per le letture da finestre..
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As Zabut.Calcara.TaskAsyncResult
      ' An unlisted variable returns Nothing, and no read is started.
      Dim _var As Var = _vars.ItemFromID(VarName)
      Select Case _var.Address.EnumID
        Case VARS_SM1TCP.VAR_MODEL, VARS_SM1TCP.VAR_FIRMWARE_VERSION, VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME, VARS_SM1TCP.VAR_PING
          Return _var.Read(New ArrayList)
      End Select
      Return Nothing
    End Function

    'punto d'ingresso per le scritture da finestre..
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As Zabut.Calcara.TaskAsyncResult
      Dim _var As Var = _vars.ItemFromID(VarName)
      Select Case _var.Address.EnumID
        Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_DL_TIME, VARS_SM1TCP.VAR_DL_TRIGGERTIME, VARS_SM1TCP.VAR_AVVIO
          ' The value is wrapped as the sole argument, which NetRequest reads back as Args(0).
          Dim argv As New ArrayList
          argv.Add(Value)
          Return _var.Write(argv)
      End Select
      Return Nothing
    End Function

#End Region

    ''' <summary>
    ''' No client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
      Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
      Get
        ' The window is loaded by class name from the UI assembly and initialised with this device
        ' passed in both device parameters.
        Dim wnd As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPWD")
        wnd.Init("", Me, Me)
        Return wnd
      End Get
    End Property


    ''' <summary>
    ''' Creates the device's variables from one VarAddress. Its ID and EnumID are set just before
    ''' each Add so that each variable gets its own identity. Every variable takes its protocol
    ''' settings from the driver's short-operation defaults.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

      Dim vc As New VarConfig
      Dim p = Parent.Parent.Driver.DefaultShortOperation
      Dim pl = Parent.Parent.Driver.DefaultLongOperation
      Dim nc = TheVarAddress.NetConfig
      ' DTR and RTS are enabled on the port config, which is assigned back before any variable is
      ' created.
      nc.Port.DTREnabled = True
      nc.Port.RTSEnabled = True
      TheVarAddress.NetConfig = nc

      'Simulazione
      If TheVarAddress.NetConfig.Simulating Then
        ' In simulation only two SimVarAnalog variables exist, serial number and firmware version,
        ' so the other IDs are absent from _vars.
        vc.DataloggerSupported = False
        TheVarAddress.VarConfig = vc
        TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
        Dim v As New SimVarAnalog(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(p)
        _vars.Add(v)
        TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
        v = New SimVarAnalog(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(p)
        _vars.Add(v)
      Else
        ' In the real case six variables are added, in this order: firmware, serial number, start,
        ' DL time, trigger time and ping.
        vc.DataloggerSupported = False
        TheVarAddress.VarConfig = vc

        TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION : _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(p)
        TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
        Dim v As Var = _vars.Add(Me, TheVarAddress) : v.ProtocolConfig.GetValuesFrom(p)
        ' Serial number, start, DL time and trigger time use the ON_READ_OR_DATALOGGER value
        ' behaviour, while firmware and ping keep the default.
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ON_READ_OR_DATALOGGER)
        TheVarAddress.ID = VARS_SM1TCP.VAR_AVVIO.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_AVVIO
        v = _vars.Add(Me, TheVarAddress) : v.ProtocolConfig.GetValuesFrom(p)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ON_READ_OR_DATALOGGER)
        TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TIME.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TIME
        v = _vars.Add(Me, TheVarAddress) : v.ProtocolConfig.GetValuesFrom(p)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ON_READ_OR_DATALOGGER)
        TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TRIGGERTIME.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TRIGGERTIME
        v = _vars.Add(Me, TheVarAddress) : v.ProtocolConfig.GetValuesFrom(p)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ON_READ_OR_DATALOGGER)
        TheVarAddress.ID = VARS_SM1TCP.VAR_PING.ToString
        TheVarAddress.EnumID = VARS_SM1TCP.VAR_PING : _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(p)
      End If

    End Sub


    ''' <summary>
    ''' Sets the device type, model and origin fields, then runs InitBase, then names the device.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As Global.CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

      _deviceType = DEVICE_TYPE.SMART_1
      _deviceModel = DEVICE_MODEL_SM1TCP.DM_WD.ToString          'per ora tutti uguali e dovrebbero esserlo
      _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_WD
      _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString     'per ora tutti uguali e dovrebbero esserlo
      MyBase.InitBase(TheParent, TheVarAddress)
      ' The address is appended directly, with no separator.
      Me.Name = "Smart1 TCP WATCHDOG" & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>
    ''' There is nothing to release on termination.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

  End Class

End Namespace
