' Drives one wired sensor device over a serial, USB-serial or IrDA port. It registers the device's
' variables, queues a read or write task for each request, and decodes the raw byte replies into
' status, trigger, clock, battery and identity values. ReadVar, WriteVar, ExecuteVarRead and
' ExecuteVarWrite only queue work. NetRequest later runs each queued command: it calls
' SimpleReadRequest, decodes RtnArgs(0) with the Read/Decode helpers, and publishes the result
' through SetVarValueByNetRequestEx. Shared fields carry state between these calls: the last
' decoded SystemStatus, firmware version flags, download progress, and timestamps. The polled
' buffered-channel read uses them as a watchdog that raises a communication-off error.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Protocols
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Balfan
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Globals
Imports System.Management
Public Class DeviceSM1WC309_P
    Inherits DeviceSM1W
#Region " PROPERTIES "

    ''' <summary>
    ''' Byte codes for the sensor types of this model; the sensor-type read in this class casts the
    ''' reply byte to SENSOR_TYPE_C312 instead.
    ''' </summary>
    Public Enum SENSOR_TYPE_C309 As Byte 'aggiunto per non dover modificare tutta la libreria
        ST_NONE = 0
        ST_PT100 = 3
        ST_PT100_DOPPIO = 15
        ST_SHT3x = 16                           'c306 vers. 2.10
    End Enum

    ''' <summary>
    ''' File name handed in through SetLogVar("FileName") and returned by GetLogVar("FileName").
    ''' </summary>
    Protected mFileName As String = ""

    ''' <summary>
    ''' Last decoded system status; NetRequest replaces it on each realtime-params read, and its
    ''' triggers feed SaveTriggers and the no-status timeout.
    ''' </summary>
    Protected _status As New Nodes.Devices.SystemStatus

    Protected _channelInfo As New ChannelInfo
    ''' <summary>
    ''' Minutes allowed between data arrivals before communication counts as lost; 0 means the
    ''' five-minute default in NetRequest applies.
    ''' </summary>
    Protected _tempoLifeMessage As UInt16 = 0
    Protected _lastLifeMessage As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Starts at Now so the arrival and saved-data timeouts in NetRequest do not fail at the first
    ''' poll after construction.
    ''' </summary>
    Protected _lastDataArrival As DateTime = Now
    Protected _lastDataSaved As DateTime = Now
    ''' <summary>
    ''' Tracks whether communication was last judged healthy, so the recovery value 0 is published
    ''' only once per recovery.
    ''' </summary>
    Protected _statusComOK As Boolean = True

    Protected _deviceBooked As Boolean = False
    Protected _fineDati As Boolean = False
    ''' <summary>
    ''' -1 means no download is running; any other value is a progress marker that the buffered-read
    ''' watchdog clears after a minute without change.
    ''' </summary>
    Protected _downloadInProgress As Integer = -1
    Protected _firstSampleTimeStamp As DateTime = DateTime.MinValue

    Protected _calChannel As Byte = 1
    ''' <summary>
    ''' Channel indexes start at 1, not 0.
    ''' </summary>
    Protected _rtChannel As Byte = 1

    Protected _hardwareVersion As String = ""
    Protected mFromFile As Boolean = False


#End Region

