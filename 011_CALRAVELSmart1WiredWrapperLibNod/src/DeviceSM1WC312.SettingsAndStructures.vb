Imports ZabutLegacy.Calcara.TaskCommand
Imports System.IO
Imports CALRAVEL.Globals.GlobalFunctions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Tasks
Imports CALRAVEL.Frames
Imports System.Management
Imports ZabutLegacy.AliCalcog
Imports StruttureDati


'In questo file campiono gli eventi utilizzati in piu' file della suddivisione partial class 

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W


    'Strutture dati
    'Strutture per l'individuazione automatica di nuove periferiche

    'Gestione automatica di plug play USB
    Protected Sub DeviceInsertedEvent(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
        ' Handler for the USB insert watcher. Any USB insertion arrives here, not only this
        ' logger's, so the port list is checked before anything is reopened. The log file is
        ' named from the parent address with "à" turned into "_" and ":" into "-", since ":"
        ' cannot appear in a Windows file name. An address "A:1" logs to "A-1.txt" in the
        ' assembly folder.
        If Log Then
            Dim Msg As String = String.Format("Rilevato nuovo device USB")

            Msg += vbCrLf
            LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", Msg)

        End If

        'la COM viene gestita solo direttamente quando inserita
        Dim StateNow As Boolean = My.Computer.Ports.SerialPortNames.Contains(_portName)

        ' Exact match of _portName against the serial port names present right now.
        ' _serialExists keeps the state seen at the previous insert, so a port that came back
        ' can be told apart from one that never left.
        If StateNow Then 'verifico esistenza della COM
            'caso 1 era disconnessa e riconnessa
            'caso 2 rimossa e non reinserita quindi nunlla da fare ma la devo tenere in memoria
            If _serialExists Then
                ' The port was already present, so the driver reconnects only when
                ' CountErrorNoDati is above 5. An unrelated USB insert therefore leaves a
                ' working link alone. The counter is zeroed before Connect, so the next
                ' reconnect again needs a count of 6 or more.
                If CountErrorNoDati > 5 Then
                    CountErrorNoDati = 0
                    Parent.Parent.Driver.Connect() 'chiudi e riaprila
                    If Log Then
                        Dim Msg As String = String.Format("Chiusa e riaperta porta seriale")

                        Msg += vbCrLf
                        LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", Msg)

                    End If
                End If
            Else
                'difficile che avvenga, la nascita della nuova comunicazione dovrebbe essere intercetta e scatterebbe l'evento automatico sotto

                _serialExists = True
                ' The port is back after being absent, so the driver reconnects
                ' unconditionally. The forced-download read below is queued only after Connect
                ' has run.
                Parent.Parent.Driver.Connect() 'chiudi e riaprila
                If Log Then
                    Dim Msg As String = String.Format("Chiusa e riaperta porta seriale")

                    Msg += vbCrLf
                    LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", Msg)

                End If
                ' Skipped during a network scan. The TaskAsyncResult from Read is not awaited
                ' here.
                If IsNetScan = False Then
                    Vars.ItemFromID("VAR_FORCE_DOWNLOAD").Read(New ArrayList())
                End If
            End If
        Else
            ' Port gone: only the flag changes and the driver is left as is. The next insert
            ' that finds the port takes the reconnect branch above.
            _serialExists = False
        End If
    End Sub

    ''' <summary>
    ''' Detaches the driver events first, then both WMI watchers, but only for USB loggers.
    ''' Handlers are removed before Stop, so events raised from then on no longer reach this
    ''' instance.
    ''' </summary>
    Protected Overrides Sub Terminate()

        RemoveHandler _parent.Parent.Driver.ServerReceivedData, AddressOf ServerReceivedData
        RemoveHandler _parent.Parent.Driver.ServerWrongMessage, AddressOf ServerWrongMessage

        If _isUSB Then
            ' An exception at any step ends this block there and skips the steps after it. It
            ' is not rethrown.
            Try

                RemoveHandler insertWatcher.EventArrived, AddressOf DeviceInsertedEvent
                insertWatcher.Stop()

                RemoveHandler removeWatcher.EventArrived, AddressOf DeviceRemovedEvent
                removeWatcher.Stop()

                If Log Then
                    Dim Msg As String = String.Format("Rimosso evento per rilevamento USB")

                    Msg += vbCrLf
                    LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", Msg)

                End If

            Catch ex As Exception
                'problemi in uscita
            End Try
        End If

    End Sub

#Region "Load"

    ''' <summary>
    ''' Reads the four trigger values stored under this device's Address. Missing keys give 30,
    ''' 30, 60 and 60. Key names must match SaveTriggers. When _parent is Nothing, nothing is
    ''' read and the current values stay.
    ''' </summary>
    Protected Sub LoadTriggers()
        If _parent IsNot Nothing Then
            _status.triggers.normal_trigger_sec = CType(_parent.Parent.Settings.GetVal(Address, "normal_trigger_sec", 30), UInteger)
            _status.triggers.alarm_trigger_sec = CType(_parent.Parent.Settings.GetVal(Address, "alarm_trigger_sec", 30), UInteger)
            _status.triggers.normal_tx_trigger_sec = CType(_parent.Parent.Settings.GetVal(Address, "normal_tx_trigger_sec", 60), UInteger)
            _status.triggers.alarm_tx_trigger_sec = CType(_parent.Parent.Settings.GetVal(Address, "alarm_tx_trigger_sec", 60), UInteger)
        End If
    End Sub

    ''' <summary>
    ''' Writes the same four keys LoadTriggers reads. Unlike the data timestamps, a failure here
    ''' is not caught.
    ''' </summary>
    Private Sub SaveTriggers()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "normal_trigger_sec", _status.triggers.normal_trigger_sec)
            _parent.Parent.Settings.SetVal(Address, "alarm_trigger_sec", _status.triggers.alarm_trigger_sec)
            _parent.Parent.Settings.SetVal(Address, "normal_tx_trigger_sec", _status.triggers.normal_tx_trigger_sec)
            _parent.Parent.Settings.SetVal(Address, "alarm_tx_trigger_sec", _status.triggers.alarm_tx_trigger_sec)
        End If
    End Sub

    Protected Sub LoadChannelInfo()


        If _parent IsNot Nothing Then
            ' Nine channels, indexes 0 to 8, stored under 1-based keys "ChannelType1" to
            ' "ChannelType9" and "ChannelDecimals1" to "ChannelDecimals9". A missing type
            ' reads as byte 255 before the cast to CHANNEL_TYPE; missing decimals read as 0.
            For i As Integer = 0 To 8
                Dim ct As Byte = DirectCast(_parent.Parent.Settings.GetVal(Address, "ChannelType" & CStr(i + 1), CByte(255)), Byte)
                _channelInfo.ChannelType(i) = CType(ct, CHANNEL_TYPE)
                _channelInfo.ChannelDecimals(i) = DirectCast(_parent.Parent.Settings.GetVal(Address, "ChannelDecimals" & CStr(i + 1), CByte(0)), Byte)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Mirror of LoadChannelInfo with the same nine 1-based keys. The type is written as a Byte
    ''' so it reloads through the Byte read.
    ''' </summary>
    Private Sub SaveChannelInfo()


        If _parent IsNot Nothing Then
            For i As Integer = 0 To 8
                _parent.Parent.Settings.SetVal(Address, "ChannelType" & CStr(i + 1), CByte(_channelInfo.ChannelType(i)))
                _parent.Parent.Settings.SetVal(Address, "ChannelDecimals" & CStr(i + 1), _channelInfo.ChannelDecimals(i))
            Next
        End If


    End Sub

    ''' <summary>
    ''' Restores booking state. When nothing is stored: lastLifeMessage is Date.MinValue,
    ''' tempoLifeMessage is 0, and deviceBooked and isNewVersion are False.
    ''' </summary>
    Protected Sub LoadBookingInfo()
        If _parent IsNot Nothing Then
            _lastLifeMessage = DirectCast(_parent.Parent.Settings.GetVal(Address, "lastLifeMessage", Date.MinValue), Date)
            _tempoLifeMessage = CType(_parent.Parent.Settings.GetVal(Address, "tempoLifeMessage", 0), UInt16)
            _deviceBooked = DirectCast(_parent.Parent.Settings.GetVal(Address, "deviceBooked", False), Boolean)
            _isNewVersion = DirectCast(_parent.Parent.Settings.GetVal(Address, "isNewVersion", False), Boolean)
        End If
    End Sub

    Private Sub SaveBookingInfo()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "lastLifeMessage", _lastLifeMessage)
            _parent.Parent.Settings.SetVal(Address, "tempoLifeMessage", _tempoLifeMessage)
            _parent.Parent.Settings.SetVal(Address, "deviceBooked", _deviceBooked)
            _parent.Parent.Settings.SetVal(Address, "isNewVersion", _isNewVersion)
        End If
    End Sub

    ''' <summary>
    ''' A missing "lastDataArrival" reads as the current time, so a device with no stored value
    ''' starts as if data had just arrived.
    ''' </summary>
    Protected Sub LoadDataArrival()
        If ((_parent) IsNot Nothing) Then
            _lastDataArrival = DirectCast(_parent.Parent.Settings.GetVal(Address, "lastDataArrival", Now), Date)
        End If
    End Sub

    ''' <summary>
    ''' Settings-store errors are logged with their message and swallowed, so a failed save
    ''' leaves only the in-memory timestamp. This log is written even when Log is False.
    ''' </summary>
    Private Sub SaveDataArrival()
        If (_parent IsNot Nothing) Then
            Try
                _parent.Parent.Settings.SetVal(Address, "lastDataArrival", _lastDataArrival)
            Catch ex As Exception

                Dim strMsg As String = String.Format("SaveDataArrival ex:" & ex.Message)

                strMsg += vbCrLf
                LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", strMsg)

            End Try

        End If
    End Sub

    ''' <summary>
    ''' Same rule as LoadDataArrival: no stored "lastDataSaved" means the current time.
    ''' </summary>
    Protected Sub LoadDataSaved()
        If (_parent Is Nothing) = False Then
            _lastDataSaved = DirectCast(_parent.Parent.Settings.GetVal(Address, "lastDataSaved", Now), Date)
        End If
    End Sub

    ''' <summary>
    ''' Same handling as SaveDataArrival: logged regardless of Log and not rethrown.
    ''' </summary>
    Private Sub SaveDataSaved()
        If _parent IsNot Nothing Then
            Try
                _parent.Parent.Settings.SetVal(Address, "lastDataSaved", _lastDataSaved)
            Catch ex As Exception
                Dim strMsg As String = String.Format("SaveDataSaved ex:" & ex.Message)
                strMsg += vbCrLf
                LogWithSizeControl(GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", strMsg)
            End Try
        End If
    End Sub

#End Region

End Class


#Region "Strutture dati"

''' <summary>
''' Stato dispositivo 
''' funzione dell'utente ed agiscono sullo stato di registrazione
''' </summary>
<Serializable()> Public Class cTriggers
    ''' <summary>
    ''' Each field is persisted under its own settings key by LoadTriggers and SaveTriggers. The
    ''' key strings are literals there, so renaming a field does not rename its key.
    ''' </summary>
    Public normal_trigger_sec As UInteger
    Public alarm_trigger_sec As UInteger
    Public normal_tx_trigger_sec As UInteger
    Public alarm_tx_trigger_sec As UInteger
End Class

'TYPE SystemStatus IS RECORD;
'		model                 :InterfaceBaseTypes.U8;
'		label                 :  InterfaceBaseTypes.Array_10_U8;
'		tx_rf_power           : InterfaceBaseTypes.U8; -- ? 0? 15 ? -5 e 10
'		firmware_rev          : InterfaceBaseTypes.Array_2_U8;
'		channel               : InterfaceBaseTypes.U8; -- Canale radio (non è il sensore o terminale ma è il numero di canale radio)
'		include_relayr        : InterfaceBaseTypes.U8; --include relay risponditore
'		status_mode           : InterfaceBaseTypes.U8; --modo del sistema
'		alarm_status          : InterfaceBaseTypes.U8; -- Stato di allarme o no
'		address               : InterfaceBaseTypes.U8; -- indirizzo del sistema
'		serial_no             : InterfaceBaseTypes.Array_16_U8;
'		sample_in_memory      : InterfaceBaseTypes.U16; --campioni in memoria
'		triggers              : cTriggers;
'		sensor_type           : InterfaceBaseTypes.U8; --tipo di sensore
'		error_count           : InterfaceBaseTypes.U16; --conteggio errori
'		Sensor_alarm_mask     : InterfaceBaseTypes.Array_4_U16;
'		tapradio              : InterfaceBaseTypes.U8;
'		ack_timeout           : InterfaceBaseTypes.U8;
'		ack_timeout_service = InterfaceBaseTypes.U8;
'		dummy                 : InterfaceBaseTypes.U8;
'		rolloverEnable = InterfaceBaseTypes.U16;   --rollover enable
'		lifetime              : InterfaceBaseTypes.U16;
'		mission_start         : tstamp;
'		mission_end           : tstamp;
'		mission_option        : InterfaceBaseTypes.U8;
'END RECORD;
<Serializable()> Public Class SystemStatus
    Public model As Byte
    Public tx_rf_power As Byte
    ''' <summary>
    ''' Upper bound 1 gives two bytes, indexes 0 and 1, matching Array_2_U8 in the record above.
    ''' </summary>
    Public firmware_rev(1) As Byte
    Public channel As Byte                  'corrispondenze canale radio e has_relayr
    Public status_mode As Byte              'acquisizione
    Public alarm_status As Byte             'in allarme
    Public address As Byte                  'numero periferica
    Public serial_no As String             'serial_no
    Public sample_in_memory As UInteger
    Public triggers As New cTriggers
    Public sensor_type As Byte              'accrocco per vedere conguratina invece di tutte le lettre capacity
    Public error_count As UInt16            'conteggio errori
    Public ack_timeout As Byte
    Public ack_timeout_service As Byte 'fallito per la versione 10 del 08/09/2022 e precedente
    Public rolloverEnable As Byte 'Gestione Rollover
    Public lifetime As UInt16 'misura durata batteria espresso in campioni contati
    Public mission_start, mission_end As Date
    Public mission_option As Byte
End Class

'//! \brief SystemStatus2 viene utilizzato nella spontanee. Sostituisce LifeMessage
'//!
'//! Definito uguale al SystemStatus usato tra device/Master e Master/Device
<Serializable()> Public Class SystemStatus_2
    Public stato_dispositivo As ENUM_STATO_DISPOSITIVO
    Public radio_signal As Byte 'livello segnale radio in quarti con bit7 segno
    Public battery_level As Byte 'livello batteria in quarti
    Public channels As Byte 'bitmapped
    Public alarms_level As Byte 'bitmapped
    Public alarms As Byte 'bitmapped
    Public time_stamp_t As Date

    ''' <summary>
    ''' Members take implicit values 0 to 7 in declaration order. Adding or reordering members
    ''' changes every number after the change.
    ''' </summary>
    Public Enum ENUM_STATO_DISPOSITIVO
        ESD_SPENTO
        ESD_FUNZIONAMENTO_NORMALE
        ESD_FUNZIONAMENTO_IN_ALLARME
        ESD_FUORI_MISSIONE
        ESD_MISSIONE_SOSPESA
        ESD_AUTOCALIBRAZIONE
        ESD_MEMORIA_PIENA
        ESD_BATTERIA_BASSA
    End Enum

End Class

<Serializable()> Public Class SamplePacketC312
    Public TimeStamp As Date
    Public SensorType As SENSOR_TYPE_C312
    Public BattLevel As Single
    Public Data0 As Single
    Public Data1 As Single
    Public Data2 As Single
    Public Data3 As Single
    Public [Error] As Byte
End Class

<Serializable()> Public Class SamplePacketC312_03
    Public TimeStamp As Date
    Public Canale As Byte 'sarà numero di canale effettivo da 1 a 32
    Public NumCanali As Byte 'utile per sapere quanti byte sono in Data, dovrebbe essere sempre 1 su nodo leaf
    Public Data() As Single
End Class

Public Class RAMStatus
    Public ram_chip_installed As Byte
    Public ram_all_same_cap As Byte
    Public write_pointer As UInteger
    Public read_pointer As UInteger
    Public last_sample_transmitted As Byte
    Public ram0_capacity As UInteger
    Public ram1_capacity As UInteger
    Public ram2_capacity As UInteger
    Public ram3_capacity As UInteger
End Class

Public Class AlarmVector
    Private Const NUM_SENSOR_ALARM As Integer = 4
    Private Const DIM_SENSOR_ALARM_BIT As Integer = 16

    ''' <summary>
    ''' Upper bound NUM_SENSOR_ALARM gives five elements, indexes 0 to 4.
    ''' </summary>
    Public alarmvector(NUM_SENSOR_ALARM) As UInt16

End Class

Public Class Threshold_count
    Public battery_level_count_al1 As UInteger
    Public battery_level_count_al2 As UInteger
    'Data
    Public data0_count_al1 As UInteger
    Public data0_count_al2 As UInteger
    Public data1_count_al1 As UInteger
    Public data1_count_al2 As UInteger
    Public data2_count_al1 As UInteger
    Public data2_count_al2 As UInteger
    Public data3_count_al1 As UInteger
    Public data3_count_al2 As UInteger
End Class

Public Class Sample_status

    Public status As Byte
    Public sensor_is_sampling As Byte
    Public sensor_sample_complete As Byte
    Public sample_request As Byte

End Class


<Serializable()> Public Class Battery_Status

    Public type As BATTERY_TYPE_C312
    Public capacity As UInt16
    Public level As Byte 'numero da 0 a 100 in % del livello batteria
    Public voltage As UInt16
    Public current As Int16
    Public min_voltage As UInt16
    Public max_voltage As UInt16
    Public threshold As Integer
    Public charge As Integer 'sprintf(battInfoStr + strlen(battInfoStr), "\u00b1%05.2fAh  ", battery_struct.charge)
    Public average_current As Integer 'INUTILE

End Class

<Serializable()> Public Class PrinterSettingsC312
    Public options As Byte 'NB stessi bit di C312
    Public title As String = ""
    Public subtitle As String = ""
    Public footer As String = ""
End Class

<Serializable()> Public Class ChannelInfo
    ''' <summary>
    ''' Upper bound 8 gives nine entries per array, matching the 0 To 8 loops in LoadChannelInfo
    ''' and SaveChannelInfo.
    ''' </summary>
    Public ChannelType(8) As CHANNEL_TYPE
    Public ChannelDecimals(8) As Byte
End Class


'Typedef struct
'{
'  Interface_Base_Types::U8     alarm_struct_number;
'  Interface_Base_Types::U8   enabled;        // 0 Disabled, 1 Enabled no invert, 3 Enabled invert action
'  Interface_Base_Types::U8   inverted;
'  Interface_Base_Types::U8   alarm_status;
'  Interface_Base_Types::U8   alarm_signal;  
'  al_data_type               data_type;
'  Interface_Base_Types::Float  threshold_value;
'  Interface_Base_Types::Float  hysteresis_value;

'  
'   Interface_Base_Types::U8     latched;
'   Interface_Base_Types::U8     fsad;//flash sound activation during alarm
'   Interface_Base_Types::U8     trigger_delay;// *10 min  AL_TRIGGER_DELAY

'     uint32_t                    al_count;
'     Interface_Base_Types::Float   data_max;
'  Interface_Base_Types::Float   data_min;
'}pritavik_alarm_data_in_out_p1;

<Serializable()> Public Class Pritavik_Alarm_Data_Inout
    Public alarm_struct_number As Byte
    Public enabled As Byte
    Public alarm_status As Byte
    Public alarm_signal As Byte
    Public data_type As AL_DATA_TYPE
    Public threshold_value As Single
    Public hysteresis_value As Single
    Public inverted As Byte
    Public latched As Byte
    Public fsad As Byte
    Public trigger_delay As Byte 'AL_TRIGGER_DELAY
    Public al_count As UInteger
    Public data_max As Single
    Public data_min As Single

    ''' <summary>
    ''' Packs enabled and inverted into one byte: 0 disabled, 1 enabled not inverted, 3 enabled
    ''' inverted. Any nonzero enabled counts as enabled, and 2 is never returned.
    ''' </summary>
    Public Function GetSettings() As Byte

        If enabled = 0 Then 'Il canale è disabilitato
            Return 0
        End If
        If inverted = 0 Then 'Il canale è abilitato in modalità "normalmente aperto"
            Return 1
        Else 'Il canale è abilitato in modalità "normalmente chiuso"
            Return 3
        End If
    End Function

    ''' <summary>
    ''' Inverse of GetSettings. Every nonzero value other than 1 sets inverted, so
    ''' SetSettings(2) followed by GetSettings gives 3. Only 0, 1 and 3 survive a round trip
    ''' unchanged.
    ''' </summary>
    Public Sub SetSettings(ByVal sett As Byte)
        If sett = 0 Then
            enabled = 0
            inverted = 0
        Else
            enabled = 1
            If sett = 1 Then
                inverted = 0
            Else
                inverted = 1
            End If
        End If
    End Sub

End Class

'typedef struct
'{	
'  Interface_Base_Types::U8	alarm;//ALARM collegato
'	Interface_Base_Types::U8	enabled;   // 0 Disabled, 1 Enabled no invert, 3 Enabled invert action
'	Interface_Base_Types::U8	channel; //number of canale only for leaf and base (base alarm used only for set in invert)
'   only on base alarm type, used as input of the LEAF alarm
'  al_level_t                 alarm_level;  
'  Interface_Base_Types::Float  threshold;
'  Interface_Base_Types::Float  hysteresis;
'  Interface_Base_Types::U8     inverted;
'   Interface_Base_Types::U8     latched;
'   Interface_Base_Types::U8     fsad;//flash sound activation during alarm
'   Interface_Base_Types::U8     trigger_delay;// *10 min
'

'   Interface_Base_Types::U8     alarm_status;  //readonly
'   Interface_Base_Types::U8     alarm_count;   //readonly count up to 15:
'  Interface_Base_Types::U32    alarm_samples; //readonly
'  Interface_Base_Types::U32    alarm_time;    //readonly

'}al_alarm_p1;
<Serializable()> Public Class Pritavik_Alarm_Data_Inout_New
    Public alarm As Byte    'ALARM collegato
    Public enabled As Byte  ' 0 Disabled, 1 Enabled no invert, 3 Enabled invert action
    Public channel As Byte  'number of canale only for leaf and base (base alarm used only for set in invert)
    'only on base alarm type, used as input of the LEAF alarm
    Public alarm_level As LIVELLO_ALLARME
    Public threshold As Single
    Public hysteresis As Single
    Public inverted As Byte
    Public latched As Byte
    Public fsad As Byte             'flash sound activation during alarm
    ''' <summary>
    ''' A stored 6 means 60 minutes. The byte tops out at 255, which is 2550 minutes.
    ''' </summary>
    Public trigger_delay As Byte    '// *10 min

    Public alarm_status As Byte  'readonly
    Public alarm_count As Byte  '  readonly count up to 15:
    Public alarm_samples As UInteger 'readonly
    Public alarm_time As UInteger   'readonly

    ''' <summary>
    ''' Implicit values: LA_NONE is 0 and LA_CRITICAL is 4, in declaration order.
    ''' </summary>
    Enum LIVELLO_ALLARME
        LA_NONE
        LA_LOW
        LA_MED
        LA_HIGH
        LA_CRITICAL
    End Enum

End Class

<Serializable()> Public Class C312Calibration
    Public K0 As Single
    Public M0 As Single
    Public P0 As Single
    Public Q0 As Single
    Public K1 As Single
    Public M1 As Single
    Public P1 As Single
    Public Q1 As Single
    ''' <summary>
    ''' Nothing assigned to a Date gives its default value, equal to Date.MinValue.
    ''' </summary>
    Public LastOKCalibration As Date = Nothing
    Public CalParamsModified As Boolean = False
End Class

<Serializable()> Public Class C312Calibration2_03
    Public Canale As Byte
    Public K As Single = 1
    Public P As Single = 0
    Public M As Single = 1
    Public Q As Single = 0
    Public rawData As Single
    Public uncalData As Single
    Public calData As Single
    Public CalParamsModified As Boolean = False
End Class

<Serializable()> Public Class Pritavik_Channel_Info
    Public canale As Byte
    Public time_stamp As Date
    Public data As Single
    Public type As AL_DATA_TYPE
    Public units As String
    Public name As String
    Public alarm_level As Byte
    Public alarm_time As UInteger
End Class

<Serializable()> Public Class Pritavik_Channel_Settings
    Public canale As Byte '(NON SERVE è l'array!!)
    Public dummy As Byte 'non serve!!
    ''' <summary>
    ''' Nothing converted to an enum gives its zero value. CalPar = Nothing below is likewise 0.
    ''' </summary>
    Public type As SENSOR_TYPE_C312 = CType(Nothing, SENSOR_TYPE_C312)
    Public number As Byte 'misteriosamente sostituita dalla stringa qua sotto
    Public name As String = ""
    Public alarm1 As Byte 'senza senso
    Public alarm2 As Byte 'senza senso
    Public CalPar As Single = Nothing

    ReadOnly Property Is_TC() As Boolean
        Get
            ' True for type bytes 15 to 18 inclusive. For example, 15 and 18 give True, while
            ' 14 and 19 give False.
            If (CType(type, Byte) >= 15 And CType(type, Byte) <= 18) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

End Class

'per azzerare serve passare la pwd corrente, per impostare la nuova bisogna autenticarsi
<Serializable> Public Class C312_PwdStruct
    Public tipo As TIPO_CMD_PWD
    Public lev As Byte
    Public oldpwd As String = ""
    Public newpwd As String = ""


    Public Enum TIPO_CMD_PWD
        TCP_CHECK
        TCP_SET
    End Enum

End Class


<Serializable()> Public Class C312_DisplayOptions
    Public menu_level As Byte
    Public exit_timeout As Byte
    Public blank_time As Byte
End Class
#End Region
