Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Globals
Imports System.Threading
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Irene
Imports ZabutLegacy.Castiddana
Imports System.IO.Ports

''' <summary>
''' Classe Smart1WiredWrapperLib Device SM1WC202URT
''' </summary>
Public Class DeviceSM1WC202URT
	Inherits DeviceSM1WURT485

#Region "Members"
	'Modificare queste costanti in base alla versione del Firmware
	Protected Const _firmwareVersionR2 As String = "8.0.0"
	''' <summary>
	''' Set only when VAR_FIRMWARE_VERSION is read in NetRequest, from
	''' FirmwareVersionMajorEqualThen(firmware, _firmwareVersionR2). Until that read it stays False,
	''' so VAR_REALTIME_PARAMS reads go through ReadRealTimeURT instead of ReadOgniC.
	''' </summary>
	Protected _isNewVersion As Boolean = False
	''' <summary>
	''' Starts at construction time. Init replaces it with the value stored in the parent settings
	''' when a parent exists. NetRequest compares only its day of the month with today's to decide
	''' when to call ResetPluviometro.
	''' </summary>
	Protected _LastRainReset As Date = Now
	''' <summary>
	''' Filled together with the firmware string on each VAR_FIRMWARE_VERSION read and reported by
	''' GetLogVar as "HardwareVersion". It stays empty until that read.
	''' </summary>
	Protected _hardwareVersion As String = ""

#End Region

#Region "Constructors"
	''' <summary>
	''' Costrutture
	''' </summary>
	''' <remarks></remarks>
	Public Sub New()
		' Device identity, port settings and name are not set here but in Init.
		MyBase.New()
	End Sub
#End Region

#Region "Properties"
	''' <summary>
	''' Tipi Sensore
	''' </summary>
	''' <remarks></remarks>
	Public Enum SENSOR_TYPE
		''' <summary>
		''' Members have implicit values 0 to 8 (ST_SHT21 = 0, ST_CO2 = 6, ST_SHT31 = 8). They are
		''' matched against the type byte that ReadOgniC stores in rt.Type, so inserting or
		''' reordering members would change which reply type maps to which sensor.
		''' </summary>
		ST_SHT21
		ST_SHT71
		ST_DS18B20
		ST_PRESSURE
		ST_WIND
		ST_RAIN
		ST_CO2
		ST_CO2_K30
		ST_SHT31
	End Enum

#End Region

#Region "Methods"