#Region "DeviceSM1W C312 PROPERTIES"
    ''' <summary>
    ''' Fields from here on are mostly shared with the C312 family of this library.
    ''' </summary>
    Protected _status_2 As SystemStatus_2 = Nothing
    ''' <summary>
    ''' Last download marker seen by the watchdog, compared with _downloadInProgress to detect a
    ''' stalled download.
    ''' </summary>
    Protected _lastDownloadInProgress As Integer = -1
    ''' <summary>
    ''' When the download marker last changed; MinValue means the watchdog has not yet started
    ''' timing.
    ''' </summary>
    Protected _lastDownloadTimeStamp As DateTime = DateTime.MinValue
    Protected Const SAMPLE_SIZE As Integer = 20
    Protected _LastTimeStamp As DateTime = DateTime.MinValue 'serve per la gestione degli errori sulla variabile _status
    Protected _LastSampleTimeStamp As DateTime = DateTime.MinValue 'serer per evitare la ripetizione dei dati sulla variabile _status

    Protected _isNewVersion As Boolean = False
    Protected _isVersion2_01 As Boolean = False
    Protected _isVersion2_03 As Boolean = False
    ''' <summary>
    ''' When set, DecodeStatus reads sample_in_memory as four bytes instead of two and shifts every
    ''' later status field by two bytes.
    ''' </summary>
    Protected _isVersion2_10 As Boolean = False
    Protected _detectSleeping As Boolean = False

    Protected CountErrorDati As Integer = 0
    ''' <summary>
    ''' Counts polls without data; once above 5, the USB branch of NetRequest resets it and
    ''' reconnects the driver.
    ''' </summary>
    Protected CountErrorNoDati As Integer = 0
    Protected CountErrorTriggers As Integer = 0
    Protected CountErrorLife As Integer = 0
    Protected Const MAX_CONSECUTIVE_ERRORS As Integer = 3

    ''' <summary>
    ''' Whether the USB port was present at the previous poll; a change from absent to present
    ''' triggers a driver reconnect.
    ''' </summary>
    Protected _serialExists As Boolean = False
    Protected _isUSB As Boolean = False
    Protected _portName As String = ""

    ''' <summary>
    ''' Lets the forced download on a USB link be requested only once per instance.
    ''' </summary>
    Protected _firstTime As Boolean = True

    Protected _statoDownload As C312_STATO_DOWNLOAD = C312_STATO_DOWNLOAD.SD_NO
    Protected _lastUpdateStatoDownload As DateTime = Now
    ''' <summary>
    ''' Time of the last periodic model check on non-USB links; the check runs at most every five
    ''' minutes.
    ''' </summary>
    Protected _lastControlD9040 As DateTime = Now

    Protected insertWatcher As ManagementEventWatcher
    Protected removeWatcher As ManagementEventWatcher
    ''' <summary>
    ''' Held as a Single although named for a 16-bit integer value.
    ''' </summary>
    Protected Const PROBE_FAULT_VALUE_INT16 As Single = 32767

#End Region


#Region " EVENT PROTECTED / OVERRIDEN METHODS "
    ' metodo chiamato durante la creazione della device. Definisce le variabili operative sulla device

    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

        ' Stays Nothing, so every variable registered below gets a Nothing VarConfig.
        Dim theVarConfig As VarConfig = Nothing

        Dim theDriver As CALRAVEL.Nodes.Drivers.Driver = Parent.Parent.Driver
        Dim sc As CALRAVEL.Nodes.Drivers.ProtocolConfig = theDriver.DefaultShortOperation
        ' All variables below take their protocol settings from the short-operation config sc.
        Dim lc As CALRAVEL.Nodes.Drivers.ProtocolConfig = theDriver.DefaultLongOperation

        Dim theNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        ' DTR and RTS are enabled once on the shared NetConfig before any variable is added.
        With theNetConfig
            .Port.DTREnabled = True
            .Port.RTSEnabled = True
        End With
        TheVarAddress.NetConfig = theNetConfig
        TheVarAddress.VarConfig = theVarConfig
        ' The same VarAddress instance is reused for every variable, with only ID and EnumID
        ' changed between Add calls, so all variables get identical port settings.
        TheVarAddress.ID = VARS_SM1W.VAR_SENSOR_TYPE.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_SENSOR_TYPE
        Dim v As Var = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        ' Sensor type, clock, channel and serial number raise events only for new valid
        ' measurements, while the logging channels raise them only on change.
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsNewValidMedsOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_ERASE_RAM.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_ERASE_RAM
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)

        TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsNewValidMedsOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsNewValidMedsOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)

        TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
        ' Firmware version and analog input keep the default value behaviour, because no
        ' SetVarValueBehaviour call follows their Add.
        _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(sc)

        TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsNewValidMedsOnly)


        TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
        _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(sc)

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsChangedOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsChangedOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL3.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL3
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsChangedOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL4.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL4
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsChangedOnly)

        TheVarAddress.ID = VARS_SM1W.VAR_BATTERY_STATUS.ToString()
        TheVarAddress.EnumID = VARS_SM1W.VAR_BATTERY_STATUS
        v = _vars.Add(Me, TheVarAddress)
        v.ProtocolConfig.GetValuesFrom(sc)
        ' Battery status fires events for every new measurement, including repeats of the same
        ' value.
        CType(v, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_FireEventsAllNewMeds)

    End Sub

    ' metodo chiamato durante le letture delle variabili della device
    ' gestr le singole letture accodando task specifici e fornendo gli argomenti 
    ' tra cui l'eventuale task procedure.
    Protected Overrides Function ReadVar(ByVal [var] As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult

        ' Routes a read by the variable's enum: most variables become a plain TA_READ task, and
        ' channel 1 becomes a buffered TA_READ_BUFF task; any other variable, including logging
        ' channels 2 to 4, throws ENUMID_NOT_DEFINED.
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
            VARS_SM1W.VAR_FIRMWARE_VERSION, _
            VARS_SM1W.VAR_DL_TIME, _
            VARS_SM1W.VAR_DL_TRIGGERTIME, _
            VARS_SM1W.VAR_REALTIME_PARAMS, _
            VARS_SM1W.VAR_SETUP_PARAMS, _
            VARS_SM1W.VAR_ANALOG_INPUT, _
            VARS_SM1W.VAR_SCHANNEL, _
            VARS_SM1W.VAR_VALUE, _
            VARS_SM1W.VAR_ERASE_RAM, _
            VARS_SM1W.VAR_SENSOR_TYPE, _
            VARS_SM1W.VAR_BATTERY_STATUS
                ' Every read is queued at TP_1_HIGH; the returned TaskAsyncResult lets the caller
                ' wait for NetRequest to complete the task.
                Return TaskAdd(New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, [var], args), TASK_PRIORITY.TP_1_HIGH)

            Case VARS_SM1W.VAR_DL_CHANNEL1                         '/* Vars buffered */
                Return TaskAdd(New TaskSM1W(TASK_ACTION.TA_READ_BUFF, _parent.Parent.Driver, Me, [var], args), TASK_PRIORITY.TP_1_HIGH)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_ENUMID_NOT_DEFINED, "ReadVar undefined Var")

        End Select

    End Function

    ' metodo chiamato durante le writes delle variabili della device
    ' gestr le singole writes accodando task specifici e fornendo gli argomenti 
    ' tra cui l'eventuale task procedure.

    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As TaskAsyncResult

        ' The serial number and the clock, which NetRequest writes, are queued at high priority;
        ' any other variable returns Nothing.
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME
                Return TaskAdd(New TaskSM1W(TASK_ACTION.TA_WRITE, _parent.Parent.Driver, Me, var, args), TASK_PRIORITY.TP_1_HIGH)
        End Select
        Return Nothing

    End Function

    ' metodo chiamato su update agente una specifica var.
    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' The sensor type is the first byte of the reply; an empty reply raises an index error that
    ''' reaches the caller.
    ''' </summary>
    Protected Sub ReadSensorType(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef SensorType As SENSOR_TYPE_C312)
        SimpleReadRequest(VARS_SM1W.VAR_SENSOR_TYPE, cmd)
        Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        SensorType = CType(bytesReceived(0), SENSOR_TYPE_C312)
    End Sub

    ''' <summary>
    ''' Runs one queued command on the driver thread: it chooses the branch by action and then by
    ''' variable, does the device exchange, and publishes the decoded value; an unknown action or
    ''' variable throws ENUMID_NOT_DEFINED.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)

        Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
        Select Case cmd.Action
            Case TASK_ACTION.TA_READ, TASK_ACTION.TA_READ_ONE

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        Dim SensorType As SENSOR_TYPE_C312
                        ReadSensorType(cmd, SensorType)
                        ' Published as a Byte, so readers receive the raw code and not the enum.
                        SetVarValueByNetRequestEx(cmd.Var, CByte(SensorType))

                        Exit Select

                    Case VARS_SM1W.VAR_ERASE_RAM
                        EraseRam(cmd)
                        ' The erase command has no meaningful result, so an empty string is
                        ' published to complete the read.
                        SetVarValueByNetRequestEx(cmd.Var, "")
                        Exit Select


                    Case VARS_SM1W.VAR_DL_TIME

                        Dim t As DateTime

                        ' If the device clock does not decode, for example a reply whose second
                        ' byte is 13 and so is not a valid month, the PC's current time is written
                        ' to the device and published instead.
                        If ReadDLTimeNew(cmd, t) Then
                            SetVarValueByNetRequestEx(cmd.Var, t)
                            Exit Select
                        Else
                            t = Now
                            WriteDLTime(t, cmd)
                            SetVarValueByNetRequestEx(cmd.Var, t)
                            Exit Select
                        End If

                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        ReadModel(cmd, model)
                        SetVarValueByNetRequestEx(cmd.Var, model)

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        ' Decodes straight into the shared _status.triggers object, then
                        ' republishes both the triggers and the whole status so the
                        ' realtime-params value reflects the new triggers.
                        ReadDLTriggerTime(cmd, _status.triggers)
                        SetVarValueByNetRequestEx(cmd.Var, _status.triggers)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, _status)
                        Exit Select

                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim schannelValue As Integer = 0
                        ReadSchannel(cmd, schannelValue)
                        SetVarValueByNetRequestEx(cmd.Var, schannelValue)

                    Case VARS_SM1W.VAR_ANALOG_INPUT
                        ' The value is the reply's bytes as the device sends them.
                        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, cmd.RtnArgs(0))

                    Case VARS_SM1W.VAR_REALTIME_PARAMS
                        ' In simulation mode nothing is read and no value is published for this
                        ' variable.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' lo stato del sistema lo compongo 
                            Dim rt As Nodes.Devices.SystemStatus = TryCast(cmd.Var.Value, Nodes.Devices.SystemStatus)

                            If rt Is Nothing Then
                                rt = New SystemStatus
                            End If
                            ' ReadStatus swallows every exception, so on a failed exchange rt is
                            ' published unchanged or partly decoded rather than the variable going
                            ' into error.
                            ReadStatus(cmd, rt)

                            _status = rt

                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_REALTIME_PARAMS, rt)
                            ' Persists the four trigger intervals to the parent's settings after
                            ' each status read.
                            SaveTriggers()
                        End If
                        Exit Select


                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim version As String = String.Empty
                        Dim hversion As String = String.Empty
                        ReadFirmware(cmd, version, hversion)
                        ' The hardware version is kept only for logging through
                        ' GetLogVar("HardwareVersion").
                        _hardwareVersion = hversion
                        SetVarValueByNetRequestEx(cmd.Var, version)
                        Exit Select

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim sn As String = String.Empty
                        ReadSerialNumber(cmd, sn)
                        SetVarValueByNetRequestEx(cmd.Var, sn)
                        Exit Select


                    Case VARS_SM1W.VAR_BATTERY_STATUS
                        Dim BatteryStatus As New Battery_Status
                        ReadBatteryStatus(cmd, BatteryStatus)
                        SetVarValueByNetRequestEx(cmd.Var, BatteryStatus)
                        Exit Select
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_ENUMID_NOT_DEFINED, "undefined Var")

                End Select
            Case TASK_ACTION.TA_READ_BUFF, TASK_ACTION.TA_READ_BUFF_ONE

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    ' Buffered channel reads do not fetch samples here; they act as a periodic
                    ' health check that reconnects USB links and raises E_COM_OFF when data has
                    ' stopped arriving.
                    Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2

                        If _isUSB Then
                            ' On USB links the port name is looked up among the serial ports the
                            ' system lists now, to detect unplugging and replugging.
                            If My.Computer.Ports.SerialPortNames.Contains(_portName) Then
                                If _serialExists Then
                                    If CountErrorNoDati > 5 Then
                                        CountErrorNoDati = 0
                                        Parent.Parent.Driver.Connect()
                                    End If

                                    ' Once per instance, and not during a network scan, a forced
                                    ' download is requested through the VAR_FORCE_DOWNLOAD
                                    ' variable.
                                    If _firstTime Then
                                        _firstTime = False
                                        If Not IsNetScan Then
                                            Me.Vars.ItemFromID("VAR_FORCE_DOWNLOAD").Read(New ArrayList)
                                        End If
                                    End If
                                Else
                                    ' First poll after the port appears again: record it and
                                    ' reconnect the driver so the link is reopened.
                                    _serialExists = True
                                    Parent.Parent.Driver.Connect()
                                End If
                            Else
                                ' The port has vanished; clearing the flag makes its return
                                ' trigger a reconnect on a later poll.
                                _serialExists = False
                            End If
                        Else
                            ' The non-USB maintenance below runs only while no download is in
                            ' progress.
                            If _downloadInProgress = -1 Then
                                If Me.DeleteDataAtStart Then
                                    Dim start As DateTime = Now
' Retries clearing DeleteDataAtStart every two seconds if it throws, and gives up silently once
' two minutes have passed since the first attempt.
Risprova:
                                    Try
                                        Me.DeleteDataAtStart = False
                                    Catch ex As Exception
                                        If Now > start.AddMinutes(2) Then
                                        Else
                                            Threading.Thread.Sleep(2000)
                                            GoTo Risprova
                                        End If
                                    End Try
                                End If

                                ' Throttles the model probe to once every five minutes using
                                ' _lastControlD9040.
                                If _lastControlD9040.AddMinutes(5) < Now Then
                                    _lastControlD9040 = Now
                                    Dim model As String = ""
                                    Dim RispostaOK As Boolean = False
                                    Try
                                        RispostaOK = True
                                    Catch
                                    End Try
                                    ' Errors from the model read are swallowed, so this probe
                                    ' never fails the buffered read by itself.
                                    Try
                                        ReadModel(cmd, model)
                                        RispostaOK = True
                                    Catch
                                    End Try
                                    Dim consideraRispostaKO As Boolean = True
                                    If RispostaOK AndAlso Me.Parent.Parent.AllPolledDevicesInError Then
                                        'Ritorna errore e ha almeno uno strumento NON in errore
                                        'sembra che il modem sia caduto: non cancello le devices e non considero l'errore
                                        consideraRispostaKO = False
                                    End If
                                    If Not (RispostaOK) Or Not (consideraRispostaKO) Then
                                        Dim modelloOK As Boolean = False
                                        Try
                                            modelloOK = True
                                        Catch
                                        End Try
                                        If modelloOK Then
                                            Dim start As DateTime = Now
                                            Do Until RispostaOK
                                                Try
                                                    Threading.Thread.Sleep(500)
                                                    RispostaOK = True
                                                Catch
                                                End Try
                                                If start.AddMinutes(1) < Now Then Exit Do
                                            Loop
                                        End If
                                    End If
                                End If


                            End If
                        End If
                        ' Download watchdog: when the progress marker has not changed for more
                        ' than a minute, the download is treated as ended; for example a marker
                        ' that stays at 3 from the first poll onward is reset to -1 on the first
                        ' poll more than a minute later.
                        If _downloadInProgress > -1 Then
                            If _lastDownloadTimeStamp = DateTime.MinValue Then _lastDownloadTimeStamp = Now
                            If _lastDownloadInProgress <> _downloadInProgress Then
                                _lastDownloadInProgress = _downloadInProgress
                                _lastDownloadTimeStamp = Now
                            Else
                                If Now > _lastDownloadTimeStamp.AddMinutes(1) Then
                                    _downloadInProgress = -1
                                End If
                            End If

                        End If

                        Dim OKArrivoDati As Boolean = True
                        Dim OKNoStatus As Boolean = True
                        ' Data-arrival timeout: the link is considered alive if data arrived
                        ' within _tempoLifeMessage minutes, or within 5 minutes when that value is
                        ' 0.
                        If _tempoLifeMessage = 0 Then
                            If Now > _lastDataArrival.AddMinutes(5) Then
                                OKArrivoDati = False
                            Else
                                OKArrivoDati = True
                            End If

                        Else
                            If Now > _lastDataArrival.AddMinutes(_tempoLifeMessage) Then
                                OKArrivoDati = False
                            Else
                                OKArrivoDati = True
                            End If
                        End If
                        ' Saved-data timeout is twice the normal transmit trigger, for example 120
                        ' s when normal_tx_trigger_sec is 60; with no known triggers it falls back
                        ' to 30 minutes.
                        If Not _status Is Nothing AndAlso Not _status.triggers Is Nothing Then
                            If Now > _lastDataSaved.AddSeconds(_status.triggers.normal_tx_trigger_sec * 2) Then
                                OKNoStatus = False
                            Else
                                OKNoStatus = True
                            End If
                        Else
                            If Now > _lastDataSaved.AddMinutes(30) Then
                                OKNoStatus = False
                            Else
                                OKNoStatus = True
                            End If
                        End If

                        ' Both timeouts must pass; otherwise the flag is cleared and E_COM_OFF is
                        ' thrown, which puts the variable in error until data flows again.
                        If OKArrivoDati And OKNoStatus Then
                            If Not _statusComOK Then
                                _statusComOK = True
                                ' Publishes 0 only on the poll where the link turns healthy again,
                                ' so the variable leaves its error state once.
                                SetVarValueByNetRequestEx(cmd.Var, 0)
                            End If
                        Else
                            _statusComOK = False
                            Throw New CALRAVELException(SM1WC309_ERR.E_COM_OFF)
                        End If



                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_ENUMID_NOT_DEFINED, "undefined Var")
                End Select

            Case TASK_ACTION.TA_WRITE

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)

                    ' Trigger time, calibration parameters and the start command are accepted as
                    ' writes but do nothing here.
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME

                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS

                    Case VARS_SM1W.VAR_AVVIO

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' The new serial number is the first task argument, taken as text; in
                            ' simulation mode nothing is written or published.
                            Dim sn As String = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0).ToString()
                            WriteSerialNumber(cmd, sn)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)
                        End If

                    Case VARS_SM1W.VAR_DL_TIME
                        ' CDate throws if the argument is not convertible to a date, and the write
                        ' then fails before anything is sent.
                        Dim t As DateTime = CDate(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0))
                        WriteDLTime(t, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, t)

                    Case VARS_SM1W.VAR_DL_RESET_EEPROM
                        ' The EEPROM reset publishes no value.
                        RestartEeprom(cmd)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_ENUMID_NOT_DEFINED, "Net Request undefined Var")

                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_ENUMID_NOT_DEFINED, "undefined Action")

        End Select

    End Sub
    ''' <summary>
    ''' The erase is sent as a read request; only the exchange matters and the reply is not
    ''' examined.
    ''' </summary>
    Protected Sub EraseRam(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Me.SimpleReadRequest(VARS_SM1W.VAR_ERASE_RAM, cmd)
    End Sub

    ''' <summary>
    ''' The reply holds four unsigned 32-bit intervals in seconds at offsets 0, 4, 8 and 12, decoded
    ''' in the machine's byte order by BitConverter; a reply shorter than 16 bytes throws an
    ''' ArgumentException.
    ''' </summary>
    Protected Overloads Sub ReadDLTriggerTime(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef triggers As Nodes.Devices.cTriggers)
        Me.SimpleReadRequest(VARS_SM1W.VAR_DL_TRIGGERTIME, cmd)
        Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        If MyBase.Log Then
            Dim s As String
            s = String.Format("Triggers Ricevuti {0} campioni", bytesReceived.Length)
            s = s & vbCrLf
            MyBase.LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", s)
        End If

        With triggers
            .normal_trigger_sec = BitConverter.ToUInt32(bytesReceived, 0)
            .alarm_trigger_sec = BitConverter.ToUInt32(bytesReceived, 4)
            .normal_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 8)
            .alarm_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 12)
        End With

    End Sub

    ''' <summary>
    ''' Stores the triggers of _status under this device's address; nothing is saved when the device
    ''' has no parent.
    ''' </summary>
    Private Sub SaveTriggers()
        If (_parent IsNot Nothing) Then
            _parent.Parent.Settings.SetVal(Me.Address, "normal_trigger_sec", _status.triggers.normal_trigger_sec)
            _parent.Parent.Settings.SetVal(Me.Address, "alarm_trigger_sec", _status.triggers.alarm_trigger_sec)
            _parent.Parent.Settings.SetVal(Me.Address, "normal_tx_trigger_sec", _status.triggers.normal_tx_trigger_sec)
            _parent.Parent.Settings.SetVal(Me.Address, "alarm_tx_trigger_sec", _status.triggers.alarm_tx_trigger_sec)
        End If
    End Sub

    '20130805 Prima non era tutto incluso in Try Catch(e). Se qualcosa andava male leggendo le SystemStatus allora andava in errore la variabile.
    '         Dava errore, per esempio, quando lo strumento non riceveva risposta. Adesso, anche se lo strumento non risponde, anche dopo ore, la variabile non
    '         va in errore. Potrebbe anche rimanere inalterata.
    Protected Overridable Sub ReadStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef rt As Nodes.Devices.SystemStatus)
        ' Any failure in the exchange or the decoding is swallowed, leaving rt as it was or only
        ' partly filled.
        Try
            Me.SimpleReadRequest(VARS_SM1W.VAR_STATUS, cmd)

            Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())

            DecodeStatus(rt, bytesReceived)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Fixed-offset decoder for the status reply: bytes 0 to 7 are single-byte fields, bytes 8 to
    ''' 17 are the serial number, and later fields shift by two bytes on 2.10 firmware; a reply that
    ''' is too short throws before every field is set.
    ''' </summary>
    Protected Sub DecodeStatus(ByRef rt As Nodes.Devices.SystemStatus, ByVal bytesReceived As Byte())

        With rt

            ' decodifico il messaggio
            .model = bytesReceived(0)
            .tx_rf_power = bytesReceived(1)
            .firmware_rev(0) = bytesReceived(2)
            .firmware_rev(1) = bytesReceived(3)
            .channel = bytesReceived(4)
            .status_mode = bytesReceived(5)
            .alarm_status = bytesReceived(6)
            .address = bytesReceived(7)

            ' Each of the ten serial bytes is converted with Chr and appended to the existing
            ' serial_no string.
            For idx As Integer = 8 To 17
                .serial_no &= Chr(bytesReceived(idx))
            Next
            Dim offset As Integer = 0
            ' On 2.10 firmware the sample count is four bytes, so offset 2 moves the triggers from
            ' byte 20 to byte 22 and every later field the same way.
            If (_isVersion2_10) Then
                .sample_in_memory = BitConverter.ToUInt32(bytesReceived, 18)
                offset = 2
            Else
                .sample_in_memory = BitConverter.ToUInt16(bytesReceived, 18)
            End If

            ' /* Triggers */
            .triggers.normal_trigger_sec = BitConverter.ToUInt32(bytesReceived, 20 + offset)
            .triggers.alarm_trigger_sec = BitConverter.ToUInt32(bytesReceived, 24 + offset) '20100830
            .triggers.normal_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 28 + offset)
            .triggers.alarm_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 32 + offset)

            .sensor_type = bytesReceived(36 + offset)

            .error_count = BitConverter.ToUInt16(bytesReceived, 37 + offset)

            .ack_timeout = bytesReceived(39 + offset)

            .ack_timeout_service = bytesReceived(40 + offset)

            .rolloverEnable = bytesReceived(41 + offset)

            ' Older replies end after rolloverEnable; the lifetime is read on 2.10, and the
            ' lifetime plus mission data only when the 2.01 flag is set or the reply has at least
            ' 60 bytes.
            If (_isVersion2_10) Then
                .lifetime = BitConverter.ToUInt16(bytesReceived, 42 + offset)

            ElseIf _isVersion2_01 Or bytesReceived.Length >= 60 Then
                .lifetime = BitConverter.ToUInt16(bytesReceived, 42 + offset)

                ' Mission start and end are six-byte timestamps at 44 and 50, followed by the
                ' option byte at 56.
                .mission_start = DecodeTimeStamp(bytesReceived, 44 + offset)
                .mission_end = DecodeTimeStamp(bytesReceived, 50 + offset)
                .mission_option = bytesReceived(56 + offset)

            End If

        End With

    End Sub

    ''' <summary>
    ''' Six bytes hold year minus 2000, month, day, hour, minute and second; for example bytes
    ''' 5,0,1,0,0,0 have month 0, so the constructor throws and MinValue is returned.
    ''' </summary>
    Protected Function DecodeTimeStamp(ByVal b As Byte(), ByVal start As Integer) As DateTime
        Dim d As DateTime = DateTime.MinValue
        Try
            d = New DateTime(2000 + b(start), b(start + 1), b(start + 2), b(start + 3), b(start + 4), b(start + 5))
        Catch ex As Exception

        End Try

        Return d
    End Function
    ''' <summary>
    ''' No client listener is provided for this device, so the method always returns Nothing.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function
#End Region

#Region " EVENT PUBLIC METHODS "
    ''' <summary>
    ''' Sets the device identity and port speed before InitBase runs, so the base initialisation
    ''' receives the adjusted VarAddress.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

        ' blocco le proprieta' di io per la device (che derivano da parent tipo COM o Net)
        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_INTELLIGENT
        _deviceModel = DEVICE_MODEL_SM1W.DM_C309P.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C309P
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim theNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        With theNetConfig
            ' Serial and USB-serial ports use 4800 baud, 8 data bits, no parity and one stop bit,
            ' IrDA uses 9600 with the same framing, and other port types keep their settings.
            If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_SERIAL Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_USB_SERIAL Then
                .Port.Settings = New COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
            ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PT_IRDA_SERIAL Then
                .Port.Settings = New COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
            End If
        End With
        TheVarAddress.NetConfig = theNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)

        ' The name combines the fixed model label with the full friendly address.
        Me.Name = "Smart1 Wired C309" & TheVarAddress.FullFriendlyAddress

    End Sub
