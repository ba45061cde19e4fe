' Registers the variable set of one wired device model, fixes its identity and prepares its
' communication port. Init runs DefineDevice first, adapts the serial settings in the address's
' NetConfig to the port type, hands the address to InitBase, then subscribes to driver server
' events and, when the port is judged to be USB, starts two WMI watchers for device arrival and
' removal. CreateVars builds every variable from one VarAddress whose ID and EnumID are rewritten
' before each _vars.Add, all taking the short-operation protocol values. The fields _portName,
' _isUSB and _serialExists are set in Init and read again by DeviceRemovedEvent.
#Region "imports"

Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Globals
Imports System.IO.Ports
Imports PeldedorLegacy.Castiddana
Imports System.Management

#End Region

Partial Public Class DeviceSM1WC312
	Inherits DeviceSM1W

#Region "declarations"

#End Region

#Region "vars creation"

	''' <summary>
	''' Builds the device's variables by reusing TheVarAddress: for each variable the enum member
	''' name goes into ID and the member itself into EnumID, then the address is passed to
	''' _vars.Add, so each assignment pair must stay directly before its own Add. Variables added
	''' before the VarConfig switch near the end carry DataloggerSupported False, those after it
	''' carry True.
	''' </summary>
	Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

		_varAddress = TheVarAddress

		Dim TheVarConfig As New VarConfig

		' The driver is reached through two parent levels; its short-operation config is the one
		' every variable below takes its protocol values from.
		Dim dr As Driver = Me.Parent.Parent.Driver
		Dim prot As ProtocolConfig = dr.DefaultShortOperation

		' Raises the short-operation timing to floors of 300 ms between requests and 3000 ms read
		' timeout without lowering larger values: a BetweenRequestsMsecs of 100 becomes 300, one
		' of 500 stays 500. The floors are applied before any variable takes its values from prot.
		If prot.Timeouts.BetweenRequestsMsecs < 300 Then prot.Timeouts.BetweenRequestsMsecs = 300
		If prot.Timeouts.ReadTimeoutMsecs < 3000 Then prot.Timeouts.ReadTimeoutMsecs = 3000

		Dim prot_L As ProtocolConfig = dr.DefaultLongOperation
		' DTR and RTS are enabled on the port config, and the changed NetConfig is assigned back
		' to TheVarAddress so the address handed to every Add below carries these line settings.
		Dim nc As NetConfig = TheVarAddress.NetConfig
		nc.Port.DTREnabled = True
		nc.Port.RTSEnabled = True
		TheVarAddress.NetConfig = nc

		'disabilito funzionalita' varconfiguration
		TheVarConfig.DataloggerSupported = False
		' The config with DataloggerSupported False is attached before the first Add, so every
		' variable up to the switch further down is created with it.
		TheVarAddress.VarConfig = TheVarConfig

		'firmware version
		TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
		' Variables added without a SetVarValueBehaviour call, like this one, keep whatever
		' behaviour _vars.Add gives them; the others override it right after adding.
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'serial number
		TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
		Dim tmp_var0 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var0.ProtocolConfig.GetValuesFrom(prot)
		' Behaviour flags are combined with Or as a bit set: this variable is neither written to
		' the saved file nor written to the driver. The same pair recurs on many of the
		' configuration variables below.
		tmp_var0.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'device address
		TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
		Dim tmp_var1 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var1.ProtocolConfig.GetValuesFrom(prot)
		tmp_var1.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'datalogger time
		TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
		Dim tmp_var2 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var2.ProtocolConfig.GetValuesFrom(prot)
		tmp_var2.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'trigger time
		TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
		Dim tmp_var3 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var3.ProtocolConfig.GetValuesFrom(prot)
		tmp_var3.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'sampling channel
		TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL
		Dim tmp_var4 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var4.ProtocolConfig.GetValuesFrom(prot)
		tmp_var4.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile real time params
		TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile start mission
		TheVarAddress.ID = VARS_SM1W.VAR_START_MISSION.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_START_MISSION
		Dim tmp_var5 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var5.ProtocolConfig.GetValuesFrom(prot)
		tmp_var5.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile stop mission
		TheVarAddress.ID = VARS_SM1W.VAR_STOP_MISSION.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_STOP_MISSION
		Dim tmp_var6 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var6.ProtocolConfig.GetValuesFrom(prot)
		tmp_var6.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile sensor type
		TheVarAddress.ID = VARS_SM1W.VAR_SENSOR_TYPE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_SENSOR_TYPE
		Dim tmp_var7 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var7.ProtocolConfig.GetValuesFrom(prot)
		tmp_var7.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile erase ram
		TheVarAddress.ID = VARS_SM1W.VAR_ERASE_RAM.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_ERASE_RAM
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile alarms
		TheVarAddress.ID = VARS_SM1W.VAR_ALARMS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_ALARMS
		Dim tmp_var8 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var8.ProtocolConfig.GetValuesFrom(prot)
		tmp_var8.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile calibration params
		TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
		Dim tmp_var9 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var9.ProtocolConfig.GetValuesFrom(prot)
		tmp_var9.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile raw sample
		TheVarAddress.ID = VARS_SM1W.VAR_RAW_SAMPLE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_RAW_SAMPLE
		' Raw, uncalibrated and plain sample, RSSI, reset and both debug variables are added one
		' after another with only the protocol values and the default behaviour.
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile uncal sample
		TheVarAddress.ID = VARS_SM1W.VAR_UNCAL_SAMPLE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_UNCAL_SAMPLE
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile sample
		TheVarAddress.ID = VARS_SM1W.VAR_SAMPLE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_SAMPLE
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variable RSSI
		TheVarAddress.ID = VARS_SM1W.VAR_RSSI.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_RSSI
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variable reset device
		TheVarAddress.ID = VARS_SM1W.VAR_RESET_DEVICE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_RESET_DEVICE
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variable debug on
		TheVarAddress.ID = VARS_SM1W.VAR_DEBUG_ON.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DEBUG_ON
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variable debug off
		TheVarAddress.ID = VARS_SM1W.VAR_DEBUG_OFF.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DEBUG_OFF
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile lifemessage time
		TheVarAddress.ID = VARS_SM1W.VAR_LIFEMESSAGE_TIME.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_LIFEMESSAGE_TIME
		Dim tmp_var10 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var10.ProtocolConfig.GetValuesFrom(prot)
		tmp_var10.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile rec time after lifemessage
		TheVarAddress.ID = VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE
		Dim tmp_var11 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var11.ProtocolConfig.GetValuesFrom(prot)
		tmp_var11.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile ack rec timeout
		TheVarAddress.ID = VARS_SM1W.VAR_ACK_REC_TIMEOUT.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_ACK_REC_TIMEOUT
		Dim tmp_var12 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var12.ProtocolConfig.GetValuesFrom(prot)
		tmp_var12.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile avvio
		TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO
		Dim tmp_var13 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var13.ProtocolConfig.GetValuesFrom(prot)
		tmp_var13.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile mission auto params
		TheVarAddress.ID = VARS_SM1W.VAR_MISSION_AUTO_PARAMS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_MISSION_AUTO_PARAMS
		Dim tmp_var14 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var14.ProtocolConfig.GetValuesFrom(prot)
		tmp_var14.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile battery status
		TheVarAddress.ID = VARS_SM1W.VAR_BATTERY_STATUS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_BATTERY_STATUS
		Dim tmp_var15 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var15.ProtocolConfig.GetValuesFrom(prot)
		' Battery status is the one variable in this method that also gets READONLY on top of the
		' DONTWRITEONSAVEDFILE and DONTWRITETODRIVER pair.
		tmp_var15.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.READONLY Or VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile printer settings
		TheVarAddress.ID = VARS_SM1W.VAR_PRINTER_SETTINGS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_PRINTER_SETTINGS
		Dim tmp_var16 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var16.ProtocolConfig.GetValuesFrom(prot)
		tmp_var16.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile force dowload
		TheVarAddress.ID = VARS_SM1W.VAR_FORCE_DOWNLOAD.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_FORCE_DOWNLOAD
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'variabile calibration
		TheVarAddress.ID = VARS_SM1W.VAR_START_CALIBRATION.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_START_CALIBRATION
		_vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(prot)

		'password
		TheVarAddress.ID = VARS_SM1W.VAR_PASSWORD.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_PASSWORD
		Dim tmp_var17 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var17.ProtocolConfig.GetValuesFrom(prot)
		tmp_var17.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile display options
		TheVarAddress.ID = VARS_SM1W.VAR_DISPLAY_OPTIONS.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DISPLAY_OPTIONS
		Dim tmp_var18 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var18.ProtocolConfig.GetValuesFrom(prot)
		tmp_var18.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'variabile signal
		TheVarAddress.ID = VARS_SM1W.VAR_SIGNAL.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_SIGNAL
		Dim tmp_var19 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var19.ProtocolConfig.GetValuesFrom(prot)
		tmp_var19.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DONTWRITETODRIVER)

		'riabilito funzionalita' varconfiguration
		TheVarConfig.DataloggerSupported = True
		' Switches DataloggerSupported to True and reattaches the config, so only the variables
		' added from here on are created with datalogger support.
		TheVarAddress.VarConfig = TheVarConfig

		'datalogger 1
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
		Dim tmp_var20 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var20.ProtocolConfig.GetValuesFrom(prot)
		' Datalogger-side variables swap DONTWRITETODRIVER for DATALOGGERVAR while keeping
		' DONTWRITEONSAVEDFILE; every variable from here to the end of the method, current and lux
		' included, uses this same pair.
		tmp_var20.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 2
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
		Dim tmp_var21 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var21.ProtocolConfig.GetValuesFrom(prot)
		tmp_var21.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'current
		TheVarAddress.ID = VARS_SM1W.VAR_CURRENT.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_CURRENT
		Dim tmp_var22 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var22.ProtocolConfig.GetValuesFrom(prot)
		tmp_var22.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'luxes ?
		TheVarAddress.ID = VARS_SM1W.VAR_LUX.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_LUX
		Dim tmp_var23 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var23.ProtocolConfig.GetValuesFrom(prot)
		tmp_var23.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 3
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL3.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL3
		Dim tmp_var24 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var24.ProtocolConfig.GetValuesFrom(prot)
		tmp_var24.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 4
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL4.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL4
		Dim tmp_var25 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var25.ProtocolConfig.GetValuesFrom(prot)
		tmp_var25.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 5
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL5.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL5
		Dim tmp_var26 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var26.ProtocolConfig.GetValuesFrom(prot)
		tmp_var26.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 6
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL6.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL6
		Dim tmp_var27 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var27.ProtocolConfig.GetValuesFrom(prot)
		tmp_var27.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 7
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL7.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL7
		Dim tmp_var28 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var28.ProtocolConfig.GetValuesFrom(prot)
		tmp_var28.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 8
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL8.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL8
		Dim tmp_var29 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var29.ProtocolConfig.GetValuesFrom(prot)
		tmp_var29.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 9
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL9.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL9
		Dim tmp_var30 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var30.ProtocolConfig.GetValuesFrom(prot)
		tmp_var30.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 11
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL11.ToString
		' The numbered channels run from 9 straight to 11; no channel 10 variable is registered in
		' this method.
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL11
		Dim tmp_var31 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var31.ProtocolConfig.GetValuesFrom(prot)
		tmp_var31.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 12
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL12.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL12
		Dim tmp_var32 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var32.ProtocolConfig.GetValuesFrom(prot)
		tmp_var32.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 13
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL13.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL13
		Dim tmp_var33 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var33.ProtocolConfig.GetValuesFrom(prot)
		tmp_var33.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 14
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL14.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL14
		Dim tmp_var34 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var34.ProtocolConfig.GetValuesFrom(prot)
		tmp_var34.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 15
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL15.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL15
		Dim tmp_var35 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var35.ProtocolConfig.GetValuesFrom(prot)
		tmp_var35.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 16
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL16.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL16
		Dim tmp_var36 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var36.ProtocolConfig.GetValuesFrom(prot)
		tmp_var36.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 17
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL17.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL17
		Dim tmp_var37 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var37.ProtocolConfig.GetValuesFrom(prot)
		tmp_var37.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 18
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL18.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL18
		Dim tmp_var38 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var38.ProtocolConfig.GetValuesFrom(prot)
		tmp_var38.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 19
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL19.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL19
		Dim tmp_var39 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var39.ProtocolConfig.GetValuesFrom(prot)
		tmp_var39.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)

		'datalogger 20
		TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL20.ToString
		TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL20
		Dim tmp_var40 As Var = _vars.Add(Me, TheVarAddress)
		tmp_var40.ProtocolConfig.GetValuesFrom(prot)
		tmp_var40.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DONTWRITEONSAVEDFILE Or VAR_VALUE_BEHAVIOUR.DATALOGGERVAR)


	End Sub

#End Region

#Region "device definition"
	''' <summary>
	''' Sets the identity fields; the model string and the enum value come from the same
	''' DEVICE_MODEL_SM1W member, so the two stay in agreement. Being overridable, a derived model
	''' can replace the identity while reusing Init.
	''' </summary>
	Protected Overridable Sub DefineDevice()
		_deviceType = DEVICE_TYPE.FIELDDEVICE
		_deviceModel = DEVICE_MODEL_SM1W.DM_C312.ToString
		_enumDeviceModel = DEVICE_MODEL_SM1W.DM_C312
		_deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
	End Sub