#Region "Public"
	''' <summary>
	''' Inizializza il nodo
	''' </summary>
	''' <param name="TheParent"></param>
	''' <param name="TheVarAddress"></param>
	''' <remarks></remarks>
	Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
		' Model, type and origin are assigned on the base fields before InitBase runs.
		MyBase._deviceType = DEVICE_TYPE.DT_SM1W
		MyBase._deviceModel = DEVICE_MODEL_SM1W.DM_C202URT.ToString
		MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_C202URT
		MyBase._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

		'Se il device è SM1WURT485 inzializzo le cose ed inserisco la porta COM
		Dim RNC As NetConfig = TheVarAddress.NetConfig
		' Only serial ports get fixed settings. They are stored as the string form of a 9600 baud,
		' 8 data bits, no parity, one stop bit COMMSettings. Other port types keep whatever
		' settings the address already had.
		If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL Then
			Dim SerialCommConfig As New ZabutLegacy.Castiddana.COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)
			RNC.Port.Settings = SerialCommConfig.ToString
		End If
		' The local copy is assigned back, so the new settings land on the address whether
		' NetConfig is a value type or a reference type.
		TheVarAddress.NetConfig = RNC

		MyBase.InitBase(TheParent, TheVarAddress)

		' The model label and the friendly address are joined directly, with no separator in
		' between.
		MyBase.Name = "Smart1 Wired C202-URT" & TheVarAddress.FullFriendlyAddress

		'Carico il Last Reset, se c'è.
		If _parent IsNot Nothing Then
			' Reads the last rain-counter reset, keyed by device address. With no stored value,
			' the default is the current time, so a first run counts as already reset today. The
			' "dd/MM/yy HH:mm:ss" invariant-culture format must match the one NetRequest uses when
			' saving. A stored string in any other format makes ParseExact throw FormatException.
			_LastRainReset = Date.ParseExact(CStr(_parent.Parent.Settings.GetVal(MyBase.Address, "LastRainReset", Now.ToString("dd/MM/yy HH:mm:ss"))), "dd/MM/yy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
		End If

	End Sub

	''' <summary>
	''' Trasmette un comando al device
	''' </summary>
	''' <param name="args">Argomenti del comando inviato ed in ricezione</param>
	''' <remarks></remarks>
	Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)
		' args.Command must be a TaskCommand, otherwise the cast throws InvalidCastException.
		Dim cmd As TaskCommand = CType(args.Command, TaskCommand)

		' Reads and polls share one branch and writes have their own. Any other action, or any
		' variable without a case below, ends in CALRAVELException.
		Select Case cmd.Action
			Case TASK_ACTION.TA_VAR_READ, TASK_ACTION.TA_VAR_POLLING
				Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
					Case VARS_SM1W.VAR_MODEL
						Dim model As String = String.Empty
						' Each simple read fills a local through a helper, then publishes it on
						' cmd.Var with SetVarValueByNetRequestEx.
						ReadModel(cmd, model)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, model)

					Case VARS_SM1W.VAR_FIRMWARE_VERSION
						Dim firmware As String = String.Empty
						Dim hardware As String = String.Empty
						ReadFirmware(cmd, firmware, hardware)
						' Recomputed on every firmware read. Later VAR_REALTIME_PARAMS reads
						' choose their reply parser from this flag, so a firmware read should
						' happen first.
						_isNewVersion = FirmwareVersionMajorEqualThen(firmware, _firmwareVersionR2)
						_hardwareVersion = hardware
						MyBase.SetVarValueByNetRequestEx(cmd.Var, firmware)

					Case VARS_SM1W.VAR_SERIAL_NUMBER
						Dim serialNumber As String = String.Empty
						ReadSerialNumber(cmd, serialNumber)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, serialNumber)

					Case VARS_SM1W.VAR_ADDRESS
						Dim addr As Integer = 0
						ReadAddr(cmd, addr)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, addr)

					Case VARS_SM1W.VAR_IS_FIRST_TIME
						Dim sensorType As Byte = 0
						' On this device VAR_IS_FIRST_TIME carries the sensor type byte, read with
						' ReadSensorType.
						ReadSensorType(cmd, sensorType)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, sensorType)

					Case VARS_SM1W.VAR_AVVIO
						Dim risc As New C202DP_RiscaldatoreURT
						ReadRiscaldatore(cmd, risc)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, risc)

					Case VARS_SM1W.VAR_PUMP
						Dim pump As New C202DP_Pump
						ReadPump(cmd, pump)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, pump)

					Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
						Dim digIntConfig As Byte
						ReadDigIntConfig(cmd, digIntConfig)
						MyBase.SetVarValueByNetRequestEx(cmd.Var, digIntConfig)

					' Any variable in this group triggers one ReadOgniC exchange, and the result
					' is spread over several variables at once. Polling one of them also refreshes
					' the others that the reply layout supports.
					Case VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED,
						VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, VARS_SM1W.VAR_URT_TEMPERATURE,
						VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, VARS_SM1W.VAR_URT_DEWPOINT, VARS_SM1W.VAR_URT_HEATHER_STATUS,
						VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING, VARS_SM1W.VAR_CO2
						Dim temperature As Single
						Dim relativeHumidity As Single
						Dim dewPoint As Single
						Dim heatherStatus As Boolean
						Dim newVer As Boolean = False
						Dim newVer2 As Boolean = False
						Dim rt As New RealTimeURT
						ReadOgniC(cmd, temperature, relativeHumidity, dewPoint, heatherStatus, rt, newVer, newVer2)
						' newVer is True for every reply length other than 8. In that case only
						' the variables matching the reported sensor type are set. Dew point and
						' heater status are set only on the 8-byte layout.
						If newVer Then
							' rt.Temperature holds the primary reading for every type: pressure
							' for ST_PRESSURE, wind speed for ST_WIND, rain for ST_RAIN and CO2
							' for ST_CO2_K30. rt.Humidity holds wind direction for ST_WIND.
							Select Case CType(rt.Type, SENSOR_TYPE)
								Case SENSOR_TYPE.ST_SHT21, SENSOR_TYPE.ST_SHT71, SENSOR_TYPE.ST_SHT31
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, rt.Temperature)
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, rt.Humidity)
								Case SENSOR_TYPE.ST_DS18B20
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, rt.Temperature)
								Case SENSOR_TYPE.ST_PRESSURE
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, rt.Temperature)
								Case SENSOR_TYPE.ST_WIND
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, rt.Temperature)
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, rt.Humidity)
									' The direction text is derived from the same numeric value
									' published on the line above.
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION_STRING, Value.WindDirectionToString(rt.Humidity))
								Case SENSOR_TYPE.ST_RAIN
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, rt.Temperature)
									' The rain counter is reset at most once per calendar day, the
									' first time a rain poll sees a day of the month different
									' from the stored reset. The value read before the reset has
									' already been published above. ResetPluviometro rewrites
									' cmd.Args and cmd.ProtocolConfig on this same command.
									If _LastRainReset.Day <> Now.Day Then
										ResetPluviometro(cmd)
										_LastRainReset = Now
										If _parent IsNot Nothing Then
											' The reset time is saved in the same format Init
											' parses. Without a parent it is kept only in memory
											' and lost on restart.
											_parent.Parent.Settings.SetVal(MyBase.Address, "LastRainReset", _LastRainReset.ToString("dd/MM/yy HH:mm:ss"))
										End If
									End If
								Case SENSOR_TYPE.ST_CO2
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, rt.Temperature)
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, rt.Humidity)
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CO2, rt.Co2)
								Case SENSOR_TYPE.ST_CO2_K30
									MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CO2, rt.Temperature)
							End Select
							' InOut is published only when the reply carried it, which means
							' 14-byte CO2 replies or 10-byte replies.
							If newVer2 Then
								MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBIT_1, rt.InOut)
							End If
						Else
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_TEMPERATURE, temperature)
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, relativeHumidity)
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_DEWPOINT, dewPoint)
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT_HEATHER_STATUS, heatherStatus)
						End If

					Case VARS_SM1W.VAR_REALTIME_PARAMS
						' Skipped entirely while simulating, so the variable keeps its previous
						' value.
						If Not cmd.Var.Address.NetConfig.Simulating Then
							' The variable's current RealTimeURT is reused when there is one.
							' Fields the chosen parser does not set keep their previous values;
							' for example, ReadOgniC never touches State or First.
							Dim realTime As RealTimeURT = TryCast(cmd.Var.Value, RealTimeURT)
							If realTime Is Nothing Then
								realTime = New RealTimeURT
							End If
							If _isNewVersion Then
								Dim temperature As Single
								Dim relativeHumidity As Single
								Dim dewPoint As Single
								Dim heatherStatus As Boolean
								Dim newVer As Boolean = False
								Dim newVer2 As Boolean = False
								' Only realTime, filled by reference, is published. The other
								' outputs of ReadOgniC are not used on this path.
								ReadOgniC(cmd, temperature, relativeHumidity, dewPoint, heatherStatus, realTime, newVer, newVer2)
							Else
								ReadRealTimeURT(cmd, realTime)
							End If
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, realTime)
						End If

					Case VARS_SM1W.VAR_CALIBRATION_PARAMS
						Dim calib As New C202URT_CALIBR
						ReadCalib(cmd, calib)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, calib)

					Case VARS_SM1W.VAR_SETUP_PARAMS
						Dim probes As New Collections.Generic.List(Of C202DP_Probe)
						ReadSetup(cmd, probes)
						' ReadSetup appends one probe per sensor the device reports. An empty list
						' is published as an empty array.
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, probes.ToArray)

					Case Else
						Throw New CALRAVELException(CALRAVEL_ERR.ERR_DRIVERREQUEST_UNDEFINED_ACTION, "undefined Var")
				End Select

			Case TASK_ACTION.TA_VAR_WRITE
				Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
					Case VARS_SM1W.VAR_SERIAL_NUMBER
						' The serial number is written only when not simulating. The other writes
						' below go out regardless of Simulating.
						If Not cmd.Var.Address.NetConfig.Simulating Then
							Dim serialNumber As String = cmd.Args(0).ToString
							WriteSerialNumber(cmd, serialNumber)
							MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, serialNumber)
						End If

					Case VARS_SM1W.VAR_ADDRESS
						' CInt and CByte on Args(0) throw InvalidCastException for non-numeric
						' input. They throw OverflowException for values out of range, for example
						' 300 passed as a sensor type.
						Dim addr As Integer = CInt(cmd.Args(0))
						WriteAddr(cmd, addr)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, addr)

					Case VARS_SM1W.VAR_IS_FIRST_TIME
						Dim sensorType As Byte = CByte(cmd.Args(0))
						WriteSensorType(cmd, sensorType)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_IS_FIRST_TIME, sensorType)

					Case VARS_SM1W.VAR_OUT_PARAMS
						Dim minMax As Byte = CByte(cmd.Args(0))
						WriteMinMax(cmd, minMax)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, minMax)

					Case VARS_SM1W.VAR_CALIBRATION_PARAMS
						' Args(0) must already be a C202URT_CALIBR. ExecuteVarWrite deserializes
						' the byte array into that object for calibration, AVVIO and PUMP before
						' writing.
						Dim calib As C202URT_CALIBR = CType(cmd.Args(0), C202URT_CALIBR)
						WriteCalib(cmd, calib)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, calib)

					Case VARS_SM1W.VAR_AVVIO
						Dim risc As C202DP_RiscaldatoreURT = CType(cmd.Args(0), C202DP_RiscaldatoreURT)
						WriteRiscaldatore(cmd, risc)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, risc)

					Case VARS_SM1W.VAR_PUMP
						Dim pump As C202DP_Pump = CType(cmd.Args(0), C202DP_Pump)
						WritePump(cmd, pump)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_PUMP, pump)

					Case VARS_SM1W.VAR_URT232_OUT1_PARAMS
						Dim digIntConfig As Byte = CByte(cmd.Args(0))
						WriteDigIntConfig(cmd, digIntConfig)
						MyBase.SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT1_PARAMS, digIntConfig)

					Case VARS_SM1W.VAR_INPUTBIT_1
						Dim status As Boolean = False
						Dim monoStable As Boolean = False
						Dim monoStableTime As UShort = 0
						' Two argument shapes are accepted. One is a single 4-byte array: status,
						' monostable, then time as two bytes in host byte order. The other is
						' three separate values. For example, {1, 1, &HE8, &H03} gives status
						' True, monostable True and 1000 on a little-endian host. Any nonzero
						' status byte reads as True.
						If cmd.Args.Count = 1 Then
							Dim releBuff() As Byte = CType(cmd.Args(0), Byte())
							status = CBool(releBuff(0))
							monoStable = CBool(releBuff(1))
							monoStableTime = BitConverter.ToUInt16(releBuff, 2)
						Else
							status = CBool(cmd.Args(0))
							monoStable = CBool(cmd.Args(1))
							monoStableTime = CUShort(cmd.Args(2))
						End If
						' The time goes back to two bytes through GetBytes. The variable receives
						' only the status, not the monostable settings.
						WriteRele(cmd, status, monoStable, BitConverter.GetBytes(monoStableTime))
						MyBase.SetVarValueByNetRequestEx(cmd.Var, status)

					Case Else
						Throw New CALRAVELException(CALRAVEL_ERR.ERR_DRIVERREQUEST_UNDEFINED_ACTION, "Net Request undefined Var")
				End Select

			Case Else
				Throw New CALRAVELException(CALRAVEL_ERR.ERR_DRIVERREQUEST_UNDEFINED_ACTION, "undefined Action")
		End Select

	End Sub
#End Region

#Region "Private"



	''' <summary>
	''' Reads VAR_URT_TEMPERATURE and picks the decoding by reply length. An 8-byte reply holds two
	''' 4-byte PIC floats, temperature and humidity, and dew point is computed locally. 13 or 14
	''' bytes add a CO2 float at offset 8. Any other length holds two floats. In both new layouts
	''' the type is the last byte. NewVer2 is only ever set to True here, so callers must pass it as
	''' False.
	''' </summary>
	Private Sub ReadOgniC(ByVal cmd As TaskCommand, ByRef temperature As Single, ByRef relativeHumidity As Single, ByRef dewPoint As Single, ByRef heatherStatus As Boolean, ByRef rt As RealTimeURT, ByRef NewVer As Boolean, ByRef NewVer2 As Boolean)

		Dim Temp() As Byte = New Byte(3) {}
		Dim RH() As Byte = New Byte(3) {}
		SimpleReadRequest(VARS_SM1W.VAR_URT_TEMPERATURE, cmd)
		Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())
		' An 8-byte reply is the only layout that leaves NewVer False. A reply shorter than 8
		' bytes makes the copy loops index past the end and throw IndexOutOfRangeException.
		If b.Length = 8 Then
			NewVer = False
			For i As Integer = 0 To 3
				Temp(i) = CType(b(i), Byte)
				RH(i) = CType(b(i + 4), Byte)
			Next

			With Value
				temperature = .PicFloattoPC(Temp)
				relativeHumidity = .PicFloattoPC(RH)
				' Dew point is computed from humidity first, then temperature, and returned
				' through the third argument.
				.DewPointOf(relativeHumidity, temperature, dewPoint)
			End With

			' The heater byte, where the reply holds one: an 8-byte reply has none, and heatherStatus stays False.
			If b.Length > 8 Then heatherStatus = b(8)
		Else
			Dim TO2(3) As Byte, RH2(3) As Byte, CO2(3) As Byte
			If b.Length = 13 Or b.Length = 14 Then
				For i As Integer = 0 To 3
					TO2(i) = CType(b(i), Byte)
					RH2(i) = CType(b(4 + i), Byte)
					CO2(i) = CType(b(8 + i), Byte)
				Next
				' The type is always the last byte, so in a 14-byte reply it is b(13) and b(12) is
				' the InOut byte.
				rt.Type = b(b.Length - 1)
				If b.Length = 14 Then
					NewVer2 = True
					rt.InOut = b(12)
				End If
				With rt
					.Temperature = Value.PicFloattoPC(TO2)
					' Humidity and CO2 are decoded only for ST_CO2. A K30 reading stays in
					' Temperature.
					Select Case rt.Type
						Case SENSOR_TYPE.ST_CO2
							.Humidity = Value.PicFloattoPC(RH2)
							.Co2 = Value.PicFloattoPC(CO2)
					End Select
				End With
			Else
				For i As Integer = 0 To 3
					TO2(i) = CType(b(i), Byte)
					RH2(i) = CType(b(4 + i), Byte)
				Next
				' Example: in a 10-byte reply, bytes 0–3 are temperature, 4–7 humidity or
				' direction, b(8) is InOut and b(9) is the type. A 9-byte reply has its type at
				' b(8) and no InOut.
				rt.Type = b(b.Length - 1)
				If b.Length = 10 Then
					NewVer2 = True
					rt.InOut = b(8)
				End If
				With rt
					.Temperature = Value.PicFloattoPC(TO2)
					' The second float is decoded only for types where it means humidity or wind
					' direction. Other types leave rt.Humidity unchanged.
					Select Case rt.Type
						Case SENSOR_TYPE.ST_SHT21, SENSOR_TYPE.ST_SHT71, SENSOR_TYPE.ST_WIND, SENSOR_TYPE.ST_SHT31
							.Humidity = Value.PicFloattoPC(RH2)
					End Select
				End With
			End If

			NewVer = True
		End If
	End Sub

	''' <summary>Legge la variabile realtime del device C202URT</summary>
	''' <param name="cmd"></param>
	''' <param name="rt">Parametro di ritorno</param>
	''' <remarks></remarks>
	Protected Sub ReadRealTimeURT(ByVal cmd As TaskCommand, ByRef rt As RealTimeURT)

		' Bytes 0–3 hold temperature and bytes 4–7 hold humidity, both as PIC floats. The bytes
		' from 8 onward depend on the reply length.
		SimpleReadRequest(VARS_SM1W.VAR_REALTIME_PARAMS, cmd)
		Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())

		'Valori temperatura relativa e umidita
		Dim Temp(3) As Byte
		Dim RH(3) As Byte
		For i As Integer = 0 To 3
			Temp(i) = CType(b(i), Byte)
			RH(i) = CType(b(4 + i), Byte)
		Next

		' The type is at b(10) when the reply is longer than 10 bytes and at b(8) when it is
		' exactly 9. Otherwise it is 0. Example: in a 10-byte reply the type becomes 0, State is
		' b(8) and First is b(9). An 11-byte reply also takes its type from b(10).
		If b.Length > 10 Then
			rt.Type = b(10)
		Else
			If b.Length = 9 Then
				rt.Type = b(8)
			Else
				rt.Type = 0
			End If
		End If

		With rt
			If b.Length > 9 Then
				.State = b(8)
				.First = b(9)
			End If
			.Temperature = Value.PicFloattoPC(Temp)
			.Humidity = Value.PicFloattoPC(RH)
		End With

	End Sub

	''' <summary>Legge la variabile tipo sensore del device C202URT</summary>
	''' <param name="cmd"></param>
	''' <param name="st">Parametro di ritorno</param>
	''' <remarks></remarks>
	Protected Sub ReadSensorType(ByVal cmd As TaskCommand, ByRef st As Byte)

		' Sends the two-byte command {5, 11} with no data and returns the first byte of the reply
		' in cmd.RtnArgs(0).
		Dim var As VARS_SM1W = VARS_SM1W.VAR_IS_FIRST_TIME
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		Dim buff_Command(1) As Byte

		buff_Command(0) = 5
		buff_Command(1) = 11

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
			End With
			' The protocol configuration is always taken from the VAR_IS_FIRST_TIME entry,
			' whichever variable cmd was built for. This helper overwrites cmd.Args and
			' cmd.ProtocolConfig on the caller's command.
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			'English = Copy the parameter sent to the device
			Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())
			st = b(0)
		End With

	End Sub

	''' <summary>Scrive la variabile tipo sensore del device C202URT</summary>
	''' <param name="cmd"></param>
	''' <param name="st">Parametro da scrivere</param>
	''' <remarks></remarks>
	Protected Sub WriteSensorType(ByVal cmd As TaskCommand, ByVal st As Byte)

		Dim var As VARS_SM1W = VARS_SM1W.VAR_IS_FIRST_TIME
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		Dim buff_Command(1) As Byte

		' The one-byte payload follows the command {6, 11} as a second argument.
		buff(0) = st

		buff_Command(0) = 6
		buff_Command(1) = 11

		'English = Set Command 
		With cmd
			With cmd.Args
				.Clear()
				.Add(buff_Command)
				.Add(buff)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With

	End Sub
	''' <summary>Legge la calibrazione del dispositivo</summary>
	''' <param name="cmd"></param>
	''' <param name="pr"></param>
	''' <remarks></remarks>
	Protected Sub ReadCalib(ByVal cmd As TaskCommand, ByRef pr As C202URT_CALIBR)
		' Byte 0 is the condensation behaviour and byte 1 the broken-probe behaviour. Casting to
		' an enum does not check the value, so undefined bytes pass through unchanged.
		SimpleReadRequest(VARS_SM1W.VAR_CALIBRATION_PARAMS, cmd)
		Dim Buffer() As Byte = CType(cmd.RtnArgs(0), Byte())

		pr.ComportamentoCondensa = CType(Buffer(0), C202URT_CALIBR.COMPORTAMENTO_CONDENSA)

		pr.ComportamentoSondaRotta = CType(Buffer(1), C202URT_CALIBR.COMPORTAMENTO_SONDAROTTA)

	End Sub
	''' <summary>Scrive la calibrazione del dispositivo</summary>
	''' <param name="cmd"></param>
	''' <param name="pr"></param>
	''' <remarks></remarks>
	Protected Overloads Sub WriteCalib(ByVal cmd As TaskCommand, ByRef pr As C202URT_CALIBR)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_CALIBRATION_PARAMS
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(1) As Byte
		' The payload uses the same two-byte order that ReadCalib decodes, so a value that is read
		' and written back keeps its meaning.
		buff(0) = CType(pr.ComportamentoCondensa, Byte)
		buff(1) = CType(pr.ComportamentoSondaRotta, Byte)

		' The command header comes from WriteCommands instead of fixed bytes.
		Dim buff_Command() As Byte = WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS)

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
				.Add(buff)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With
	End Sub

	'Scrive sul dispositivo quale Regsitro del Minimo/Massimo caricare (0x00 = Registro dei dati da 10 Minuti; 0x01 = Registro dei dati da 5 Minuti).
	Protected Sub WriteMinMax(ByVal cmd As TaskCommand, ByVal MinMax As Byte)
		' Unlike the other senders, this one leaves cmd.ProtocolConfig as it already is on the
		' command.
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		buff(0) = MinMax
		With cmd
			With cmd.Args
				.Clear()
				.Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
				.Add(buff)
			End With
			.DriverRequest(vaEvent)
		End With
	End Sub

	''' <summary>
	''' A two-step exchange: {5, 1} with data byte 1, then after a 10 ms pause {6, 1} with no data.
	''' In the reply, byte 0 is the count N, the next N bytes are probe addresses and the N bytes
	''' after those are type codes. Example: {2, a1, a2, 40, 29} gives a DS18B20 probe and a DS2423
	''' probe.
	''' </summary>
	Protected Sub ReadSetup(ByVal cmd As TaskCommand, ByRef pr As Collections.Generic.List(Of C202DP_Probe))
		Dim var As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte, Comm(1) As Byte
		buff(0) = 1	 'manda uno all'inizio per fargli dire quante sono
		Comm(0) = 5
		Comm(1) = 1
		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(Comm)
				.Add(buff)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			Thread.Sleep(10)
			Comm = New Byte() {6, 1}
			'manda adesso per ottenere le info.
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(Comm)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			'English = Copy the parameter sent to the device
			Dim outpar() As Byte = CType(cmd.RtnArgs(0), Byte()) 'tre per scheda (indirizzo scheda, id sensore, id wind)
			Dim num As Integer = outpar(0)


			' With a count of zero nothing is added. A reply shorter than 1 + 2N bytes throws
			' IndexOutOfRangeException in the loop.
			If num > 0 Then	 'primo byte e' quante sono
				For i As Integer = 0 To num - 1
					Dim TestoX As New C202DP_Probe
					TestoX.Address = outpar(1 + i)
					' Type codes 243 and 20 both map to the wind-direction label. Any unlisted
					' code becomes "Unknown".
					Select Case outpar(1 + num + i)
						Case 243, 20
							TestoX.Type = "DS2450 wind direction"
						Case 29
							TestoX.Type = "DS2423 speed direction"
						Case 40
							TestoX.Type = "DS18B20 temperature"
						Case Else
							TestoX.Type = "Unknown"
					End Select
					pr.Add(TestoX)
				Next
			End If
		End With
	End Sub

	''' <summary>
	''' Sends {7, 1} with data byte 1 using the VAR_SETUP_PARAMS protocol configuration. It replaces
	''' the caller's cmd.Args, so anything the command carried before is gone afterwards.
	''' </summary>
	Protected Sub ResetPluviometro(ByVal cmd As TaskCommand)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_SETUP_PARAMS
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte, Comm(1) As Byte
		buff(0) = 1	 'specifichiamo il pluviometro (quello che preleva anche le temperature)

		Comm(0) = 7
		Comm(1) = 1
		'manda adesso per dirgli il pluviometro da inizializzare
		'English = Set Command 
		With cmd
			With cmd.Args
				.Clear()
				.Add(Comm)
				.Add(buff)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With
	End Sub

	''' <summary>Legge i parametri del riscaldatore</summary>
	''' <param name="cmd"></param>
	''' <param name="Risc"></param>
	''' <remarks></remarks>
	Protected Sub ReadRiscaldatore(ByVal cmd As TaskCommand, ByRef Risc As C202DP_RiscaldatoreURT)
		' Reply byte 0 is the enable flag, where any nonzero value means True. Bytes 1–4 hold the
		' switch-off value and bytes 5–8 the switch-on value, each as a PIC float. The read
		' command is {4, 1}.
		Dim var As VARS_SM1W = VARS_SM1W.VAR_AVVIO
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		Dim buff_Command(1) As Byte

		buff_Command(0) = 4
		buff_Command(1) = 1

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			'English = Copy the parameter sent to the device
			Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())
			If b(0) = 0 Then Risc.Enable = False Else Risc.Enable = True
			Dim TSpegn(3) As Byte
			Dim TAccen(3) As Byte
			For i As Integer = 0 To 3
				TSpegn(i) = CType(b(1 + i), Byte)
				TAccen(i) = CType(b(5 + i), Byte)
			Next
			Risc.ValoreSpegnimento = Value.PicFloattoPC(TSpegn)
			Risc.ValoreAccensione = Value.PicFloattoPC(TAccen)
		End With

	End Sub

	''' <summary>Scrive i parametri del riscaldatore</summary>
	''' <param name="cmd"></param>
	''' <param name="Risc">Oggetto C202DP_RiscaldatoreURT da scrivere</param>
	''' <remarks></remarks>
	Protected Sub WriteRiscaldatore(ByVal cmd As TaskCommand, ByVal Risc As C202DP_RiscaldatoreURT)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_AVVIO
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		' The nine-byte payload mirrors the layout ReadRiscaldatore decodes, and it is sent with
		' command {3, 1}.
		Dim buff(8) As Byte

		If Risc.Enable = True Then buff(0) = 1 Else buff(0) = 0

		Dim outpar(3) As Byte, outpar2(3) As Byte
		Value.SinglePCtoPicFloat(Risc.ValoreSpegnimento, outpar)
		Value.SinglePCtoPicFloat(Risc.ValoreAccensione, outpar2)

		For i As Integer = 0 To 3
			buff(1 + i) = outpar(i)
			buff(5 + i) = outpar2(i)
		Next

		Dim buff_Command(1) As Byte
		buff_Command(0) = 3
		buff_Command(1) = 1

		With cmd
			.Args.Clear()
			.Args.Add(buff_Command)
			.Args.Add(buff)
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With
	End Sub

	''' <summary>Legge i parametri della pompa</summary>
	''' <param name="cmd"></param>
	''' <param name="Pump"></param>
	''' <remarks></remarks>
	Protected Sub ReadPump(ByVal cmd As TaskCommand, ByRef Pump As C202DP_Pump)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_PUMP
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		Dim buff_Command(1) As Byte

		buff_Command(0) = 16
		buff_Command(1) = 10

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			'English = Copy the parameter sent to the device
			Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())
			' Byte 0 is the enable flag. Bytes 1–2 hold the sampling minutes and bytes 3–4 the
			' pump-on seconds, each as Int16 in host byte order.
			Pump.Enabled = Byte2Bool(b(0))
			Pump.ProbeSamplingMins = BitConverter.ToInt16(b, 1)
			Pump.PumpONSecs = BitConverter.ToInt16(b, 3)
		End With

	End Sub

	''' <summary>Scrive i parametri della pompa</summary>
	''' <param name="cmd"></param>
	''' <param name="Pump"></param>
	''' <remarks></remarks>
	Protected Sub WritePump(ByVal cmd As TaskCommand, ByVal Pump As C202DP_Pump)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_PUMP
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(4) As Byte

		buff(0) = Bool2Byte(Pump.Enabled)

		Dim outpar(1), outpar2(1) As Byte
		outpar = BitConverter.GetBytes(Pump.ProbeSamplingMins)
		outpar2 = BitConverter.GetBytes(Pump.PumpONSecs)


		' Only the first two bytes of each GetBytes result are copied, matching the two-byte
		' fields that ReadPump decodes. The write command is {17, 10}, against {16, 10} for
		' reading.
		For i As Integer = 0 To 1
			buff(1 + i) = outpar(i)
			buff(3 + i) = outpar2(i)
		Next

		Dim buff_Command(1) As Byte
		buff_Command(0) = 17
		buff_Command(1) = 10

		With cmd
			.Args.Clear()
			.Args.Add(buff_Command)
			.Args.Add(buff)
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With
	End Sub


	''' <summary>Legge/scrive la modalita del digitale di ingresso.</summary>
	''' <param name="cmd"></param>
	''' <param name="stat"></param>
	''' <remarks></remarks>
	Protected Sub ReadDigIntConfig(ByVal cmd As TaskCommand, ByRef stat As Byte)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_URT232_OUT1_PARAMS
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff_Command(1) As Byte

		buff_Command(0) = 19
		buff_Command(1) = 10

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)

			'English = Copy the parameter sent to the device
			Dim b() As Byte = CType(cmd.RtnArgs(0), Byte())
			' The configuration is the single first byte of the reply to {19, 10}.
			' WriteDigIntConfig sends it back with {18, 10}.
			stat = b(0)
		End With

	End Sub
	''' <summary>Legge/scrive la modalita del digitale di ingresso.</summary>
	''' <param name="cmd"></param>
	''' <param name="stat"></param>
	''' <remarks></remarks>
	Protected Sub WriteDigIntConfig(ByVal cmd As TaskCommand, ByVal stat As Byte)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_URT232_OUT1_PARAMS
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(0) As Byte
		buff(0) = stat
		Dim buff_Command(1) As Byte

		buff_Command(0) = 18
		buff_Command(1) = 10

		With cmd
			'English = Set Command 
			With cmd.Args
				.Clear()
				.Add(buff_Command)
				.Add(buff)
			End With
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With

	End Sub


	''' <summary>Scrive il rele</summary>
	''' <param name="cmd"></param>
	''' <param name="status"></param>
	''' <param name="monoStable"></param>
	''' <param name="monoStableTime"> 0 to 32000 msecs</param>
	''' <remarks></remarks>
	Private Sub WriteRele(ByVal cmd As TaskCommand, ByVal status As Boolean, ByVal monoStable As Boolean, ByVal monoStableTime() As Byte)
		Dim var As VARS_SM1W = VARS_SM1W.VAR_INPUTBIT_1
		Dim vaEvent As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
		Dim buff(3) As Byte

		' CByte(True) is 255 in Visual Basic, so a set flag goes out as &HFF and a cleared one as
		' 0. NetRequest builds monoStableTime as exactly two bytes.
		buff(0) = CByte(status)
		buff(1) = CByte(monoStable)
		buff(2) = monoStableTime(0)
		buff(3) = monoStableTime(1)


		Dim buff_Command(1) As Byte
		buff_Command(0) = 20
		buff_Command(1) = 10

		With cmd
			.Args.Clear()
			.Args.Add(buff_Command)
			.Args.Add(buff)
			.ProtocolConfig = _vars.ItemFromID(var).ProtocolConfig
			.DriverRequest(vaEvent)
		End With
	End Sub
