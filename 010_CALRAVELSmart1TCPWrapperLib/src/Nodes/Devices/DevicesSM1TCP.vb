' Builds Smart1 Eth device objects by model, and defines serializable setup-table data that turns
' byte codes for device and probe types into display strings. DevicesSM1TCP.Add returns the device
' already stored at an address. Otherwise it picks a concrete device class from the model,
' initializes it with this collection and the address, and then stores it. TableItem holds the
' byte codes for one channel. Its instance properties read its own fields, while shared overloads
' take the codes as arguments and return the same text. SetupTable groups TableItem rows with
' sampling settings and looks them up by channel number.
Imports ZabutLegacy.Adranon

Imports CALRAVEL.Exceptions
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices

Namespace Nodes.Devices
''' <summary>
''' Questa classe abilita l'utilizzo di PRITAVIK_DAC per device Smart1 Eth.
''' 
''' In unione con la specica classe driver dll, come ad esempio Smart1TCP_2_CALRAVEL, 
''' fornisce tutte le funzionalita di comunicazione per tutti i modelli di device Smart1 Eth.
''' </summary>
Public Class DevicesSM1TCP
    Inherits Global.CALRAVEL.Nodes.Devices.Devices

    ''' <summary>
    ''' Gets or creates the device for an address, so callers can call Add for every variable
    ''' without creating a second device for the same DeviceAddress. The ByRef parameter is only
    ''' read here, never reassigned.
    ''' </summary>
    Public Overrides Function Add(ByRef TheVarAddress As VarAddress) As Device
        ' A later call with an address already in the collection returns the first instance, even
        ' if its DeviceModel differs from the one that created it.
        If Me.Contains(TheVarAddress.DeviceAddress) Then
            Return MyBase.Item(TheVarAddress.DeviceAddress)
        End If

        Dim NewDevice As Device
        ' DM_UNKNOWN is passed as the default for the conversion, and its own case builds
        ' DeviceSM1TCPUnknown. The Throw under Case Else is reached only when the converted value
        ' is none of the eight listed members.
        Select Case SafeTo.ToEnumItem(TheVarAddress.DeviceModel, DEVICE_MODEL_SM1TCP.DM_UNKNOWN)
            Case DEVICE_MODEL_SM1TCP.DM_WD
                NewDevice = New DeviceSM1TCPWD
            Case DEVICE_MODEL_SM1TCP.DM_D9050
                NewDevice = New DeviceSM1TCPD9050
            Case DEVICE_MODEL_SM1TCP.DM_D9018
                NewDevice = New DeviceSM1TCPD9018
            Case DEVICE_MODEL_SM1TCP.DM_PROBEETH
                NewDevice = New DeviceSM1TCPPROBEETH
            Case DEVICE_MODEL_SM1TCP.DM_IMPCOUNT
                NewDevice = New DeviceSM1TCPIMPCOUNT
            Case DEVICE_MODEL_SM1TCP.DM_METEO
                NewDevice = New DeviceSM1TCPMETEO
            Case DEVICE_MODEL_SM1TCP.DM_D9019
                NewDevice = New DeviceSM1TCPD9019
            Case DEVICE_MODEL_SM1TCP.DM_UNKNOWN
                NewDevice = New DeviceSM1TCPUnknown
            Case Else
                ' Throwing here happens before Init and MyBase.Add, so the collection is left
                ' unchanged for an unsupported model.
                Throw New CALRAVELException(CALRAVEL_ERR.xInvalidDeviceModel)
        End Select

        ' Init runs before MyBase.Add, so the device already knows its parent and address when it
        ' becomes visible in the collection. If Init throws, nothing is stored.
        NewDevice.Init(Me, TheVarAddress)

        MyBase.Add(NewDevice)

        Return NewDevice
    End Function

    ''' <summary>
    ''' Initialization here only delegates to InitBase with the parent node. No model-specific setup
    ''' happens at the collection level.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As Node)
        InitBase(TheParent)
    End Sub
