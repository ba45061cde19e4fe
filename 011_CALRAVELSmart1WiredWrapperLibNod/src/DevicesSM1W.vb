' Creates the devices of a Smart1 wired collection from a variable address. Add picks the concrete
' Device subclass matching the address's DeviceModel, initialises it with this collection as
' parent, and stores it; an address already present returns the existing device instead. Init only
' hands the parent to the base initialisation.
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Castiddana
Imports CALRAVEL
Imports CALRAVEL.Cache
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Vars
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Devices.Enums

Public Class DevicesSM1W
	Inherits CALRAVEL.Nodes.Devices.Devices

#Region " Existing Devices "

	''' <summary>
	''' Serial RS232 and virtual RS232 ports get a device address from GetNewDevice232Address,
	''' written back through the ByRef parameter so the caller sees it, and the Contains check then
	''' uses that address. A device already holding the address is returned as it is, without
	''' another Init.
	''' </summary>
	Public Overrides Function Add(ByRef TheVarAddress As CALRAVEL.Vars.VarAddress) As Device

		'se porta seriale alloco un deviceaddress fittizio
		If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SerialRS232 Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SerialVirtual_RS232 Then
			TheVarAddress.DeviceAddress = Me.GetNewDevice232Address
		End If

		If Me.Contains(TheVarAddress.DeviceAddress) Then Return Me.Item(TheVarAddress.DeviceAddress)

		Dim newDevice As Device
		' DeviceModel is converted with 0 as the fallback when it cannot be parsed, and that value
		' goes through the same Select. Any value without a Case throws
		' CALRAVEL_ERR_DEVICEMODEL_UNDEFINED, so no device is created or stored.
		Dim _model As DEVICE_MODEL_SM1W = SafeTo.ToEnumItem(Of DEVICE_MODEL_SM1W)(TheVarAddress.DeviceModel, 0)
		Select Case _model

			Case DEVICE_MODEL_SM1W.DM_ANALOG_PROBE
				newDevice = New DeviceSM1WProbe

			Case DEVICE_MODEL_SM1W.DM_PT100DL
				newDevice = New DeviceSM1WPT100DL

			Case DEVICE_MODEL_SM1W.DM_DIGITAL_7_IN
				newDevice = New DeviceSM1WDigital7Input

			Case DEVICE_MODEL_SM1W.DM_RELE
				newDevice = New DeviceSM1WRele

			Case DEVICE_MODEL_SM1W.DM_METEODL
				newDevice = New DeviceSM1WMeteoDL

			Case DEVICE_MODEL_SM1W.DM_URT
				newDevice = New DeviceSM1WURT

			Case DEVICE_MODEL_SM1W.DM_URT_DL
				newDevice = New DeviceSM1WURTDL

			Case DEVICE_MODEL_SM1W.DM_C116_232
				newDevice = New DeviceSM1WC116

			Case DEVICE_MODEL_SM1W.DM_URT_232
				newDevice = New DeviceSM1WURT232

			Case DEVICE_MODEL_SM1W.DM_URT485
				newDevice = New DeviceSM1WURT485

			Case DEVICE_MODEL_SM1W.DM_C825
				newDevice = New DeviceSM1WC825

			Case DEVICE_MODEL_SM1W.DM_C202DAM
				newDevice = New DeviceSM1WC202DAM

			Case DEVICE_MODEL_SM1W.DM_C202DAMW
				newDevice = New DeviceSM1WC202DAMW

			Case DEVICE_MODEL_SM1W.DM_D9050
				newDevice = New DeviceSM1WD9050

			Case DEVICE_MODEL_SM1W.DM_C2022I2O
				newDevice = New DeviceSM1WC2022I2O

			Case DEVICE_MODEL_SM1W.DM_C2024I
				newDevice = New DeviceSM1WC2024I

			Case DEVICE_MODEL_SM1W.DM_C309
				newDevice = New DeviceSM1WC309

			Case DEVICE_MODEL_SM1W.DM_C306
				newDevice = New DeviceSM1WC306

			Case DEVICE_MODEL_SM1W.DM_D125
				newDevice = New DeviceSM1WD125

			Case DEVICE_MODEL_SM1W.DM_WD
				newDevice = New DeviceSM1WWD

			Case DEVICE_MODEL_SM1W.DM_EASYLINK
				newDevice = New DeviceSM1WEASYLINK

			Case DEVICE_MODEL_SM1W.DM_C310
				newDevice = New DeviceSM1WC310

			Case DEVICE_MODEL_SM1W.DM_CLF485
				newDevice = New DeviceSM1WCLF485

			Case DEVICE_MODEL_SM1W.DM_C202R2
				newDevice = New DeviceSM1WC202R2

			Case DEVICE_MODEL_SM1W.DM_CRF
				newDevice = New DeviceSM1WCRF

			Case DEVICE_MODEL_SM1W.DM_C2024O
				newDevice = New DeviceSM1WC2024O

			Case DEVICE_MODEL_SM1W.DM_D9020
				newDevice = New DeviceSM1WD9020

			Case DEVICE_MODEL_SM1W.DM_C312
				newDevice = New DeviceSM1WC312

			Case DEVICE_MODEL_SM1W.DM_C312_RADIO_TEST
				newDevice = New DeviceSM1WC312RadioTest

			Case DEVICE_MODEL_SM1W.DM_D9040
				newDevice = New DeviceSM1WD9040

			Case DEVICE_MODEL_SM1W.DM_C202URT
				newDevice = New DeviceSM1WC202URT

			Case DEVICE_MODEL_SM1W.DM_C202L2
				newDevice = New DeviceSM1WC202L2

			Case DEVICE_MODEL_SM1W.DM_C202MOVE
				newDevice = New DeviceSM1WC202Move

			Case DEVICE_MODEL_SM1W.DM_C118
				newDevice = New DeviceSM1WC118

			Case DEVICE_MODEL_SM1W.DM_C309P
				newDevice = New DeviceSM1WC309_P

			Case DEVICE_MODEL_SM1W.DM_UNKNOWN
				newDevice = New DeviceSM1WUnknown

			Case Else
				Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_DEVICEMODEL_UNDEFINED)

		End Select

		' Init runs before MyBase.Add, so a device whose Init throws is never stored. For
		' DeviceSM1WWD, this call is where its port settings and name are fixed.
		newDevice.Init(Me, TheVarAddress)
		MyBase.Add(newDevice)

		Return newDevice

	End Function

	Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Node)
		MyBase.InitBase(TheParent)
	End Sub

#End Region

End Class
