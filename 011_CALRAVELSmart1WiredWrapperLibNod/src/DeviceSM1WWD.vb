' Drives a Smart1 wired watchdog device (model DM_WD) as a node under a DevicesSM1W collection. It
' decides which variables exist, accepts read and write requests for them, and carries out the
' resulting commands. Init fixes the port settings and identity before the base initialisation,
' and CreateVars builds the variable set. ReadVar and WriteVar check the variable id and queue a
' TaskSM1W. NetRequest receives a task's command, dispatches on action and id to the read or write
' helpers, and stores the outcome with SetVarValueByNetRequestEx. The name-based members
' GetVarProp, ExecuteVarRead and ExecuteVarWrite screen ids against lists matching ReadVar and
' WriteVar before acting.
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Castiddana
Imports CALRAVEL
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports ZabutLegacy.Calcara

Public Class DeviceSM1WWD
	Inherits DeviceSM1W

#Region " Generic "

	''' <summary>
	''' Two tasks count as linked only when both are READ or POLL and target the same variable id; a
	''' WRITE on either side, or a different id, returns False. For example, POLL on VAR_ADDRESS and
	''' READ on VAR_ADDRESS are linked, while READ and WRITE on VAR_ADDRESS are not.
	''' </summary>
	Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
		Select Case task1.Command.Action
			Case TASK_ACTION.actionREAD, TASK_ACTION.actionPOLL
				Dim action2 As TASK_ACTION = task2.Command.Action
				If Not (action2 = TASK_ACTION.actionREAD) And Not (action2 = TASK_ACTION.actionPOLL) Then Return False
				If task1.Command.Var.Address.EnumId = CType(task2.Command.Var.Address.EnumId, VARS_SM1W) Then Return True
		End Select
		Return False
	End Function

	Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As VAR_CHANGED_REASON)
	End Sub

	''' <summary>
	''' Only these five ids are queued for writing; any other id throws before a task is created.
	''' </summary>
	Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, args As ArrayList) As TaskAsyncResult
		Select Case CType(var.Address.EnumId, VARS_SM1W)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO

				'coda standard
				Dim newTask As New WrapperLib.Tasks.TaskSM1W(TASK_ACTION.actionWRITE, _parent.Parent.Driver, Me, var, args)
				Return TaskAdd(newTask, TASK_PRIORITY.Normal)

			Case Else
				Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_VAR_INVALID, "WriteVar - invalid variable")
		End Select

	End Function

	''' <summary>
	''' Accepts a different set than WriteVar: VAR_FIRMWARE_VERSION is readable but not writable
	''' here, and VAR_AVVIO and VAR_MODEL are not listed, so a read of them throws before any task
	''' is queued.
	''' </summary>
	Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, args As ArrayList) As TaskAsyncResult
		Select Case CType(var.Address.EnumId, VARS_SM1W)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_ADDRESS

				'coda standard
				Dim newTask As New WrapperLib.Tasks.TaskSM1W(TASK_ACTION.actionREAD, _parent.Parent.Driver, Me, var, args)
				Return TaskAdd(newTask, TASK_PRIORITY.Normal)

			Case Else
				Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_VAR_INVALID, "ReadVar undefined Var")
		End Select

	End Function

	''' <summary>
	''' Each read case lets a helper fill a local through its ByRef argument, then publishes that
	''' value. Each write case first takes the new value from Args(0), because helpers such as
	''' WriteAddr and WriteAvvio clear and rebuild Args before sending, and publishes it only after
	''' the helper returns. An id or action not handled here throws CALRAVEL_ERR_VAR_INVALID.
	''' </summary>
	Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
		Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

		Select Case cmd.Action
			Case TASK_ACTION.actionREAD, TASK_ACTION.actionPOLL
				Select Case CType(cmd.Var.Address.EnumId, VARS_SM1W)
					Case VARS_SM1W.VAR_MODEL
						Dim model As String = String.Empty
						ReadModel(cmd, model)
						SetVarValueByNetRequestEx(cmd.Var, model)

					Case VARS_SM1W.VAR_FIRMWARE_VERSION
						Dim firmware As String = String.Empty
						ReadFirmware(cmd, firmware)
						SetVarValueByNetRequestEx(cmd.Var, firmware)

					Case VARS_SM1W.VAR_SERIAL_NUMBER
						Dim serialNumber As String = String.Empty
						ReadSerialNumber(cmd, serialNumber)
						SetVarValueByNetRequestEx(cmd.Var, serialNumber)

					Case VARS_SM1W.VAR_ADDRESS
						Dim addrValue As Integer = 0
						ReadAddr(cmd, addrValue)
						SetVarValueByNetRequestEx(cmd.Var, addrValue)

					Case VARS_SM1W.VAR_DL_TIME
						Dim dlTime As DateTime
						ReadDLTime(cmd, dlTime)
						SetVarValueByNetRequestEx(cmd.Var, dlTime)

					Case VARS_SM1W.VAR_DL_TRIGGERTIME
						Dim triggerTime As Double
						ReadDLTriggerTime(cmd, triggerTime)
						SetVarValueByNetRequestEx(cmd.Var, triggerTime)

					Case Else
						Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_VAR_INVALID, "undefined Var")
				End Select

			Case TASK_ACTION.actionWRITE
				Select Case CType(cmd.Var.Address.EnumId, VARS_SM1W)
					Case VARS_SM1W.VAR_SERIAL_NUMBER
						' When the port is simulating, a serial-number write returns here without
						' sending anything or updating the stored value; the other write cases
						' have no such check.
						If cmd.Var.Address.NetConfig.Simulating Then Return
						Dim serialNumber As String = cmd.Args(0).ToString
						WriteSerialNumber(cmd, serialNumber)
						SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, serialNumber)

					Case VARS_SM1W.VAR_ADDRESS
						' CInt, CDate and CDbl in these write cases throw when Args(0) cannot be
						' converted, so a bad value fails before anything is sent.
						Dim addrValue As Integer = CInt(cmd.Args(0))
						WriteAddr(cmd, addrValue)
						SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, addrValue)

					Case VARS_SM1W.VAR_DL_TIME
						Dim dlTime As DateTime = CDate(cmd.Args(0))
						WriteDLTime(dlTime, cmd)
						SetVarValueByNetRequestEx(cmd.Var, dlTime)

					Case VARS_SM1W.VAR_AVVIO
						Dim avvio As Integer = CInt(cmd.Args(0))
						WriteAvvio(cmd, avvio)
						SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, avvio)

					Case VARS_SM1W.VAR_DL_TRIGGERTIME
						Dim triggerTime As Double = CDbl(cmd.Args(0))
						WriteDLTriggerTime(triggerTime, cmd)
						SetVarValueByNetRequestEx(cmd.Var, triggerTime)

					Case Else
						Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_VAR_INVALID, "Net Request undefined Var")
				End Select

			Case Else
				Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_VAR_INVALID, "undefined Action")
		End Select

	End Sub

#End Region

	''' <summary>
	''' The address is the first byte of the byte array that SimpleReadRequest leaves in RtnArgs(0),
	''' so it lies in 0 to 255; for example, a response starting with 0x0C gives 12. An empty
	''' response array makes rsp(0) throw.
	''' </summary>
	Protected Sub ReadAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Addr As Integer)

		SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)

		Dim rsp() As Byte = CType(cmd.RtnArgs(0), Byte())
		Addr = rsp(0)

	End Sub

	''' <summary>
	''' Rebuilds Args as two entries, the VAR_ADDRESS command bytes from WriteCommands followed by a
	''' one-byte value, then sends through DriverRequest with taskargs wrapping the same command.
	''' Unlike WriteAvvio, it leaves cmd.ProtocolConfig as it is.
	''' </summary>
	Protected Sub WriteAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Addr As Integer)

		Dim taskargs As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim WriteValue(0) As Byte
		' Converting to Byte raises an overflow for values outside 0 to 255 unless integer
		' overflow checks are turned off for the project; for example, 12 goes out as the single
		' byte 12.
		WriteValue(0) = CType(Addr, Byte)

		With cmd
			With .Args
				.Clear()
				.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS)) 'comando
				.Add(WriteValue)
			End With
			.DriverRequest(taskargs)
		End With

	End Sub

	''' <summary>
	''' Builds the same two-entry payload as WriteAddr (command bytes, then one value byte). It
	''' first copies the ProtocolConfig of the VAR_AVVIO variable onto the command, so the request
	''' uses that variable's settings. The value is narrowed to one byte as in WriteAddr.
	''' </summary>
	Protected Sub WriteAvvio(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal TriggerTime As Integer)

		Dim _WriteItem As VARS_SM1W = VARS_SM1W.VAR_AVVIO
		Dim taskargs As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim WriteValue(0) As Byte
		WriteValue(0) = CType(TriggerTime, Byte)
		Dim command As Byte() = WriteCommands(VARS_SM1W.VAR_AVVIO)

		With cmd
			.ProtocolConfig = Me._vars.ItemFromID(_WriteItem).ProtocolConfig
			With .Args
				.Clear()
				.Add(command)
				.Add(WriteValue)
			End With
			.DriverRequest(taskargs)
		End With

	End Sub