#End Region

#Region " EVENT PRIVATE METHODS "

    Protected Overrides Sub Terminate()

    End Sub

    ''' <summary>
    ''' Two queued tasks count as linked only when both are plain reads of the same variable;
    ''' buffered reads and writes are never linked.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action

            Case TASK_ACTION.TA_READ, TASK_ACTION.TA_READ_ONE
                Select Case task2.Command.Action
                    Case TASK_ACTION.TA_READ, TASK_ACTION.TA_READ_ONE

                        Dim v1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim v2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)

                        If v1 = v2 Then
                            Return True
                        ElseIf v1 = VARS_SM1W.VAR_DL_CHANNEL1 AndAlso v2 = VARS_SM1W.VAR_DL_CHANNEL1 Then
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

#End Region

#Region " METODI DA OVERRARE PER USO DRIVER "

    ' metodo che ritorna variabili specifiche nei file di log. NB: devono allora essere anche "registrate" sull'enum CALRAVEL.lstCostanti.Costanti.TASKLOG_VARIABLES
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        ' Names starting with "Ch" are not answered by this method and return Nothing.
        If Not Name.StartsWith("Ch") Then
            Select Case Name
                Case Is = "DeviceModel"
                    Return GetDeviceModel()
                Case Is = "AddressDriver"
                    Return Me.Address
                Case Is = "FullAddress"
                    Return Me.Parent.Parent.Address & "_" & Me.Address
                Case Is = "LastLifeMsg"
                    Return _lastLifeMessage
                Case Is = "LifeMsgTime"
                    Return _tempoLifeMessage
                Case Is = "DownloadInProgress"
                    Return _downloadInProgress
                Case Is = "IsNewVersion"
                    Return _isNewVersion
                Case Is = "DeviceBooked"
                    Return _deviceBooked
                Case Is = "FineDati"
                    Return _fineDati
                ' Download state and processing are not tracked by this model and always return an
                ' empty string.
                Case Is = "StatoDownload"
                    Return ""
                Case Is = "DownloadProcessing"
                    Return ""
                Case Is = "DetectSleeping"
                    Return _detectSleeping
                Case Is = "IsVersion2_01"
                    Return _isVersion2_01
                Case Is = "IsVersion2_03"
                    Return _isVersion2_03
                Case Is = "IsVersion2_10"
                    Return _isVersion2_10
                Case Is = "FromFile"
                    Return mFromFile
                Case Is = "FileName"
                    Return mFileName
                Case Is = "HardwareVersion"
                    Return _hardwareVersion
                Case Is = "IsUsb"
                    Return _isUSB
                Case Else
                    Return Nothing
            End Select
        End If

        Return Nothing

    End Function
    ''' <summary>
    ''' Returns False when the six clock bytes do not form a valid date; exceptions from the
    ''' exchange itself are outside the Try and reach the caller.
    ''' </summary>
    Protected Function ReadDLTimeNew(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef theDateTime As DateTime) As Boolean
        Dim aa As Boolean = True
        Me.SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)

        Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        Try
            ' Same byte layout as DecodeTimeStamp: year offset from 2000, then month, day, hour,
            ' minute, second.
            theDateTime = New DateTime(2000 + bytesReceived(0), bytesReceived(1), bytesReceived(2), bytesReceived(3), bytesReceived(4), bytesReceived(5))
        Catch ex As Exception
            aa = False
        End Try

        Return aa


    End Function
    ''' <summary>
    ''' Overridable so derived models can report their own model string in the logs.
    ''' </summary>
    Protected Overridable Function GetDeviceModel() As String
        Return "SM1WC309"
    End Function
    ''' <summary>
    ''' Only "FileName" is stored; a Nothing Value raises a NullReferenceException from ToString.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        If Name = "FileName" Then
            mFileName = Value.ToString
        End If
    End Sub

    ' metodo che ritorna gli attributi delle variabili.
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        ' Any exception, including one caused by an unknown variable name, makes the method return
        ' Nothing.
        Try

            Dim v As Var = Me.Vars.ItemFromID(VarName)


            ' genericamente tutte le vars restituiscono VarMon e Value
            ' per altre porpieta' di varie (Interval) come varie (Vars) togliere restituire VARS
            '
            Select Case CType(v.Address.EnumID, VARS_SM1W)

                ' sw ver and model
                Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                VARS_SM1W.VAR_FIRMWARE_VERSION, _
                VARS_SM1W.VAR_DL_TIME, _
                VARS_SM1W.VAR_DL_TRIGGERTIME, _
                VARS_SM1W.VAR_URT_TEMPERATURE, _
                VARS_SM1W.VAR_REALTIME_PARAMS, _
                VARS_SM1W.VAR_SETUP_PARAMS, _
                VARS_SM1W.VAR_ANALOG_INPUT, _
                VARS_SM1W.VAR_SCHANNEL, _
                VARS_SM1W.VAR_DL_CHANNEL1, _
                VARS_SM1W.VAR_DL_CHANNEL2, _
                VARS_SM1W.VAR_DL_CHANNEL3, _
                VARS_SM1W.VAR_VALUE, _
                VARS_SM1W.VAR_ERASE_RAM, _
                VARS_SM1W.VAR_SENSOR_TYPE, _
                VARS_SM1W.VAR_BATTERY_STATUS

                    ' Only VarMon, Value, PolledValueAcquired, Interval and ValueIsValid are
                    ' served; other property names return Nothing.
                    Select Case PropName

                        ' generiche
                        Case "VarMon"
                            Return (CShort(CType(v.VarMon, VAR_MON)))
                        Case "Value"
                            ' Structured values (setup and realtime params, battery status,
                            ' triggers, sensor type) are returned serialised to bytes by
                            ' BinSerializeEx, and other values are returned as they are.
                            If (CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SETUP_PARAMS OrElse CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_REALTIME_PARAMS OrElse CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_REALTIME_PARAMS OrElse CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_BATTERY_STATUS OrElse CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_DL_TRIGGERTIME OrElse CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SENSOR_TYPE) Then
                                Return BinSerializeEx.ObjectToBytes(v.Value)
                            Else
                                Return v.Value
                            End If

                        Case "PolledValueAcquired"
                            Return v.PolledValueAcquired
                        Case "Interval"
                            Return v.Interval
                        Case "ValueIsValid"
                            Return v.ValueIsValid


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

    ''' <summary>
    ''' Only the clock and battery variables accept VarMon and Interval here; every other variable
    ''' is passed to the SetVarPropElse hook, and conversion errors are swallowed.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

        Try

            Dim v As Var = Me.Vars.ItemFromID(VarName)


            ' genericamente tutte le vars restituiscono VarMon e Value
            ' per altre porpieta' di varie (Interval) come varie (Vars) togliere restituire VARS
            '
            Select Case CType(v.Address.EnumID, VARS_SM1W)

                Case VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_BATTERY_STATUS

                    Select Case PropName

                        Case "VarMon"
                            ' VarMon arrives as a Short code and is cast back to VAR_MON.
                            v.VarMon = CType(CShort(Value), VAR_MON)

                        Case "Interval"
                            v.Interval = CType(Value, Double)

                    End Select
                Case Else
                    SetVarPropElse(VarName, PropName, Value)
            End Select


        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Empty hook that derived classes override to handle properties of the other variables.
    ''' </summary>
    Public Overridable Sub SetVarPropElse(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)

    End Sub
    ''' <summary>
    ''' The channel is the first byte of the reply, widened to Integer.
    ''' </summary>
    Protected Sub ReadSchannel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Schannel As Integer)
        Me.SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)

        Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())
        Schannel = CType(bytesReceived(0), Integer)

    End Sub
    ''' <summary>
    ''' Starts an asynchronous read for the listed variables and returns Nothing for any other
    ''' variable.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Dim Q As Var = Me.Vars.ItemFromID(VarName)

        ' genericamente tutte le vars restituiscono VarMon e Value
        ' per altre porpieta' di varie (Interval) come varie (Vars) togliere restituire VARS
        '
        Select Case CType(Q.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_FIRMWARE_VERSION, _
                 VARS_SM1W.VAR_DL_TIME, _
                 VARS_SM1W.VAR_DL_TRIGGERTIME, _
                 VARS_SM1W.VAR_REALTIME_PARAMS, _
                 VARS_SM1W.VAR_SETUP_PARAMS, _
                 VARS_SM1W.VAR_ANALOG_INPUT, _
                 VARS_SM1W.VAR_SCHANNEL, _
                 VARS_SM1W.VAR_DL_CHANNEL1, _
                 VARS_SM1W.VAR_DL_CHANNEL2, _
                 VARS_SM1W.VAR_DL_CHANNEL3, _
                 VARS_SM1W.VAR_DL_CHANNEL4, _
                 VARS_SM1W.VAR_VALUE, _
                 VARS_SM1W.VAR_ERASE_RAM, _
                VARS_SM1W.VAR_SENSOR_TYPE, _
                 VARS_SM1W.VAR_BATTERY_STATUS
                Return Q.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' Packs Value as the single argument of the write, matching the Args(0) that the TA_WRITE
    ''' branch of NetRequest reads; only the serial number and clock can be written this way.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim Q As Var = Me.Vars.ItemFromID(VarName)
        Select Case CType(Q.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME
                Return Q.Write(New ArrayList({Value}))
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Decodes a 24-byte battery reply in the machine's byte order: type at byte 0, capacity at 1,
    ''' level at 3, voltage at 4, signed current at 6, voltage limits at 8 and 10, then signed
    ''' 32-bit threshold, charge and average current at 12, 16 and 20.
    ''' </summary>
    Protected Sub ReadBatteryStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef BS As Battery_Status)
        Me.SimpleReadRequest(VARS_SM1W.VAR_BATTERY_STATUS, cmd)

        Dim bytesReceived As Byte() = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).RtnArgs(0), Byte())

        BS.type = CType(bytesReceived(0), BATTERY_TYPE_C312)
        BS.capacity = BitConverter.ToUInt16(bytesReceived, 1)
        BS.level = bytesReceived(3)
        BS.voltage = BitConverter.ToUInt16(bytesReceived, 4)
        BS.current = BitConverter.ToInt16(bytesReceived, 6)
        BS.min_voltage = BitConverter.ToUInt16(bytesReceived, 8)
        BS.max_voltage = BitConverter.ToUInt16(bytesReceived, 10)
        BS.threshold = BitConverter.ToInt32(bytesReceived, 12)
        BS.charge = BitConverter.ToInt32(bytesReceived, 16)
        BS.average_current = BitConverter.ToInt32(bytesReceived, 20)
    End Sub
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get

            ' Each access loads a new window from the UI wrapper library and initialises it with
            ' this device as both arguments.
            Dim win As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC309_P")
            win.Init("", Me, Me)
            Return win

        End Get
    End Property

#End Region

End Class