End Class

#Region "Contenitore Struttura Tecnica"
#Region "Classe 'TableItem'"
    ''' <summary>
    ''' One row of the technical table, describing the device and probe wired to a single channel.
    ''' Every field is a raw byte, and the string properties below give readable text for the codes.
    ''' </summary>
    <Serializable()> _
    Public Class TableItem

        ''' <summary>
        ''' Channel is the key that SetupTable.GetItemFromChannel matches on. DeviceType selects
        ''' which probe enum applies to ProbeType.
        ''' </summary>
        Public Channel As Byte
        Public DeviceType As Byte
        Public Address As Byte
        Public ProbeType As Byte

        ''' <summary>
        ''' Compares the raw byte with DEV_TYPE members; for example, DeviceType 12 gives "CAREL
        ''' IR33Z9MR20 (Pressione)". Any byte with no member, such as 0 or 7 to 9, falls to Case
        ''' Else and gives an empty string instead of an error.
        ''' </summary>
        Public ReadOnly Property DeviceTypeStr() As String
            Get
                Select Case DeviceType
                    Case DEV_TYPE.DT_C202
                        Return "C202 DAM"
                    Case DEV_TYPE.DT_DIGITAL
                        Return "C202 4I (2I2O)"
                    Case DEV_TYPE.DT_CAREL33
                        Return "CAREL IR33C0HB0M"
                    Case DEV_TYPE.DT_CAREL32
                        Return "CAREL IR32"
                    Case DEV_TYPE.DT_CAREL33Z9MR20
                        Return "CAREL IR33Z9MR20 (Pressione)"
                    Case DEV_TYPE.DT_CAREL33W7LR20
                        Return "CAREL IR33W7LR20"
                    Case DEV_TYPE.DT_C202_URT
                        Return "C202 Digital Probes"
                    Case DEV_TYPE.DT_PRB_URT_SHT71
                        Return "PRB-D1"
                    Case DEV_TYPE.DT_PRB_DS18B20
                        Return "PRB-D2"
                    Case DEV_TYPE.DT_PRB_URT_SHT21
                        Return "PRB-D3"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Shared overload with the same mapping for a code that is not held in an instance. The
        ''' instance property repeats this table, so a new device type must be added to both.
        ''' </summary>
        Public Shared ReadOnly Property DeviceTypeStr(ByVal iDeviceType As Byte) As String
            Get
                Select Case iDeviceType
                    Case DEV_TYPE.DT_C202
                        Return "C202 DAM"
                    Case DEV_TYPE.DT_DIGITAL
                        Return "C202 4I (2I2O)"
                    Case DEV_TYPE.DT_CAREL33
                        Return "CAREL IR33C0HB0M"
                    Case DEV_TYPE.DT_CAREL32
                        Return "CAREL IR32"
                    Case DEV_TYPE.DT_CAREL33Z9MR20
                        Return "CAREL IR33Z9MR20 (Pressione)"
                    Case DEV_TYPE.DT_CAREL33W7LR20
                        Return "CAREL IR33W7LR20"
                    Case DEV_TYPE.DT_C202_URT
                        Return "C202 Digital Probes"
                    Case DEV_TYPE.DT_PRB_URT_SHT71
                        Return "PRB-D1"
                    Case DEV_TYPE.DT_PRB_DS18B20
                        Return "PRB-D2"
                    Case DEV_TYPE.DT_PRB_URT_SHT21
                        Return "PRB-D3"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' C202 probe codes: 1 gives "PT100" and 2 gives "4-20mA". Every other byte gives an empty
        ''' string.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrC202() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_C202.PT_PT100
                        Return "PT100"
                    Case PROBE_TYPE_C202.PT_MA
                        Return "4-20mA"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrC202(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_C202.PT_PT100
                        Return "PT100"
                    Case PROBE_TYPE_C202.PT_MA
                        Return "4-20mA"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        'TAB Techn.
        Public ReadOnly Property ProbeTypeStrC202URT() As String
            Get
                ' Covers all six PROBE_TYPE_URT codes. It is the only URT lookup that names
                ' pressure, wind and rain, and ProbeTypeStr uses it for DT_C202_URT.
                Select Case ProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case PROBE_TYPE_URT.PT_UR
                        Return "Humidity"
                    Case PROBE_TYPE_URT.PT_PRESSURE
                        Return "Pressure"
                    Case PROBE_TYPE_URT.PT_WIND_SPEED
                        Return "Wind Speed"
                    Case PROBE_TYPE_URT.PT_WIND_DIRECTION
                        Return "Wind Direction"
                    Case PROBE_TYPE_URT.PT_RAIN
                        Return "Rain"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrC202URT(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case PROBE_TYPE_URT.PT_UR
                        Return "Humidity"
                    Case PROBE_TYPE_URT.PT_PRESSURE
                        Return "Pressure"
                    Case PROBE_TYPE_URT.PT_WIND_SPEED
                        Return "Wind Speed"
                    Case PROBE_TYPE_URT.PT_WIND_DIRECTION
                        Return "Wind Direction"
                    Case PROBE_TYPE_URT.PT_RAIN
                        Return "Rain"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Digital device codes 1 to 4 map to "Ingresso 1" to "Ingresso 4". The label number
        ''' follows the code.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrDigital() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN1
                        Return "Ingresso 1"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN2
                        Return "Ingresso 2"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN3
                        Return "Ingresso 3"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN4
                        Return "Ingresso 4"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrDigital(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN1
                        Return "Ingresso 1"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN2
                        Return "Ingresso 2"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN3
                        Return "Ingresso 3"
                    Case PROBE_TYPE_DIGITAL.PT_DIGIN4
                        Return "Ingresso 4"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' The IR32 controller has a single probe code, so only ProbeType 1 returns text.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrIR32() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_CAREL32.PT_PROBE1
                        Return "Probe 1"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrIR32(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_CAREL32.PT_PROBE1
                        Return "Probe 1"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' IR33 codes 1 to 5 map to "Probe 1" to "Probe 5". A code of 6 or more returns an empty
        ''' string.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrIR33() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_CAREL33.PT_PROBE1
                        Return "Probe 1"
                    Case PROBE_TYPE_CAREL33.PT_PROBE2
                        Return "Probe 2"
                    Case PROBE_TYPE_CAREL33.PT_PROBE3
                        Return "Probe 3"
                    Case PROBE_TYPE_CAREL33.PT_PROBE4
                        Return "Probe 4"
                    Case PROBE_TYPE_CAREL33.PT_PROBE5
                        Return "Probe 5"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrIR33(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_CAREL33.PT_PROBE1
                        Return "Probe 1"
                    Case PROBE_TYPE_CAREL33.PT_PROBE2
                        Return "Probe 2"
                    Case PROBE_TYPE_CAREL33.PT_PROBE3
                        Return "Probe 3"
                    Case PROBE_TYPE_CAREL33.PT_PROBE4
                        Return "Probe 4"
                    Case PROBE_TYPE_CAREL33.PT_PROBE5
                        Return "Probe 5"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Two probe codes only. ProbeTypeStr also uses this lookup for DT_CAREL33W7LR20, so a
        ''' W7LR20 device with ProbeType 3 returns an empty string.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrIR33Z9MR20() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_CAREL33Z9MR20.PT_PROBE1
                        Return "Probe 1"
                    Case PROBE_TYPE_CAREL33Z9MR20.PT_PROBE2
                        Return "Probe 2"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrIR33Z9MR20(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_CAREL33Z9MR20.PT_PROBE1
                        Return "Probe 1"
                    Case PROBE_TYPE_CAREL33Z9MR20.PT_PROBE2
                        Return "Probe 2"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>
        ''' Recognizes only codes 1 and 2 of PROBE_TYPE_URT. ProbeTypeStr uses it for both
        ''' DT_PRB_URT_SHT71 and DT_PRB_URT_SHT21, so ProbeType 3 on such a device returns an empty
        ''' string, although the same byte means "Pressure" for DT_C202_URT.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrURTSTH71() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case PROBE_TYPE_URT.PT_UR
                        Return "Humidity"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrURTSTH71(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case PROBE_TYPE_URT.PT_UR
                        Return "Humidity"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Only code 1 is recognized, giving "Temperature". For example, DeviceType 5 with
        ''' ProbeType 2 returns an empty string.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStrDS18B20() As String
            Get
                Select Case ProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        Public Shared ReadOnly Property ProbeTypeStrDS18B20(ByVal iProbeType As Byte) As String
            Get
                Select Case iProbeType
                    Case PROBE_TYPE_URT.PT_PT100
                        Return "Temperature"
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Chooses the probe lookup from DeviceType, because the same ProbeType byte means
        ''' different things per device. For example, DeviceType 11 with ProbeType 3 gives "Probe
        ''' 3", but DeviceType 1 with ProbeType 3 gives an empty string. Two device types share each
        ''' of two lookups: W7LR20 uses the Z9MR20 table, and SHT21 uses the SHT71 table.
        ''' </summary>
        Public ReadOnly Property ProbeTypeStr() As String
            Get
                Select Case DeviceType
                    Case DEV_TYPE.DT_C202
                        Return ProbeTypeStrC202
                    Case DEV_TYPE.DT_C202_URT
                        Return ProbeTypeStrC202URT
                    Case DEV_TYPE.DT_DIGITAL
                        Return ProbeTypeStrDigital
                    Case DEV_TYPE.DT_CAREL33
                        Return ProbeTypeStrIR33
                    Case DEV_TYPE.DT_CAREL32
                        Return ProbeTypeStrIR32
                    Case DEV_TYPE.DT_CAREL33Z9MR20
                        Return ProbeTypeStrIR33Z9MR20
                    Case DEV_TYPE.DT_CAREL33W7LR20
                        Return ProbeTypeStrIR33Z9MR20
                    Case DEV_TYPE.DT_PRB_DS18B20
                        Return ProbeTypeStrDS18B20
                    Case DEV_TYPE.DT_PRB_URT_SHT71
                        Return ProbeTypeStrURTSTH71
                    Case DEV_TYPE.DT_PRB_URT_SHT21
                        Return ProbeTypeStrURTSTH71
                    Case Else
                        Return ""
                End Select
            End Get
        End Property
        ''' <summary>
        ''' Shared form of the same dispatch, taking both codes as arguments. Its case list must
        ''' stay in step with the instance property above.
        ''' </summary>
        Public Shared ReadOnly Property ProbeTypeStr(ByVal iDevType As Byte, ByVal iProbeType As Byte) As String
            Get
                Select Case iDevType
                    Case DEV_TYPE.DT_C202
                        Return TableItem.ProbeTypeStrC202(iProbeType)
                    Case DEV_TYPE.DT_C202_URT
                        Return TableItem.ProbeTypeStrC202URT(iProbeType)
                    Case DEV_TYPE.DT_DIGITAL
                        Return TableItem.ProbeTypeStrDigital(iProbeType)
                    Case DEV_TYPE.DT_CAREL33
                        Return TableItem.ProbeTypeStrIR33(iProbeType)
                    Case DEV_TYPE.DT_CAREL32
                        Return TableItem.ProbeTypeStrIR32(iProbeType)
                    Case DEV_TYPE.DT_CAREL33Z9MR20
                        Return TableItem.ProbeTypeStrIR33Z9MR20(iProbeType)
                    Case DEV_TYPE.DT_CAREL33W7LR20
                        Return TableItem.ProbeTypeStrIR33Z9MR20(iProbeType)
                    Case DEV_TYPE.DT_PRB_DS18B20
                        Return TableItem.ProbeTypeStrDS18B20(iProbeType)
                    Case DEV_TYPE.DT_PRB_URT_SHT71
                        Return TableItem.ProbeTypeStrURTSTH71(iProbeType)
                    Case DEV_TYPE.DT_PRB_URT_SHT21
                        Return TableItem.ProbeTypeStrURTSTH71(iProbeType)
                    Case Else
                        Return ""
                End Select
            End Get
        End Property


        ''' <summary>
        ''' Each probe enum starts again at 1, so a probe value is meaningful only together with the
        ''' DeviceType stored in the same TableItem.
        ''' </summary>
        <Serializable()> _
        Public Enum PROBE_TYPE_C202
            PT_PT100 = 1
            PT_MA = 2
        End Enum

        <Serializable()> _
        Public Enum PROBE_TYPE_CAREL32
            PT_PROBE1 = 1
        End Enum
        <Serializable()> _
        Public Enum PROBE_TYPE_CAREL33
            PT_PROBE1 = 1
            PT_PROBE2 = 2
            PT_PROBE3 = 3
            PT_PROBE4 = 4
            PT_PROBE5 = 5
        End Enum
        <Serializable()> _
        Public Enum PROBE_TYPE_CAREL33Z9MR20
            PT_PROBE1 = 1
            PT_PROBE2 = 2
        End Enum
        <Serializable()> _
        Public Enum PROBE_TYPE_DIGITAL
            PT_DIGIN1 = 1
            PT_DIGIN2 = 2
            PT_DIGIN3 = 3
            PT_DIGIN4 = 4
        End Enum
        'TAB Techn.
        <Serializable()> _
        Public Enum PROBE_TYPE_URT
            ''' <summary>
            ''' PT_PT100 is code 1 in the URT lookups, and all of them label it "Temperature".
            ''' </summary>
            PT_PT100 = 1
            PT_UR = 2
            PT_PRESSURE = 3
            PT_WIND_SPEED = 4
            PT_WIND_DIRECTION = 5
            PT_RAIN = 6
        End Enum

        ''' <summary>
        ''' Values jump from 6 to 10, so bytes 7 to 9, and 0, have no member. The lookups above then
        ''' return an empty string for them.
        ''' </summary>
        <Serializable()> _
        Public Enum DEV_TYPE
            DT_C202 = 1
            DT_DIGITAL = 2
            DT_C202_URT = 3
            DT_PRB_URT_SHT71 = 4
            DT_PRB_DS18B20 = 5
            DT_PRB_URT_SHT21 = 6
            DT_CAREL32 = 10
            DT_CAREL33 = 11
            DT_CAREL33Z9MR20 = 12
            DT_CAREL33W7LR20 = 13
        End Enum
    End Class
#End Region
#Region "Classe 'SetupTable'"
    ''' <summary>
    ''' Channel table with its header settings: a data-logging flag byte, the channel count and the
    ''' sampling time split into minutes and seconds. These are stored as given; nothing here checks
    ''' them against Channels.Count.
    ''' </summary>
    <Serializable()> _
    Public Class SetupTable
        Public DlEnabled As Byte
        Public ChannelNumber As Byte
        Public SamplingTimeMin As Byte
        Public SamplingTimeSec As Byte
        ''' <summary>
        ''' Created inline, so a new SetupTable starts with an empty list instead of Nothing.
        ''' Because the field is public, a caller that sets it to Nothing would make
        ''' GetItemFromChannel throw.
        ''' </summary>
        Public Channels As New List(Of TableItem)
        ''' <summary>
        ''' Linear scan that returns the first row whose Channel equals ch, or Nothing when none
        ''' matches. If two rows share a channel, the later one is never returned. Channel is a
        ''' byte, so a value of ch outside 0 to 255 never matches.
        ''' </summary>
        Public Function GetItemFromChannel(ByVal ch As Integer) As TableItem
            For Each di As TableItem In Channels
                If di.Channel = ch Then Return di
            Next
            Return Nothing
        End Function
    End Class
#End Region
#End Region
End Namespace
