' Turns reads and writes of a wired Smart1 device's variables into queued tasks and tells the base
' class which read tasks belong together. ReadVar and WriteVar switch on the variable's enum ID.
' Each listed ID becomes a TaskSM1W, built on the parent's driver and queued at low priority
' through TaskAdd. Any other ID goes to an overridable fallback that throws. ReadTasksAreLinked
' compares two queued reads, and the fields keep status, timing, version flags, error counters and
' device-watcher state for the class.
Imports System.Management
Imports CALRAVEL.Vars
Imports CALRAVEL.Tasks
Imports PeldedorLegacy

Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W
#Region "Declarations"
    Protected _varAddress As VarAddress
    '--- Status Public (usato per la memorizzazione sul database)
    Protected _status As New SystemStatus
    Protected _channelInfo As New ChannelInfo
    Protected _tempoLifeMessage As UShort = 0

    '--- Status Private 
    Protected _lastLifeMessage As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Both of these start at the time the object is built, not at DateTime.MinValue, so any time
    ''' measured from them counts from construction.
    ''' </summary>
    Protected _lastDataArrival As DateTime = Now()
    Protected _lastDataSaved As DateTime = Now()
    Protected _statusComOK As Boolean = True
    Protected _deviceBooked As Boolean = False
    Protected _fineDati As Boolean = False

    ''' <summary>
    ''' Starts at -1, the same value as _lastDownloadInProgress below.
    ''' </summary>
    Protected _downloadInProgress As Integer = -1

    ''' <summary>
    ''' DateTime.MinValue is the starting value here and in the other timestamps, so any real
    ''' timestamp compares later than it.
    ''' </summary>
    Protected _firstSampleTimeStamp As DateTime = DateTime.MinValue
    ''' <summary>
    ''' The calibration and realtime channel numbers both start at 1, not 0.
    ''' </summary>
    Protected _calChannel As Byte = 1
    Protected _rtChannel As Byte = 1
    Protected _hardwareVersion As String = ""

    Protected mFromFile As Boolean = False
    Protected mFileName As String = ""
    ''' <summary>
    ''' Starts as Nothing, unlike _status, which is created with the object, so code that reads it
    ''' must expect it to be unset.
    ''' </summary>
    Protected _status_2 As SystemStatus_2 = Nothing
    Protected _lastDownloadInProgress As Integer = -1
    Protected _lastDownloadTimeStamp As DateTime = DateTime.MinValue

    'gestione dei dati in realtime 
    Protected Const SAMPLE_SIZE As Integer = 20

    Protected _LastTimeStamp As DateTime = DateTime.MinValue
    Protected _LastSampleTimeStamp As DateTime = DateTime.MinValue
    ''' <summary>
    ''' The version flags all start False.
    ''' </summary>
    Protected _isNewVersion As Boolean = False
    Protected _isVersion2_01 As Boolean = False
    Protected _isVersion2_03 As Boolean = False
    Protected _isVersion2_10 As Boolean = False

    Protected _detectSleeping As Boolean = False

    Protected CountErrorDati As Integer = 0
    Protected CountErrorNoDati As Integer = 0
    Protected CountErrorTriggers As Integer = 0
    Protected CountErrorLife As Integer = 0

    ''' <summary>
    ''' Three is the limit that goes with the four error counters above.
    ''' </summary>
    Protected Const MAX_CONSECUTIVE_ERRORS As Integer = 3

    Protected _serialExists As Boolean = False
    Protected _isUSB As Boolean = False
    Protected _portName As String = ""
    Protected _firstTime As Boolean = True
    ''' <summary>
    ''' Download state starts at SD_NO, and its update time starts at construction.
    ''' </summary>
    Protected _statoDownload As C312_STATO_DOWNLOAD = C312_STATO_DOWNLOAD.SD_NO
    Protected _lastUpdateStatoDownload As DateTime = Now()

    Protected _lastControlD9040 As DateTime = Now()

    ''' <summary>
    ''' These System.Management event watchers stay Nothing until something creates them.
    ''' </summary>
    Protected insertWatcher As ManagementEventWatcher
    Protected removeWatcher As ManagementEventWatcher

    ''' <summary>
    ''' 32767 is Int16.MaxValue, kept as a Single.
    ''' </summary>
    Protected Const PROBE_FAULT_VALUE_INT16 As Single = 32767.0F
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

#Region "Read e Write"
    ''' <summary>
    ''' Returns True when two read tasks target linked data. Variable reads link only when both IDs
    ''' are equal. Datalog reads also link within fixed channel groups. For example, READ_DATALOG on
    ''' VAR_DL_CHANNEL3 and READ_MULTIDATALOG on VAR_DL_CHANNEL5 give True, while CHANNEL3 with
    ''' CHANNEL6 gives False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As Task, ByVal task2 As Task) As Boolean
        Dim cmd1 As TASK_ACTION = task1.Command.Action
        Dim cmd2 As TASK_ACTION

        Select Case cmd1
            Case TASK_ACTION.READ_VAR, TASK_ACTION.READ_MULTIVAR
                cmd2 = task2.Command.Action
                ' A variable read never links to a datalog read or a write; only READ_VAR and
                ' READ_MULTIVAR can match here.
                If cmd2 <> TASK_ACTION.READ_VAR And cmd2 <> TASK_ACTION.READ_MULTIVAR Then
                    Return False
                End If
                ' There is no grouping for variable reads, so only identical enum IDs link.
                Dim var1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                Dim var2 As VARS_SM1W = task2.Command.Var.Address.EnumID
                If var1 = var2 Then Return True
            Case TASK_ACTION.READ_DATALOG, TASK_ACTION.READ_MULTIDATALOG
                cmd2 = task2.Command.Action
                If cmd2 <> TASK_ACTION.READ_DATALOG And cmd2 <> TASK_ACTION.READ_MULTIDATALOG Then
                    Return False
                End If
                Dim var1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                Dim var2 As VARS_SM1W = task2.Command.Var.Address.EnumID
                If var1 = var2 Then Return True
                ' Three groups: current, channels 1 and 2 and lux; channels 3 to 5; channels 6 and
                ' 7. IDs in different groups, or outside all groups, do not link.
                Select Case var1
                    Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_LUX
                        Select Case var2
                            Case VARS_SM1W.VAR_CURRENT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_LUX
                                Return True
                        End Select
                    Case VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4, VARS_SM1W.VAR_DL_CHANNEL5
                        Select Case var2
                            Case VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4, VARS_SM1W.VAR_DL_CHANNEL5
                                Return True
                        End Select
                    Case VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7
                        Select Case var2
                            Case VARS_SM1W.VAR_DL_CHANNEL6, VARS_SM1W.VAR_DL_CHANNEL7
                                Return True
                        End Select
                End Select
        End Select

        ' Reached for every other action, such as writes, and for IDs that did not match.
        Return False
    End Function

    ''' <summary>
    ''' Returns the TaskAsyncResult from TaskAdd, so the caller gets a handle to the queued read,
    ''' not the value itself.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Dorsara.TaskAsyncResult
        Dim ret As Dorsara.TaskAsyncResult

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME,
                    VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL,
                    VARS_SM1W.VAR_ERASE_RAM, VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_RESET_DEVICE, VARS_SM1W.VAR_START_CALIBRATION,
                    VARS_SM1W.VAR_ALARMS, VARS_SM1W.VAR_RAW_SAMPLE, VARS_SM1W.VAR_UNCAL_SAMPLE, VARS_SM1W.VAR_SAMPLE,
                    VARS_SM1W.VAR_RSSI, VARS_SM1W.VAR_DEBUG_ON, VARS_SM1W.VAR_DEBUG_OFF, VARS_SM1W.VAR_LIFEMESSAGE_TIME,
                    VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, VARS_SM1W.VAR_ACK_REC_TIMEOUT, VARS_SM1W.VAR_FORCE_DOWNLOAD,
                    VARS_SM1W.VAR_BATTERY_STATUS, VARS_SM1W.VAR_PRINTER_SETTINGS, VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_DISPLAY_OPTIONS,
                    VARS_SM1W.VAR_SIGNAL
                ' The task carries READ_VAR, the driver taken from _parent.Parent, this device,
                ' the variable and the caller's args unchanged.
                Dim task As New TaskSM1W(TASK_ACTION.READ_VAR, _parent.Parent.Driver, Me, var, args)
                ret = TaskAdd(task, Dorsara.TASK_PRIORITY.LOW)
            Case Else
                ' IDs not in the list above are passed on, so a derived class can support more
                ' variables by overriding ReadVarElse.
                ret = ReadVarElse(var, args)
        End Select
        Return ret
    End Function
    ''' <summary>
    ''' The base fallback throws VAR_NOT_VALID, so an unsupported ID fails at once instead of being
    ''' queued.
    ''' </summary>
    Protected Overridable Function ReadVarElse(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Dorsara.TaskAsyncResult
        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_NOT_VALID, "ReadVar undefined Var")
    End Function
    ''' <summary>
    ''' The writable set differs from the readable one. VAR_AVVIO, VAR_START_MISSION,
    ''' VAR_STOP_MISSION and VAR_MISSION_AUTO_PARAMS appear only here, and IDs such as
    ''' VAR_FIRMWARE_VERSION or VAR_RSSI go to WriteVarElse.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Dorsara.TaskAsyncResult
        Dim ret As Dorsara.TaskAsyncResult

        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME,
                 VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SCHANNEL,
                 VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_START_MISSION, VARS_SM1W.VAR_STOP_MISSION,
                 VARS_SM1W.VAR_ALARMS, VARS_SM1W.VAR_LIFEMESSAGE_TIME,
                VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, VARS_SM1W.VAR_ACK_REC_TIMEOUT, VARS_SM1W.VAR_MISSION_AUTO_PARAMS, VARS_SM1W.VAR_BATTERY_STATUS,
                VARS_SM1W.VAR_PRINTER_SETTINGS, VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_DISPLAY_OPTIONS, VARS_SM1W.VAR_SIGNAL
                ' Built like the read task, but with WRITE_VAR, and queued at the same low
                ' priority.
                Dim task As New TaskSM1W(TASK_ACTION.WRITE_VAR, _parent.Parent.Driver, Me, var, args)
                ret = TaskAdd(task, Dorsara.TASK_PRIORITY.LOW)
            Case Else
                ret = WriteVarElse(var, args)
        End Select
        Return ret
    End Function
    ''' <summary>
    ''' Throws VAR_NOT_VALID unless a derived class overrides it.
    ''' </summary>
    Protected Overridable Function WriteVarElse(ByVal var As Var, ByVal args As System.Collections.ArrayList) As Dorsara.TaskAsyncResult
        Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_NOT_VALID, "WriteVar - invalid variable")
    End Function
    ''' <summary>
    ''' The empty override means this class does nothing when a variable changes.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)
    End Sub
#End Region

End Class