#End Region

#Region "Protected"

	Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
		Get
			' LoadWindow runs on every access to this property, and the result is initialised with
			' this device as both arguments.
			Dim Win As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC202DP_2")
			Win.Init("", Me, Me)
			Return Win
		End Get
	End Property

#End Region

#End Region

#Region " IDevice "

	''' <summary>
	''' Restituisce il valore di una variabile di Log
	''' </summary>
	''' <param name="Name">Nome della variabile</param>
	''' <returns>Il valore della variabile</returns>
	''' <remarks></remarks>
	Public Overrides Function GetLogVar(ByVal Name As String) As Object
		' Returns a fixed model string rather than _deviceModel. Unknown names give Nothing.
		Select Case Name
			Case "DeviceModel"
				Return "SM1WC202DP"
			Case "AddressDriver"
				Return Address
			Case "HardwareVersion"
				Return _hardwareVersion
			Case Else
				Return Nothing
		End Select
	End Function

	''' <summary>
	''' Restituisce il valore di una qualsiasi proprietà associata a una variabile 
	''' </summary>
	''' <param name="VarName">Nome della variabile</param>
	''' <param name="PropName">Nome della proprietà</param>
	''' <returns> Il valore della proprietà</returns>
	''' <remarks>cerca la proprietà con reflection e restituisce il valore</remarks>
	Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
		' Only the listed variables are answered. Structured values (realtime, setup, calibration,
		' AVVIO, pump) come back as bytes through BinSerializeEx.ObjectToBytes, and the rest come
		' back as they are. Any exception gives Nothing instead of propagating.
		Dim ReturnValue As Object
		Try
			Dim TheVar As Var = Vars.ItemFromID(VarName)
			Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
				Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_IS_FIRST_TIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_URT232_OUT1_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_PUMP
					Select Case PropName
						Case "VarMon"
							ReturnValue = CType(TheVar.VarMon, Int16)
						Case "Value"
							Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
								Case VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_PUMP
									ReturnValue = BinSerializeEx.ObjectToBytes(TheVar.Value)
								Case Else
									ReturnValue = TheVar.Value
							End Select
						Case "PolledValueAcquired"
							ReturnValue = TheVar.PolledValueAcquired
						Case "Interval"
							ReturnValue = TheVar.Interval
						Case "ValueIsValid"
							ReturnValue = TheVar.ValueIsValid
						Case Else
							ReturnValue = Nothing
					End Select
				Case Else
					ReturnValue = Nothing
			End Select
		Catch ex As Exception
			ReturnValue = Nothing
		End Try

		Return ReturnValue
	End Function

	''' <summary>
	''' Esegue una lettura della variabile specificata
	''' </summary>
	''' <param name="VarName">Nome della variabile</param>
	''' <returns>Il risultato della lettura</returns>
	''' <remarks>esegue il riconoscimento della variabile ed esegue le letture corrette </remarks>
	Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
		' Only the listed variables are read, each with an empty argument list. Any other variable
		' returns Nothing without a read, and lookup exceptions are not caught here.
		Dim TheVar As Var = Vars.ItemFromID(VarName)
		Dim ReturnValue As ZabutLegacy.Calcara.TaskAsyncResult = Nothing
		Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBIT_1,
				VARS_SM1W.VAR_IS_FIRST_TIME, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_SETUP_PARAMS,
				VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_URT232_OUT1_PARAMS, VARS_SM1W.VAR_ADDRESS,
				VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_PUMP
				ReturnValue = TheVar.Read(New ArrayList)
		End Select
		Return ReturnValue
	End Function

	''' <summary>
	''' Esegue una scrittura della variabile specificata
	''' </summary>
	''' <param name="VarName">Nome della variabile</param>
	''' <param name="Value">Nuovo valore</param>
	''' <returns>Il risultato della scrittura</returns>
	''' <remarks>esegue il riconoscimento della variabile ed esegue le scrittura corrette </remarks>
	Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
		Dim TheVar As Var = Vars.ItemFromID(VarName)
		Dim ReturnValue As ZabutLegacy.Calcara.TaskAsyncResult = Nothing
		Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
			Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_IS_FIRST_TIME,
				VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_CALIBRATION_PARAMS,
				VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO, VARS_SM1W.VAR_URT232_OUT1_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_PUMP
				Dim buff As New ArrayList
				Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
					' These three arrive as serialized bytes, the reverse of what GetVarProp
					' returns, and are turned back into objects. A Value that is not a Byte array
					' makes the cast throw.
					Case VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_PUMP
						buff.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
					Case Else
						buff.Add(Value)
				End Select

				' Variables outside the list are never written and the method returns Nothing.
				ReturnValue = TheVar.Write(buff)
		End Select
		Return ReturnValue
	End Function
#End Region

End Class