#End Region

#Region "init"
	''' <summary>
	''' Order matters here: identity first, then the port settings patched into the address, then
	''' InitBase, and only after it the name, the loaders, the driver event subscriptions and the
	''' USB handling, which go through _parent and Parent.
	''' </summary>
	Public Overrides Sub Init(ByVal TheParent As Global.CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

		' DefineDevice runs before InitBase so _deviceType and the model and origin fields are
		' already set when the base initialization runs.
		DefineDevice()

		Dim nc As NetConfig = TheVarAddress.NetConfig
		' The simulation flag and its settings are taken from the incoming address into mFromFile
		' and mFileName before any port handling.
		mFromFile = TheVarAddress.NetConfig.Simulating
		mFileName = TheVarAddress.NetConfig.SimulatingSettings
		' isusb means the configured port name was found among the enumerated serial ports during
		' this call; _isUSB additionally requires "usb" in that port's description.
		Dim isusb = False

		' Plain COM ports and COMMPORTDLB get 4800 baud, 8 data bits, no parity, one stop bit;
		' port types other than these and SERVERPORT keep their settings unchanged and skip
		' detection.
		If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COMMPORT Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COMMPORTDLB Then
			nc.Port.Settings = New PeldedorLegacy.Castiddana.COMMSettings(4800, 8, Parity.None, StopBits.One).ToString
		ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SERVERPORT Then
			' A server port runs at 9600 baud 8N1 and marks the driver as also acting as a server;
			' only this branch enumerates serial ports, so for every other type isusb stays False
			' and _portName is not set here.
			nc.Port.Settings = New PeldedorLegacy.Castiddana.COMMSettings(9600, 8, Parity.None, StopBits.One).ToString
			TheParent.Parent.Driver.IsAlsoServer = True


			_portName = TheVarAddress.NetConfig.Port.Address
			Dim SerialPorts As New PeldedorLegacy.Castiddana.CommSerials
			SerialPorts.Load()

			' Looks for the port whose name equals the configured address and stops at the first
			' match; the description test is case-insensitive through ToLower, so a description
			' such as "USB Serial Port (COM4)" sets _isUSB.
			For Each com As CommSerial In SerialPorts
				If com.PortName = _portName Then
					If com.PortNameAndDescription.ToLower.Contains("usb") = True Then
						_isUSB = True
					End If
					isusb = True
					Exit For
				End If
			Next

		End If

		' The patched NetConfig is written back before InitBase so the base initialization sees
		' the new serial settings.
		TheVarAddress.NetConfig = nc

		'init base class
		InitBase(TheParent, TheVarAddress)

		' The name is the fixed model label plus the friendly address, e.g. "Smart1 Wired C312 "
		' followed by FullFriendlyAddress.
		Name = "Smart1 Wired C312" & " " & TheVarAddress.FullFriendlyAddress

		LoadTriggers()
		LoadBookingInfo()
		LoadChannelInfo()
		LoadDataArrival()
		LoadDataSaved()

		' AddHandler adds a new subscription on every call, so running Init again on the same
		' instance would deliver each driver server event to these handlers twice.
		AddHandler _parent.Parent.Driver.ServerReceivedData, AddressOf ServerReceivedData
		AddHandler _parent.Parent.Driver.ServerWrongMessage, AddressOf ServerWrongMessage

		' When the port was found in this call, the detected USB flag is stored in the parent's
		' settings under "isUSB"; otherwise the last stored value is loaded, False when nothing
		' was saved, so non-server port types inherit the flag from an earlier run.
		If isusb Then
			_parent.Parent.Settings.SetVal(_parent.Parent.Address, "isUSB", _isUSB)
		Else
			_isUSB = CBool(_parent.Parent.Settings.GetVal(_parent.Parent.Address, "isUSB", False))
		End If

		If _isUSB Then
			If Log Then
				Dim _mess As String = String.Format("Porta USB Rilevata")
				_mess += vbNewLine
				' Log lines go to a text file in the assembly directory named after the parent
				' address with "à" replaced by "_" and ":" by "-", so an address "COM3:1" writes
				' to "COM3-1.txt".
				LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", _mess)
			End If
		Else
			If Log Then
				Dim _mess As String = String.Format("Porta USB non rilevata")
				_mess += vbNewLine
				' Without a USB port the log also lists every enumerated port's name and
				' description, one per line, to record what was visible at start-up.
				Dim SerialPorts As New PeldedorLegacy.Castiddana.CommSerials
				SerialPorts.Load()

				For Each com As CommSerial In SerialPorts
					_mess += com.PortNameAndDescription
					_mess += vbNewLine
				Next

				LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", _mess)
			End If
		End If


		If _isUSB Then

			' In Win32_DeviceChangeEvent, EventType 2 is device arrival and 3 is device removal;
			' both queries match any device on the machine, not only this port.
			Dim insertQuery As New WqlEventQuery("SELECT * FROM Win32_DeviceChangeEvent WHERE EventType = 2")
			' The watchers are kept in fields rather than locals, and each is started only after
			' its handler is attached, so no arrival or removal event is raised without a handler.
			insertWatcher = New ManagementEventWatcher(insertQuery)
			AddHandler insertWatcher.EventArrived, AddressOf DeviceInsertedEvent
			insertWatcher.Start()

			Dim removeQuery As New WqlEventQuery("SELECT * FROM Win32_DeviceChangeEvent WHERE EventType = 3")
			removeWatcher = New ManagementEventWatcher(removeQuery)
			AddHandler removeWatcher.EventArrived, AddressOf DeviceRemovedEvent
			removeWatcher.Start()

			If Log Then
				Dim _mess As String = String.Format("Inizializzato evento per rilevamento USB")
				_mess += vbNewLine
				LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", _mess)
			End If

			' _serialExists is set True only when the port was actually found in this call; if
			' _isUSB came from stored settings the watchers still start but the flag keeps its
			' previous value.
			If (isusb) Then
				_serialExists = True
			End If


		End If

	End Sub

#End Region

#Region "Iniezione Eventi USB"
	''' <summary>
	''' Because the removal watcher fires for any device, this handler writes its log line on every
	''' removal but rechecks the system's serial port names before touching state.
	''' </summary>
	Protected Sub DeviceRemovedEvent(ByVal sender As Object, ByVal e As EventArrivedEventArgs)

		If Log Then
			Dim _mess As String = String.Format("Device USB scollegato")
			_mess += vbNewLine
			LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", _mess)
		End If

		' _serialExists is cleared only when _portName is no longer in the list; the match is
		' exact, so _portName must have the same form as the listed names, e.g. "COM4".
		If Not My.Computer.Ports.SerialPortNames.Contains(_portName) Then
			_serialExists = False
		End If
	End Sub

#End Region


End Class