#Region " Log vars "

	''' <summary>
	''' Only "DeviceModel" and "AddressDriver" are answered, by exact case-sensitive match; every
	''' other name gives Nothing.
	''' </summary>
	Public Overrides Function GetLogVar(ByVal Name As String) As Object
		Select Case Name
			Case "DeviceModel"
				Return "SM1WWD"
			Case "AddressDriver"
				Return MyBase.Address
		End Select
		Return Nothing
	End Function

	Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
	End Sub

#End Region

#Region " Var interface "

	''' <summary>
	''' Looks the variable up by name and answers five property names for the six listed ids; any
	''' other id or property gives Nothing. The Try also turns any exception raised during the
	''' lookup or the property reads into Nothing.
	''' </summary>
	Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
		Try
			Dim theVar As CALRAVEL.Vars.Var = Me._vars.ItemFromID(VarName)

			Select Case SafeTo.ToEnumItem(Of VARS_SM1W)(theVar.Address.EnumId)
				Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO
					Select Case PropName
						Case "VarMon"
							' VarMon is returned converted to Short rather than in its own type.
							Return CShort(theVar.VarMon)
						Case "Value"
							Return theVar.Value
						Case "PolledValueAcquired"
							Return theVar.PolledValueAcquired
						Case "Interval"
							Return theVar.Interval
						Case "ValueIsValid"
							Return theVar.ValueIsValid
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

	''' <summary>
	''' Reads only the ids ReadVar accepts and returns Nothing for the others instead of throwing.
	''' Unlike GetVarProp there is no Try, so an exception from the lookup reaches the caller.
	''' </summary>
	Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
		Dim theVar As CALRAVEL.Vars.Var = Me._vars.ItemFromID(VarName)
		Select Case SafeTo.ToEnumItem(Of VARS_SM1W)(theVar.Address.EnumId)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_ADDRESS
				Return theVar.Read(New ArrayList)
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Wraps Value as a one-element ArrayList, the shape NetRequest reads back as Args(0). The id
	''' list matches WriteVar's, and other ids return Nothing.
	''' </summary>
	Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
		Dim theVar As CALRAVEL.Vars.Var = Me._vars.ItemFromID(VarName)
		Select Case SafeTo.ToEnumItem(Of VARS_SM1W)(theVar.Address.EnumId)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_DL_TRIGGERTIME
				Dim args As New ArrayList
				args.Add(Value)
				Return theVar.Write(args)
			Case Else
				Return Nothing
		End Select
	End Function

#End Region

	Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
		Return Nothing
	End Function

	Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
		Get
			' A new window is loaded from the UI assembly by class name and initialised with this
			' device every time the property is read; nothing is cached.
			Dim dev As iDeviceWindow = Me.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WWD")
			dev.Init("", Me, Me)
			Return dev
		End Get
	End Property

	Protected Overrides Sub CreateVars(TheVarAddress As VarAddress)
		Dim theVarConfig As New VarConfig
		' Every variable created below takes its protocol settings from this default short
		' operation.
		Dim defShortProtocolConfig As ProtocolConfig = Me.Parent.Parent.Driver.DefaultShortOperation
		Dim defLongProtocolConfig As ProtocolConfig = Me.Parent.Parent.Driver.DefaultLongOperation

		'RTS e DTR alti
		Dim netcfg As NetConfig = TheVarAddress.NetConfig
		netcfg.Port.DTREnabled = True
		netcfg.Port.RTSEnabled = True
		' The edited NetConfig is assigned back, so the address handed to each variable below
		' carries DTR and RTS enabled.
		TheVarAddress.NetConfig = netcfg

		' One VarAddress instance is reused throughout, with only ID and EnumId changed before
		' each Add, so every variable receives the same NetConfig and VarConfig. In both branches
		' the datalogger flag is off.
		If Not TheVarAddress.NetConfig.Simulating Then
			'tutte le var non bufferate per determinare il valore letto se OK
			theVarConfig.DataloggerSupported = False
			TheVarAddress.VarConfig = theVarConfig

			Dim addedVar As CALRAVEL.Vars.Var

			TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
			' VAR_FIRMWARE_VERSION keeps the default value behaviour, while the other variables
			' added in this branch are switched to Buffered right after Add.
			With _vars.Add(Me, TheVarAddress)
				.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			End With

			TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

			TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
			With _vars.Add(Me, TheVarAddress)
				.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			End With

			TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

			TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_AVVIO)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

			TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_ADDRESS)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

			TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_DL_TIME)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

			TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_DL_TRIGGERTIME)
			addedVar = _vars.Add(Me, TheVarAddress)
			addedVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			CType(addedVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

		Else
			' Simulation creates a different set: SimVarAnalog objects for serial number, firmware
			' version, VAR_PRESSURE and VAR_CALIBRATION_PARAMS, each added to _vars explicitly.
			' Only the last one is set to Buffered, after it has been added.
			theVarConfig.DataloggerSupported = False
			TheVarAddress.VarConfig = theVarConfig

			TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_SERIAL_NUMBER)
			Dim newVar As New SimVarAnalog(Me, TheVarAddress)
			newVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			_vars.Add(newVar)

			TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_FIRMWARE_VERSION)
			newVar = New SimVarAnalog(Me, TheVarAddress)
			newVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			_vars.Add(newVar)

			TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_PRESSURE)
			newVar = New SimVarAnalog(Me, TheVarAddress)
			newVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			_vars.Add(newVar)

			TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
			TheVarAddress.EnumId = CInt(VARS_SM1W.VAR_CALIBRATION_PARAMS)
			newVar = New SimVarAnalog(Me, TheVarAddress)
			newVar.ProtocolConfig.GetValuesFrom(defShortProtocolConfig)
			_vars.Add(newVar)
			CType(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.Buffered)

		End If

	End Sub

	''' <summary>
	''' Identity fields are set and port settings fixed before InitBase, so the base initialisation
	''' gets the address with its final settings. RS232 and virtual RS232 ports get 4800 baud and
	''' RS422 gets 9600, both with 8 data bits, no parity and one stop bit; other port types keep
	''' their settings.
	''' </summary>
	Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

		Me._deviceType = DEVICE_TYPE.Field
		Me._deviceModel = DEVICE_MODEL_SM1W.DM_WD.ToString
		Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_WD
		Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

		Dim cfg As NetConfig = TheVarAddress.NetConfig
		If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SerialRS232 Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SerialVirtual_RS232 Then
			cfg.Port.Settings = (New COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One)).ToString

		ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SerialRS422 Then
			cfg.Port.Settings = (New COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One)).ToString
		End If
		TheVarAddress.NetConfig = cfg

		MyBase.InitBase(TheParent, TheVarAddress)

		' The fixed label is followed directly by FullFriendlyAddress with no separator.
		Me.Name = "Smart1 Wired WATCHDOG" & TheVarAddress.FullFriendlyAddress

	End Sub

	Protected Overrides Sub Terminate()

	End Sub


End Class
