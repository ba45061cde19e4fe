' Drives a weather station unit that logs to its own EEPROM. It creates the unit's variables,
' turns reads and writes into queued tasks, and serves those tasks in NetRequest. A live read of
' any of the seven meteo quantities fetches them in one exchange, derives dew point and a daily
' rain total kept in the node settings, and publishes all seven. A datalogger request downloads
' eleven-byte records in capped chunks into per-variable blocks through DataloggerData, then may
' restart the logger to keep it in step with the PC. Download progress is kept in the temperature
' var's driver view and in two instance flags.
Imports System.IO.Ports
Imports CALRAVEL.Tasks
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports ZabutLegacy.Castiddana
Imports System.Threading
Imports StruttureDati.Datalogger
Imports ZabutLegacy.Dercreto
Imports ZabutLegacy.Batia

''' <summary>
''' Specialises DeviceSM1W for the meteo unit by overriding its task-linking, read, write,
''' request-serving, trigger-time and variable-creation hooks.
''' </summary>
Public Class DeviceSM1WMeteoDL
    Inherits DeviceSM1W

    ''' <summary>
    ''' Default cap on the EEPROM address span fetched in one pass of the download loop; at 11
    ''' positions per record, 231 covers 21 records. CreateVars copies it into each logged var's
    ''' SamplesToDownloadByNetRequest, and ReadDatalogger reads it back from the temperature var.
    ''' </summary>
    Private Const _DEF_DataloggerSamplesToDownloadByNetRequest As Integer = 231

    ''' <summary>
    ''' Settings keys for the daily rain computation, stored under the rain var's full friendly
    ''' address: the raw rain counter seen at the last read, the total accumulated for the day, and
    ''' the day that total belongs to. Because they persist, each new reading is measured against
    ''' the previous read rather than against start-up.
    ''' </summary>
    Private Const _KEY_DAILY_PROBE_RAIN_FALLEN As String = "DailyProbeRainFallen"
    Private Const _KEY_DAILY_RAIN_FALLEN As String = "DailyRainFallen"
    Private Const _KEY_DATE_RAIN_FALLEN As String = "DateRainFallen"


    ''' <summary>
    ''' Groups the seven logged meteo vars so that one EEPROM download fills one block per var.
    ''' _kpVar and _kpVarITD hold the same var object under two views keyed by its id. BuildBlocks
    ''' must run before entries are added and SaveBlocks after, and BuildBlocks discards any block
    ''' not yet saved.
    ''' </summary>
    Private Class DataloggerData
        Inherits CALRAVEL.Vars.Datalogger.DLMultiBlocks(Of VARS_SM1W)

        ''' <summary>
        ''' Starts a fresh block set: each of the seven vars gets a new block with the same start
        ''' time and interval, so entries added with one timestamp line up across vars.
        ''' </summary>
        Public Overrides Sub BuildBlocks(ByVal startDateTime As Date, ByVal interval As Double)
            ' Clearing first drops unsaved entries, which is why ReadDatalogger saves before it
            ' rebuilds.
            _kpBl.Clear()
            _kpBl.Add(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_TEMPERATURE, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_DEWPOINT, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
            _kpBl.Add(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, New StruttureDati.Datalogger.DLBlock(startDateTime, interval))
        End Sub

        ''' <summary>
        ''' Hands each var its own block through the driver view. The map is not cleared here, so a
        ''' second SaveBlocks without a BuildBlocks in between would enqueue the same block objects
        ''' again.
        ''' </summary>
        Public Overrides Sub SaveBlocks()
            _kpVarITD(VARS_SM1W.VAR_METEO_CSDX_PRESSURE).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_CSDX_PRESSURE))
            _kpVarITD(VARS_SM1W.VAR_METEO_TEMPERATURE).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_TEMPERATURE))
            _kpVarITD(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY))
            _kpVarITD(VARS_SM1W.VAR_METEO_DEWPOINT).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_DEWPOINT))
            _kpVarITD(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN))
            _kpVarITD(VARS_SM1W.VAR_METEO_OW_WIND_SPEED).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_OW_WIND_SPEED))
            _kpVarITD(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION).EnqueueDataLoggerBlock(_kpBl.Item(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION))
        End Sub

        ''' <summary>
        ''' Looks up the seven meteo vars in theVars and registers each under both maps.
        ''' ReadDatalogger builds a new instance from the device's _vars on every call.
        ''' </summary>
        Public Sub New(ByVal theVars As CALRAVEL.Vars.Vars)
            MyBase.New(theVars)

            ' The driver-view entry is the same object as the var entry, reached through a second
            ' map so SaveBlocks and ReadDatalogger can use the driver-only members.
            _kpVar.Add(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, theVars.ItemFromID(VARS_SM1W.VAR_METEO_CSDX_PRESSURE))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, _kpVar.Item(VARS_SM1W.VAR_METEO_CSDX_PRESSURE))

            _kpVar.Add(VARS_SM1W.VAR_METEO_TEMPERATURE, theVars.ItemFromID(VARS_SM1W.VAR_METEO_TEMPERATURE))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_TEMPERATURE, _kpVar.Item(VARS_SM1W.VAR_METEO_TEMPERATURE))

            _kpVar.Add(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, theVars.ItemFromID(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, _kpVar.Item(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY))

            _kpVar.Add(VARS_SM1W.VAR_METEO_DEWPOINT, theVars.ItemFromID(VARS_SM1W.VAR_METEO_DEWPOINT))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_DEWPOINT, _kpVar.Item(VARS_SM1W.VAR_METEO_DEWPOINT))

            _kpVar.Add(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, theVars.ItemFromID(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, _kpVar.Item(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN))

            _kpVar.Add(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, theVars.ItemFromID(VARS_SM1W.VAR_METEO_OW_WIND_SPEED))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, _kpVar.Item(VARS_SM1W.VAR_METEO_OW_WIND_SPEED))

            _kpVar.Add(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, theVars.ItemFromID(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION))
            _kpVarITD.Add(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, _kpVar.Item(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION))

        End Sub
    End Class

    ''' <summary>
    ''' _FirstDowload makes the first datalogger request after construction publish zeros and return
    ''' without touching the unit; later requests perform the download.
    ''' </summary>
    Private _FirstDowload As Boolean = True
    ''' <summary>
    ''' _FirstTime and VarIDDL pick the var whose datalogger request drives downloads. The first
    ''' such request records its var id, and later requests for other vars return at once, since one
    ''' download already fills all seven vars.
    ''' </summary>
    Private _FirstTime As Boolean = True
    Private VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE

    ''' <summary>
    ''' Construction adds nothing to the base; port settings, model fields and vars are set up in
    ''' Init and CreateVars.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Decides whether two read tasks are linked. They are when both are live reads (READ or
    ''' NET_REQUEST) or both are datalogger reads, and they either target the same var or both
    ''' target meteo vars. Example: a READ of temperature and a NET_REQUEST of wind speed are
    ''' linked; a READ of temperature and a READ_DATALOGGER of temperature are not; two READs of the
    ''' serial number are linked by the equal-id check.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            ' A live read paired with a datalogger action returns False here, before the ids are
            ' compared.
            Case TASK_ACTION.READ, TASK_ACTION.NET_REQUEST
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ, TASK_ACTION.NET_REQUEST
                    Case Else
                        Return False
                End Select

                Dim reg1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                Dim reg2 As VARS_SM1W = task2.Command.Var.Address.EnumID

                ' Equal ids link at once, which covers the non-meteo vars such as serial number or
                ' clock.
                If reg1 = reg2 Then Return True

                ' The seven meteo ids form one group because NetRequest fetches them in a single
                ' exchange and publishes them together.
                Select Case reg1
                    Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                        Select Case reg2
                            Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                                Return True
                        End Select
                End Select

            ' Datalogger reads follow the same rule; NetRequest further narrows the group to the
            ' var recorded in VarIDDL, so linked datalogger tasks lead to one download.
            Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.NET_REQUEST_DATALOGGER
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.NET_REQUEST_DATALOGGER
                    Case Else
                        Return False
                End Select

                Dim reg1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                Dim reg2 As VARS_SM1W = task2.Command.Var.Address.EnumID

                If reg1 = reg2 Then Return True

                Select Case reg1
                    Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                        Select Case reg2
                            Case VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                                Return True
                        End Select
                End Select

        End Select

        ' Reached for actions outside both groups and for differing non-meteo ids, for example
        ' serial number against firmware version.
        Return False
    End Function

    ''' <summary>
    ''' Queues a real-time READ task for the vars that have a live read; NetRequest serves it later.
    ''' Dew point is not in the list, so reading it directly throws VAR_READ_UNDEFINED, while its
    ''' value still arrives whenever another meteo var is read.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult

        Dim theTask As Smart1.Wired.WrapperLib.Tasks.TaskSM1W
        Dim res As ZabutLegacy.Calcara.TaskAsyncResult

        Select Case var.Address.EnumID

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                theTask = New Tasks.TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                ' TaskAdd returns the async result that is handed back to the caller.
                res = MyBase.TaskAdd(theTask, TASK_PRIORITY.RealTime)

            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "ReadVar undefined Var")
        End Select

        Return res

    End Function

    ''' <summary>
    ''' The logger clock is the one writable var. The new date travels as args(0), and the WRITE
    ''' branch of NetRequest reads it back from cmd.Args(0). Other vars throw.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult

        Dim theTask As Smart1.Wired.WrapperLib.Tasks.TaskSM1W
        Dim res As ZabutLegacy.Calcara.TaskAsyncResult

        Select Case var.Address.EnumID

            Case VARS_SM1W.VAR_DL_TIME
                theTask = New Tasks.TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
                res = MyBase.TaskAdd(theTask, TASK_PRIORITY.RealTime)

            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "WriteVar - invalid variable")
        End Select

        Return res

    End Function

    ''' <summary>
    ''' A change of a var needs no action from this device.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Serves each queued task by branching on its action. Live reads talk to the unit and publish
    ''' values with SetVarValueByNetRequestEx, datalogger actions go to ReadDatalogger, and a WRITE
    ''' sets the unit's logger clock. An unknown var or action throws VAR_READ_UNDEFINED.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)

        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command

        Select Case cmd.Action

            Case TASK_ACTION.READ, TASK_ACTION.NET_REQUEST

                ' The var asked for decides which exchange is made, but the meteo branch publishes
                ' more vars than the one requested.
                Select Case cmd.Var.Address.EnumID

                    ' Firmware and serial number are read into strings through ByRef helpers and
                    ' published on the var that was requested.
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim firmware As String = String.Empty
                        ReadFirmware(cmd, firmware)
                        SetVarValueByNetRequestEx(cmd.Var, firmware)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim serialNum As String = String.Empty
                        ReadSerialNumber(cmd, serialNum)
                        SetVarValueByNetRequestEx(cmd.Var, serialNum)

                    ' Whichever of the seven meteo vars was requested, one ReadOgniC exchange
                    ' returns all of them and all seven are published below, which is why
                    ' ReadTasksAreLinked groups these ids.
                    Case VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION,
                    VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN

                        Dim CSDXPressure As Single
                        Dim shtTemperature As Single
                        Dim shtRelativeHumidity As Single
                        Dim shtDewPoint As Single
                        Dim rainFallen As Single
                        Dim owWindSpeed As Single
                        Dim owWindDirection As Byte
                        Dim owTemperature As Single

                        ' owTemperature is decoded but not published. Dew point is computed from
                        ' the decoded humidity and temperature rather than read from the unit.
                        ReadOgniC(cmd, CSDXPressure, shtTemperature, shtRelativeHumidity, shtDewPoint, rainFallen, owWindSpeed, owWindDirection, owTemperature)

                        '-------------------------------------------------------------------------------------
                        ' CALCOLO LOGICO VALORI PER PPT3 + CSDX
                        '	Rain2		=	I valori delle pioggia prelevati prima e dopo la fermata sono i valori della PPT3.

                        '	Rain1		= Nella differenza della pioggia tra la data di installazione e quella alla fermata il valore dell’ebat6s (PPT3)
                        '              potrebbe andare in tracimo. Quindi nel caso questo dovesse capitare questi devono 
                        '              essere aggiunti 65536 lsb come in figura di seguito

                        '	Rain_Daily	= In PC, mediante il database, dobbiamo riuscire a sapere se siamo in uno snapshot 
                        '               o se dobbiamo sincronizzare la PC con la stazione.
                        '               Selezionando la stazione si può avere un contatore di pioggia giornaliero.
                        '               Tale contatore deve essere inizializzato a 0, se ho lettura degli eventi a SCATTO 
                        '               oppure prese direttamente da xml se la stazione è sincronizzata.

                        '	Rain_Daily	=	Rain_Daily_(n-1) + Rain1
                        '-------------------------------------------------------------------------------------

                        ' Il vento e' a Tasto, quindi NON FA LOGICA CALCOLO                            

                        ' Calcolo logico valori pioggia
                        Dim DateRainFallen As Date
                        ' The three stored values load with defaults Date.MinValue, 0 and 0. On
                        ' the first run the stored date therefore differs from today, and the
                        ' day-change branch sets the baseline to the current counter.
                        Dim dailyProbeRainFallen As Single
                        Dim dailyRainFallen As Single

                        Dim diffRain As Single
                        Dim newDailyRainFallen As Single

                        ' lettura del vecchio parametro
                        Dim pVar As Vars.Var = _vars.ItemFromID(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN)
                        Dim MeteoDate As Date

                        ' MeteoDate comes from the PC clock, so the day boundary follows the PC
                        ' and not the unit.
                        MeteoDate = System.DateTime.Now
                        ' leggo dalle impostazioni la data dell'ultima pioggia e il valore di pioggia dell'ultima volta
                        DateRainFallen = DirectCast(pVar.Parent.Parent.Parent.Settings.GetVal(pVar.Address.FullFriendlyAddress, _KEY_DATE_RAIN_FALLEN, Date.MinValue), Date)
                        dailyProbeRainFallen = DirectCast(pVar.Parent.Parent.Parent.Settings.GetVal(pVar.Address.FullFriendlyAddress, _KEY_DAILY_PROBE_RAIN_FALLEN, 0.0F), Single)
                        dailyRainFallen = DirectCast(pVar.Parent.Parent.Parent.Settings.GetVal(pVar.Address.FullFriendlyAddress, _KEY_DAILY_RAIN_FALLEN, 0.0F), Single)

                        ' leggo la data e il giorno
                        ' se e' cambiato il giroo resetto il valore di pioggia
                        ' se non e' cambiato il giorno calcolo la nuova pioggia caduta

                        ' calcolo la pioggia caduta dall'ultima lettura
                        diffRain = rainFallen - dailyProbeRainFallen
                        ' The counter wraps at 16 bits, so a negative difference means it passed
                        ' its maximum. Example: baseline 65530 and reading 10 give 10 - 65530 =
                        ' -65520, plus 65536 = 16 units fallen since the last read.
                        If (diffRain < 0) Then _
                            diffRain += 65536         ' gestione tracimo

                        ' colcolo la pioggia totale caduta oggi
                        newDailyRainFallen = dailyRainFallen + diffRain

                        ' newDailyRainFallen is computed before this test. On the first read of a
                        ' new day the published value is therefore the stored total plus the
                        ' latest increment, while the saved total restarts at 0. Example: stored
                        ' total 40 and increment 2 publish 42 and save 0.
                        If Not DateRainFallen.Date = MeteoDate.Date Then

                            ' ho cambiato giorno, quindi resetto la pioggia e la data
                            ' e interrompo il datalogger
                            RestartDatalogger(False, DateTime.Now, DateTime.Now, 60, cmd)

                            ' On a new day the logger is restarted with a 60-second interval,
                            ' the stored date moves to today, the baseline takes the current
                            ' reading and the stored total goes to 0.
                            pVar.Parent.Parent.Parent.Settings.SetVal(pVar.Address.FullFriendlyAddress, _KEY_DATE_RAIN_FALLEN, MeteoDate)
                            ' The baseline moves to the current counter in both branches, so the
                            ' next difference counts only rain after this read.
                            dailyProbeRainFallen = rainFallen
                            dailyRainFallen = 0
                        Else
                            ' Same day: the total grows by the increment. Example: baseline 100,
                            ' reading 103 and total 12 save a total of 15 and a baseline of 103.
                            dailyProbeRainFallen = rainFallen
                            dailyRainFallen = newDailyRainFallen
                        End If

                        ' Baseline and total are saved on every pass. The date key is written only
                        ' on a day change, so it keeps marking the day the current total began.
                        pVar.Parent.Parent.Parent.Settings.SetVal(pVar.Address.FullFriendlyAddress, _KEY_DAILY_PROBE_RAIN_FALLEN, dailyProbeRainFallen)
                        pVar.Parent.Parent.Parent.Settings.SetVal(pVar.Address.FullFriendlyAddress, _KEY_DAILY_RAIN_FALLEN, dailyRainFallen)

                        ' aggiorno l'ultimo valore di pioggia caduta
                        ' INVIO AL PC

                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_TEMPERATURE, shtTemperature)
                        ' The values go out one per var; the rain value sent is the accumulated
                        ' daily total, not the raw counter.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, owWindDirection)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, shtRelativeHumidity)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, CSDXPressure)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, owWindSpeed)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, newDailyRainFallen)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_DEWPOINT, shtDewPoint)

                    ' Publishes the unit's logger clock as a date on the requested var.
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim StartLoggingDate As Date
                        Dim TIMEStartLoggingDate As Double

                        ReadDLTime(cmd, StartLoggingDate, TIMEStartLoggingDate)
                        SetVarValueByNetRequestEx(cmd.Var, StartLoggingDate)

                    ' The trigger time is the logging interval in seconds, published as a Double.
                    Case VARS_SM1W.VAR_DL_TRIGGERTIME

                        Dim triggerTime As Double

                        ReadDLTriggerTime(cmd, triggerTime)
                        SetVarValueByNetRequestEx(cmd.Var, triggerTime)


                    Case VARS_SM1W.VAR_DL_ROLLOVERCOUNT, VARS_SM1W.VAR_DL_EEPROM_LASTADDR

                        Dim varDLLastAddres As Vars.Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_EEPROM_LASTADDR)
                        Dim varDLRolloverCount As Vars.Var = _vars.ItemFromID(VARS_SM1W.VAR_DL_ROLLOVERCOUNT)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "undefined Var")
                End Select

            ' VarIDDL is fixed by the first datalogger request after construction. Requests for
            ' other vars then return without work, so a round of datalogger tasks over the seven
            ' meteo vars results in one download.
            Case TASK_ACTION.READ_DATALOGGER, TASK_ACTION.NET_REQUEST_DATALOGGER

                If _FirstTime Then
                    _FirstTime = False
                    VarIDDL = cmd.Var.Address.EnumID
                Else
                    ' The comparison is on EnumID, so the recorded var stays the driver for the
                    ' life of this instance.
                    If Not VarIDDL = cmd.Var.Address.EnumID Then Exit Sub
                End If

                ' One call downloads the data for all seven logged vars, whichever var triggered
                ' it.
                ReadDatalogger(cmd)

            Case TASK_ACTION.WRITE

                Select Case cmd.Var.Address.EnumID

                    Case VARS_SM1W.VAR_DL_TIME

                        Dim date_to_Set As Date
                        ' cmd.Args(0) holds the value from ExecuteVarWrite or a direct write.
                        ' Assigning it to a Date converts it, and a value that cannot become a
                        ' Date fails here before the unit is touched.
                        date_to_Set = cmd.Args(0)

                        ' The value is published only after WriteDLTime has sent it to the unit.
                        WriteDLTime(date_to_Set, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, date_to_Set)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "Net Request undefined Var")
                End Select

            ' Actions other than live reads, datalogger reads and writes are rejected.
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "undefined Action")
        End Select


    End Sub
    ''' <summary>
    ''' Downloads new logger records, then checks synchronisation. It reads the clock, trigger time,
    ''' last written EEPROM address and logger start date, checking for cancel after each. It then
    ''' settles the saved read position and loops over chunks of at most samplesToDownload until
    ''' that position reaches the device's. After publishing values it flags a restart if the
    ''' interval changed, memory passed the threshold, the unit's clock drifted more than a minute,
    ''' or elapsed time no longer matches the records read. Position and start date persist in the
    ''' temperature var's driver view.
    ''' </summary>
    Private Sub ReadDatalogger(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim EEPROMBuffer() As Byte = Nothing
        Dim StartLoggingTime As Date
        Dim StartLoggingString As String = ""
        Dim TriggerTime As Double
        Dim lastLoggingSince As Date
        Dim lastNextEventTime As String
        Dim StartLoggingTime_New As Date
        Dim EEPROMLastAddressDevice As Integer
        Dim EEPRomLastAddressBoardoPC As Integer
        Dim EEPROMSavedAdderss As Integer
        Dim samplesToDownload As Integer
        Dim EEPROMMemoryThresholdToResetDevice As Integer

        Dim AddDatalogger As Boolean = False
        Dim ShortTime As Short
        Dim dqleanstop As Boolean = False

        Dim _dlData As DataloggerData

        ' A new helper per call means no block state carries over between downloads; the resumable
        ' state lives in the temperature var's DLLastEEPROMIndex and DLLastStartLoggingDateTime.
        _dlData = New DataloggerData(_vars)

        cmd.ToString()

        '-------------------------------------------------------------------------------------
        ' SE E' LA PRIMA LETTURA DEL DATALOGGER NON FA NULLA
        '-------------------------------------------------------------------------------------
        If _FirstDowload Then

            ' The flag is cleared first, so the next call downloads; this call only publishes
            ' zeros for the seven vars.
            _FirstDowload = False
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_TEMPERATURE, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, 0)
            SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_DEWPOINT, 0)

            Exit Sub
        End If

        '-------------------------------------------------------------------------------------
        ' LEGGO LA DATA 
        '-------------------------------------------------------------------------------------
        ReadDLTime(cmd, StartLoggingTime, StartLoggingString)

        ' WaitOne(0) polls the cancel event without blocking; a set event aborts with
        ' DRIVER_TASK_CANCELED before the next device exchange.
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.DRIVER_TASK_CANCELED)

        ' aggiorniamo lla variabile settando l'ora di inizio memorizzazione datalogger, in DLLastNextEventTime e non va su db
        Dim varItd As CALRAVEL.Vars.Internal.iVarToDriver = _dlData.VarITD(VARS_SM1W.VAR_METEO_TEMPERATURE)
        ' The temperature var's driver view holds the download state for the whole device: the
        ' start date of the log already read, the next EEPROM position to read and the last
        ' next-event string from the unit.
        lastLoggingSince = varItd.DLLastStartLoggingDateTime
        EEPROMSavedAdderss = varItd.DLLastEEPROMIndex
        lastNextEventTime = varItd.DLLastNextEventTime
        ' The stored next-event string is replaced with the one just read, before any data is
        ' downloaded.
        varItd.DLLastNextEventTime = StartLoggingString

        ' leggo quante letture memorizzare da database tempi
        samplesToDownload = _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Datalogger.SamplesToDownloadByNetRequest
        ' Both limits come from the temperature var. The threshold was loaded from settings in
        ' CreateVars, and the per-pass cap defaults to 231.
        EEPROMMemoryThresholdToResetDevice = _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Datalogger.EepromMemoryThresholdToResetDevice

        '-------------------------------------------------------------------------------------
        ' leggo il trigger time del datalogger
        '-------------------------------------------------------------------------------------
        ReadDLTriggerTime(cmd, TriggerTime)

        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.DRIVER_TASK_CANCELED)

        ' A device trigger time that differs from the var's Interval flags a restart. The download
        ' still runs first and uses the device's trigger time for timestamps.
        If Not AddDatalogger Then AddDatalogger = TriggerTime <> _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Interval

        ' The last written address read here is both the target of the download and the value
        ' checked against the reset threshold later.
        ReadEEPROMLastAddress(cmd, EEPROMLastAddressDevice, ShortTime)

        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.DRIVER_TASK_CANCELED)

        ' leggo la data di partenza del datalogger

        ReadDLStartLoggingDate(cmd, StartLoggingTime_New)

        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.DRIVER_TASK_CANCELED)

        ' Equal start dates mean the unit was not restarted since the last download. The saved
        ' position then stays valid, unless it is 0 or less or lies beyond the device's last
        ' address. In those cases reading restarts at 6, the position the timestamp formula treats
        ' as record zero. Example: saved 116 with device last address 83 resets saved to 6.
        If StartLoggingTime_New = lastLoggingSince Then 'dal PC
            'la datalogger non è resettato, quindi per il calcolo degli istanti non considero la differenza del EEPROM LAST ADDRESS
            'perchè è cambiata    
            If EEPROMSavedAdderss > 0 Then
                If EEPROMLastAddressDevice < EEPROMSavedAdderss Then
                    EEPROMSavedAdderss = 6
                End If
            Else ' PRIMA EEPROMSavedAdderss = 0
                EEPROMSavedAdderss = 6
            End If

        Else ' DATALOGGER RESETTATO, OPPURE ho selezionato una stazione che usava differnete samplingtime
            'si è resettato il datalogger
            lastLoggingSince = StartLoggingTime_New
            ' A different start date means the log was restarted, so the new start date and
            ' position 6 are stored at once, before any data is read.
            EEPROMSavedAdderss = 6

            Dim varItd1 As Vars.Internal.iVarToDriver = _dlData.VarITD(VARS_SM1W.VAR_METEO_TEMPERATURE)
            varItd1.DLLastStartLoggingDateTime = lastLoggingSince
            varItd1.DLLastEEPROMIndex = EEPROMSavedAdderss

        End If

        ' questo è il contatore dei campioni rimanenti
        EEPRomLastAddressBoardoPC = EEPROMLastAddressDevice - EEPROMSavedAdderss

        ' Address span still to read = device last address - saved position. Example: 226 - 6 =
        ' 220, which is 20 records of 11. Nothing is downloaded when the span is 0 or negative.
        Dim shtTemp As Single, shtHum As Single, shtDewPoint As Single

        '-------------------------------------------------------------------------------------
        ' scarico il datalogger
        '-------------------------------------------------------------------------------------

        If EEPRomLastAddressBoardoPC > 0 Then


            ' Caps the first span at samplesToDownload; the loop recomputes and caps it again on
            ' each pass.
            If EEPRomLastAddressBoardoPC > samplesToDownload Then EEPRomLastAddressBoardoPC = samplesToDownload


            ' meteo

            ' qui posso gestire l'offset nei tempi delle letture oppure sia il dplot che il web mi sfasatono

            Dim EstimatedCurrentDate As Date = StartLoggingTime_New.AddSeconds(TriggerTime * ((EEPROMSavedAdderss - 6) / 11))


            ' The first record's timestamp comes from its distance from position 6: start +
            ' TriggerTime × (saved - 6) / 11. Example: saved 116 and trigger 60 s put it 10
            ' records in, at start + 600 s. The blocks open at that time with TriggerTime as their
            ' interval.
            _dlData.BuildBlocks(EstimatedCurrentDate, TriggerTime)

            ' Loops until the saved position reaches the device's last address. The address is
            ' read again on each pass, so records written during the download are picked up too,
            ' and a span larger than the cap takes several passes.
            While Not EEPROMLastAddressDevice = EEPROMSavedAdderss

                'scarico da quello che ho salvato a EEPROMSavedAdderss a EEPRomLastAddressBoardoPC
                'eventualmente devo chiedete di rifare il ciclo

                ReadEEPROMLastAddress(cmd, EEPROMLastAddressDevice, ShortTime)

                ' A cancel inside the loop only leaves the loop. The check after the loop throws,
                ' and chunks already saved keep their persisted position.
                If cmd.Cancel.WaitOne(0, False) Then Exit While

                ' Recomputed from the fresh address, so a later pass reads just what remains after
                ' earlier chunks.
                EEPRomLastAddressBoardoPC = EEPROMLastAddressDevice - EEPROMSavedAdderss

                If EEPRomLastAddressBoardoPC > samplesToDownload Then EEPRomLastAddressBoardoPC = samplesToDownload

                ' Fills EEPROMBuffer with the capped span starting at the saved position.
                ReadEEPROM(cmd, EEPROMSavedAdderss, EEPRomLastAddressBoardoPC, EEPROMBuffer)

                If cmd.Cancel.WaitOne(0, False) Then Exit While

                ' maxLoop is the start of the last whole record. Example: a 22-byte buffer gives
                ' 11, so j takes 0 and 11 (two records). With fewer than 11 bytes maxLoop is
                ' negative, no record is read and nothing is saved below. Bytes short of a whole
                ' record at the end are not read.
                Dim maxLoop As Integer = EEPROMBuffer.Length - 11

                ' Record layout from j: wind direction at 0, then two-byte values for temperature
                ' (1, 2), humidity (3, 4), pressure (5, 6), wind speed (7, 8) and rain (9, 10).
                ' Pressure and rain weight the higher offset by 256, and UnpackValue takes the
                ' higher offset as its first argument.
                For j As Integer = 0 To maxLoop Step 11

                    'acquisizione meteo
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, EstimatedCurrentDate, EEPROMBuffer(j))

                    ' Temperature is decoded first because the dew point below needs it together
                    ' with humidity.
                    shtTemp = CommonSM1W.Value.UnpackValue(EEPROMBuffer(j + 2), EEPROMBuffer(j + 1))
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_TEMPERATURE, EstimatedCurrentDate, shtTemp)

                    shtHum = CommonSM1W.Value.UnpackValue(EEPROMBuffer(j + 4), EEPROMBuffer(j + 3))
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, EstimatedCurrentDate, shtHum)
                    shtDewPoint = 0
                    ' Dew point is computed on the PC from the humidity and temperature just
                    ' decoded, as the record holds no dew point byte.
                    CommonSM1W.Value.DewPointOf(shtHum, shtTemp, shtDewPoint)
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_DEWPOINT, EstimatedCurrentDate, shtDewPoint)

                    ' Pressure is a 16-bit count in tenths: (byte 6 × 256 + byte 5) / 10. Example:
                    ' 39 and 16 give 9984 + 16 = 10000, so 1000.0.
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, EstimatedCurrentDate, ((CDbl(EEPROMBuffer(j + 6)) * 256) + EEPROMBuffer(j + 5)) / 10)

                    ' Wind speed uses the same two-byte unpacking as temperature and humidity.
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, EstimatedCurrentDate, CommonSM1W.Value.UnpackValue(EEPROMBuffer(j + 8), EEPROMBuffer(j + 7)))

                    ' Rain is a 16-bit count scaled by 0.512. Example: byte 10 = 0 and byte 9 = 10
                    ' give 5.12.
                    _dlData.AddEntry(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, EstimatedCurrentDate, ((CDbl(EEPROMBuffer(j + 10)) * 256) + EEPROMBuffer(j + 9)) * 0.512)

                    ' Each record is one trigger interval after the previous one, continuing the
                    ' estimate started before the loop, and the last value carries over to the
                    ' next chunk.
                    EstimatedCurrentDate = EstimatedCurrentDate.AddSeconds(TriggerTime)

                Next j

                ' meteo

                EEPROMSavedAdderss += EEPRomLastAddressBoardoPC

                ' The index advances by the full chunk span. Blocks are saved and the
                ' persisted index updated when at least one record was read, and a new block
                ' set then starts at the next estimated timestamp. A canceled download
                ' therefore resumes from the last saved chunk.
                If maxLoop >= 0 Then
                    ' BuildBlocks must follow SaveBlocks because it clears the block map;
                    ' rebuilding first would drop the chunk just read.
                    With _dlData
                        .SaveBlocks()

                        ' aggiorno il vecchio EEPRomAddress solo se c'è qualcosa da salvare
                        .VarITD(VARS_SM1W.VAR_METEO_TEMPERATURE).DLLastEEPROMIndex = EEPROMSavedAdderss

                        ' The new blocks start at the timestamp after the last record saved, so
                        ' the next chunk continues the same timeline.
                        .BuildBlocks(EstimatedCurrentDate, TriggerTime)
                    End With
                End If

                ' A cancel between chunks stops the loop after the current chunk has been saved.
                If cmd.Cancel.WaitOne(0, False) Then Exit While

            End While

        End If

        ' Reports a cancel seen inside the loop or after it, after saved chunks have already been
        ' persisted.
        If cmd.Cancel.WaitOne(0, False) Then Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.DRIVER_TASK_CANCELED)

        ' After a download the temperature var republishes its own current value, and the other
        ' six are published as 0.
        SetVarValueByNetRequestEx(_dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE), _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Value)

        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, 0)
        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, 0)
        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_CSDX_PRESSURE, 0)
        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_OW_WIND_SPEED, 0)
        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN, 0)
        SetVarValueByNetRequestEx(VARS_SM1W.VAR_METEO_DEWPOINT, 0)
        'FINE IO LETTURA DATALOGGER
        '------------------------------------------------------------------------------------------------

        '------------------------------------------------------------------------------------------------
        ' SINCRONIZZAZIONE
        '------------------------------------------------------------------------------------------------
        ' devo vedere se c'è stato un rigirino o se è stato resettato

        '--------------------------------------------------------------------------------------
        ' nel caso leggere se e' cambiata la data trigger time
        If Not AddDatalogger Then
            ' Memory at or above the settings threshold flags a restart. Example: threshold 1000
            ' and device last address 1005 give True.
            AddDatalogger = EEPROMLastAddressDevice >= EEPROMMemoryThresholdToResetDevice
        End If

        ' Clock check: the logger clock is read again and compared with the PC clock, and a
        ' difference of more than one minute either way flags a restart. Example: PC at 10:00:00
        ' and unit at 10:01:30 fall outside 09:59:00 to 10:01:00, so a restart is flagged.
        If Not AddDatalogger Then
            Dim nextEventSecs As Double
            ReadDLTime(cmd, StartLoggingTime, nextEventSecs)

            Dim DateStart As DateTime = DateTime.Now
            Dim TltaSpan1Minute As New TimeSpan(0, 1, 0)
            Dim date2 As DateTime
            Dim date3 As DateTime
            Dim TimePCSpan As Double

            date2 = DateStart.Subtract(TltaSpan1Minute)
            date3 = DateStart.Add(TltaSpan1Minute)

            If StartLoggingTime < date2 Or StartLoggingTime > date3 Then
                AddDatalogger = True
            End If

            If Not AddDatalogger Then ' ha senso considerare una lettura persa tra la fine e l'inizio del datalogger
                ' Timeline check: time elapsed from the stored log start to the unit clock should
                ' match the time covered by records read. Example: trigger 60 s and saved position
                ' 666 give 660 / 11 = 60 records, so 3600 s nominal. Elapsed 3800 s differs by 200
                ' s, more than 120 s (two intervals), so a restart is flagged; elapsed 3650 s is
                ' not.
                TimePCSpan = Math.Abs((StartLoggingTime - lastLoggingSince).TotalSeconds)
                ' tempo nominale meno il tempo corrente

                Dim TimeNominal As Double = TriggerTime * ((EEPROMSavedAdderss - 6) / 11)

                Dim deltarifs As Double = Math.Abs(TimePCSpan - TimeNominal)
                AddDatalogger = deltarifs > (TriggerTime * 2)
            End If
        End If

        ' --- fine sincronizzazione
        If AddDatalogger Then
            ' The restart happens only when the temperature var's datalogger allows syncing after
            ' a download. It writes the rollover flag, the current PC time and the var's Interval
            ' as trigger time. Saved position 0 then sends the next download through either
            ' start-date branch above, so reading restarts at 6.
            If _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Datalogger.SyncDeviceWithPCAfterDownload Then
                'riavvio datalogger BASTA UN'ORA QUALSIASI
                RestartDatalogger(dqleanstop, DateTime.Now, StartLoggingTime, _dlData.Var(VARS_SM1W.VAR_METEO_TEMPERATURE).Interval, cmd)

                EEPROMSavedAdderss = 0
                _dlData.VarITD(VARS_SM1W.VAR_METEO_TEMPERATURE).DLLastEEPROMIndex = EEPROMSavedAdderss

            End If
        End If

    End Sub
    ''' <summary>
    ''' Reads the live meteo values in one request and returns them through ByRef arguments. The
    ''' reply in cmd.RtnArgs(0) holds six four-byte groups at offsets 0, 4, 8, 12, 16 and 20, each
    ''' converted by PicFloattoPC, then the wind direction byte at offset 24. A reply shorter than
    ''' 25 bytes throws IndexOutOfRangeException.
    ''' </summary>
    Private Sub ReadOgniC(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef CSDXPressure As Single, ByRef shtTemperature As Single, ByRef shtRelativeHumidity As Single, ByRef shtDewPoint As Single, ByRef rainFallen As Single, ByRef owWindSpeed As Single, ByRef owWindDirection As Byte, ByRef owTemperature As Single)

        Dim varBuf As Byte()

        Dim CSDXPressure_8bit As Byte() = New Byte(3) {}
        Dim shtTemperature_8bit As Byte() = New Byte(3) {}
        Dim shtRelativeHumidity_8bit As Byte() = New Byte(3) {}
        Dim owWindSpeed_8bit As Byte() = New Byte(3) {}
        Dim owTemperature_8bit As Byte() = New Byte(3) {}
        Dim rainFallen_8bit As Byte() = New Byte(3) {}

        ' The same request, under the wind-direction id, serves whichever meteo var was asked for,
        ' since one reply carries them all.
        SimpleReadRequest(VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, cmd)
        varBuf = CType(cmd.RtnArgs(0), Byte())

        ' Copies the six four-byte groups into their own arrays so each can be converted
        ' separately.
        For i As Integer = 0 To 3
            CSDXPressure_8bit(i) = varBuf(i)
            shtTemperature_8bit(i) = varBuf(i + 4)
            shtRelativeHumidity_8bit(i) = varBuf(i + 8)
            owWindSpeed_8bit(i) = varBuf(i + 12)
            owTemperature_8bit(i) = varBuf(i + 16)

            rainFallen_8bit(i) = varBuf(i + 20)

        Next i

        owWindDirection = varBuf(24)

        ' Dew point is derived after temperature and humidity are decoded, since DewPointOf takes
        ' both as inputs.
        With CommonSM1W.Value
            shtTemperature = .PicFloattoPC(CSDXPressure_8bit)
            shtRelativeHumidity = .PicFloattoPC(shtTemperature_8bit)
            .DewPointOf(shtRelativeHumidity, shtTemperature, shtDewPoint)
            CSDXPressure = .PicFloattoPC(shtRelativeHumidity_8bit)
            owWindSpeed = .PicFloattoPC(owWindSpeed_8bit)
            owTemperature = .PicFloattoPC(owTemperature_8bit)
            rainFallen = .PicFloattoPC(rainFallen_8bit)
        End With

    End Sub
    ''' <summary>
    ''' Restarts logging on the unit with three writes in order: the rollover flag, the clock set to
    ''' the PC's current time, then the trigger time. triggerTime must be a whole number of minutes
    ''' other than 0, or WriteDLTriggerTime throws after the first two writes; the 60 used after a
    ''' day change passes.
    ''' </summary>
    Private Sub RestartDatalogger(ByVal rollover As Boolean, ByVal data As Date, ByVal RTCDateTime As Date, ByVal triggerTime As Double, ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        cmd.ToString()

        WriteDLRollover(rollover, cmd)
        WriteDLTime(Date.Now, cmd)
        WriteDLTriggerTime(triggerTime, cmd)

    End Sub
    ''' <summary>
    ''' Encodes the trigger time as three bytes (seconds, minutes, hours) from a TimeSpanEx built on
    ''' secs, and sends them through the driver after the slice header from WriteCommands. Example:
    ''' 3600 becomes {0, 0, 1} and 900 becomes {0, 15, 0}; 90 or 0 throws before anything is sent.
    ''' </summary>
    Protected Overrides Sub WriteDLTriggerTime(ByVal secs As Double, ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        Dim args As ZabutLegacy.Calcara.TaskCommandEventArgs = New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim sliceType() As Byte = WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME)
        Dim triggerTime As Byte()

        ' A remainder modulo 60 rejects values that are not whole minutes, and the zero test
        ' rejects an empty interval.
        If (secs Mod 60 > 0) OrElse secs = 0 Then
            Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.VAR_READ_UNDEFINED, "Interval")
        End If

        Dim span As TimeSpanEx

        span = New TimeSpanEx(secs)

        Dim days As Long = span.TimeSpan.Days
        Dim hour As Integer = span.TimeSpan.Hours
        Dim min As Integer = span.TimeSpan.Minutes
        Dim sec As Integer = span.TimeSpan.Seconds

        ' Seconds, minutes and hours are taken from the span's components; the Days component is
        ' read but not packed.
        triggerTime = New Byte() {sec, min, hour}

        ' cmd.Args is cleared and refilled, so the driver request gets the header and the payload
        ' in that order and no earlier args.
        With cmd.Args
            .Clear()
            .Add(sliceType)
            .Add(triggerTime)
        End With

        cmd.DriverRequest(args)

    End Sub
    Private Sub SimAnalizeDataResult(ByVal Var As Vars.Var, ByVal cmd As CALRAVEL.Tasks.TaskCommand)

    End Sub

#Region " Client Listener "

    ''' <summary>
    ''' No client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

#End Region

#Region " Device Window "

    ''' <summary>
    ''' Each get loads the device window again by library file and type name, and initialises it
    ''' with this device passed twice.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim dvw As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WMeteo")
            dvw.Init("", Me, Me)
            Return dvw
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Answers the two log names the class knows; other names give Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WMeteoDL"
            Case "AddressDriver"
                Return MyBase.Address
        End Select
        Return Nothing
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

    End Sub

#Region " Operational Call for External Apps "


    ''' <summary>
    ''' Exposes four properties of the meteo vars and the logger clock to external callers. Unknown
    ''' var names, other vars, unknown property names and any exception all give Nothing. VarMon is
    ''' converted to Short.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim theVar As Vars.Var = MyBase.Vars.ItemFromID(VarName)
            Dim reg As VARS_SM1W = theVar.Address.EnumID
            Select Case reg
                Case VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, VARS_SM1W.VAR_METEO_DEWPOINT, VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION,
                     VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
                    Select Case PropName
                        Case "VarMon"
                            Return CType(theVar.VarMon, Short)
                        Case "Value"
                            Return theVar.Value
                        Case "PolledValueAcquired"
                            Return theVar.PolledValueAcquired
                        Case "Interval"
                            Return theVar.Interval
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
    ''' Only firmware, serial number, the clock and temperature can be read this way, and a
    ''' temperature read is linked with the other six meteo reads. Other vars return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As Vars.Var = MyBase.Vars.ItemFromID(VarName)
        Dim reg As VARS_SM1W = theVar.Address.EnumID
        Select Case reg
            Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_METEO_TEMPERATURE
                Return theVar.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Only the logger clock is writable this way. Value becomes args(0), which the WRITE branch of
    ''' NetRequest converts to Date and sends to the unit before publishing it. Other vars give
    ''' Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As Vars.Var = MyBase.Vars.ItemFromID(VarName)
        Dim reg As VARS_SM1W = theVar.Address.EnumID
        Select Case reg
            Case VARS_SM1W.VAR_DL_TIME
                Dim args As New ArrayList
                args.Add(Value)
                Return theVar.Write(args)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

#Region " Variables Create and Init "

    ''' <summary>
    ''' Creates the device's vars in a real or a simulated set. The control vars (serial, firmware,
    ''' clock, trigger time, rollover, rollover count, EEPROM last address, EEPROM) come first with
    ''' DataloggerSupported False, then the seven meteo vars with it True and logger limits set.
    ''' TheVarAddress is one object reused for every var: ID, EnumID and VarConfig are overwritten
    ''' before each Add, so those assignments must precede the Add they belong to.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As Vars.VarAddress)
        Dim varCfg As VarConfig = Nothing
        Dim theDriver As CALRAVEL.Nodes.Drivers.Driver = Parent.Parent.Driver
        Dim shtProt As ProtocolConfig = theDriver.DefaultShortOperation
        Dim longProt As ProtocolConfig = theDriver.DefaultLongOperation

        If Not TheVarAddress.NetConfig.Simulating Then
            '--------------------------------
            '     CONFIGURAZIONE REALE       |
            '--------------------------------

            varCfg.DataloggerSupported = False
            ' The config is put on the address before the Adds that follow, so the flag holds for
            ' the control vars until the logged section changes it.
            TheVarAddress.VarConfig = varCfg

            Dim theVar As Vars.Var

            '--------------------------
            ' Serial Number
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            ' Each var gets the enum name as ID and the enum value as EnumID; ReadVar, NetRequest
            ' and the lookups in this class switch on EnumID.
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            theVar = _vars.Add(Me, TheVarAddress)
            ' Short-operation protocol settings are copied for single-value exchanges; the EEPROM
            ' var and the logged vars take the long-operation settings.
            theVar.ProtocolConfig.GetValuesFrom(shtProt)

            '--------------------------
            ' Firmware Version
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)

            '--------------------------
            ' Start Date Time
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)
            Dim varItd As Vars.Internal.iVarToDriver = CType(theVar, Vars.Internal.iVarToDriver)
            ' The clock var uses LiveRawNormal behaviour, while the meteo vars below use
            ' LoggedMultiBlock.
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LiveRawNormal)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Trigger Time
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Rollover
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)
            ' The rollover var starts out published as False.
            SetVarValueByNetRequestEx(theVar, False)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerRolloverCount 
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerEepromLastAddr
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(shtProt)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerEeprom
            '---------------------------------------------------------------------------------------------------
            ' LOG --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
            theVar = _vars.Add(Me, TheVarAddress)
            ' The EEPROM var takes the long-operation settings, as its reads return whole chunks
            ' of records.
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            '---------------------------------------------------------------------------------------------------
            '------------------------------------------------------------------------------------------------------------
            '                                ANALOGICHE IN DATALOGGER
            '------------------------------------------------------------------------------------------------------------

            varCfg.DataloggerSupported = True
            TheVarAddress.VarConfig = varCfg
            '------------------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura Temperatura sonda meteo 
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_TEMPERATURE
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            ' The meteo vars are marked LoggedMultiBlock, matching the multi-block helper that
            ' ReadDatalogger fills.
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            '----------------------------------------------------------------------------------------------
            Dim keyEepromMemoryThresholdToResetDevice As String = "RW/eepromMemoryThresholdToResetDevice"
            ' The reset threshold is read from settings under the temperature var's address with
            ' the default constant, then written back so the key is stored. Only the temperature
            ' var gets the settings value, and it is the var ReadDatalogger reads the threshold
            ' from.
            Dim ThresholdToResetDevice As Integer = DirectCast(_parent.Parent.Settings.GetVal(theVar.Address.FullFriendlyAddress, keyEepromMemoryThresholdToResetDevice, _DEF_DL_EEPROM_MEMORY_THRESHOLD), Integer)
            _parent.Parent.Settings.SetVal(theVar.Address.FullFriendlyAddress, keyEepromMemoryThresholdToResetDevice, ThresholdToResetDevice)

            Dim iDL As Vars.Datalogger.Datalogger = theVar.Datalogger
            ' Every logged var gets the default per-pass cap of 231.
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = ThresholdToResetDevice
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura Umidita' sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY.ToString
            ' The other logged vars get the default threshold, not the settings value.
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura DewPoint sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_DEWPOINT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_DEWPOINT
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura direzione vento
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura velocita' vento
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura pressione sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura pioggia prbaebatemo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
            theVar = _vars.Add(Me, TheVarAddress)
            theVar.ProtocolConfig.GetValuesFrom(longProt)
            varItd = CType(theVar, Vars.Internal.iVarToDriver)
            varItd.SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.LoggedMultiBlock)
            iDL = theVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------


        Else
            '--------------------------------
            '    CONFIGURAZIONE SIMULATA     |
            '--------------------------------

            varCfg.DataloggerSupported = False
            ' The simulated set mirrors the real one with SimVarAnalog objects added to _vars. All
            ' of them use the short-operation settings, and the threshold is kept under a settings
            ' key prefixed Simulate/.
            TheVarAddress.VarConfig = varCfg

            Dim SimVar As CALRAVEL.Simulate.Vars.SimVarAnalog

            '--------------------------
            ' Serial Number
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)

            '--------------------------
            ' Firmware Version
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)

            '--------------------------
            ' Start Date Time
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Trigger Time
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Rollover
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVER
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            ' As in the real set, the rollover var starts out published as False.
            SetVarValueByNetRequestEx(SimVar, False)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerRolloverCount 
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_ROLLOVERCOUNT
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerEepromLastAddr
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' DatalogerEeprom
            '---------------------------------------------------------------------------------------------------
            ' LOG --> REAL
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '---------------------------------------------------------------------------------------------------

            '------------------------------------------------------------------------------------------------------------
            '                                ANALOGICHE IN DATALOGGER
            '------------------------------------------------------------------------------------------------------------

            varCfg.DataloggerSupported = True
            TheVarAddress.VarConfig = varCfg
            '------------------------------------------------------------------------------------------------------------
            '--------------------------
            ' Lettura Temperatura sonda meteo 
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_TEMPERATURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_TEMPERATURE
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            '----------------------------------------------------------------------------------------------
            Dim keyEepromMemoryThresholdToResetDevice As String = "Simulate/RW/eepromMemoryThresholdToResetDevice"
            ' Same threshold handling as the real set, under the simulated key.
            Dim ThresholdToResetDevice As Integer = DirectCast(_parent.Parent.Settings.GetVal(SimVar.Address.FullFriendlyAddress, keyEepromMemoryThresholdToResetDevice, _DEF_DL_EEPROM_MEMORY_THRESHOLD), Integer)
            _parent.Parent.Settings.SetVal(SimVar.Address.FullFriendlyAddress, keyEepromMemoryThresholdToResetDevice, ThresholdToResetDevice)

            Dim iDL As Vars.Datalogger.Datalogger = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = ThresholdToResetDevice
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura Umidita' sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura DewPoint sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_DEWPOINT.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_DEWPOINT
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura direzione vento
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura velocita' vento
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_OW_WIND_SPEED
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura pressione sonda meteo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_CSDX_PRESSURE
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

            '--------------------------
            ' Lettura pioggia prbaebatemo
            '---------------------------------------------------------------------------------------------------
            '  CIRCOLARE ANALOGICA --> LOG
            '---------------------------------------------------------------------------------------------------
            TheVarAddress.ID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
            SimVar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            SimVar.ProtocolConfig.GetValuesFrom(shtProt)
            _vars.Add(SimVar)
            iDL = SimVar.Datalogger
            iDL.SamplesToDownloadByNetRequest = _DEF_DataloggerSamplesToDownloadByNetRequest
            iDL.EepromMemoryThresholdToResetDevice = _DEF_DL_EEPROM_MEMORY_THRESHOLD
            '---------------------------------------------------------------------------------------------------

        End If
    End Sub

    ''' <summary>
    ''' Sets the device type and model fields, then fixes the serial port at 9600 baud, 8 data bits,
    ''' no parity and one stop bit. InitBase is called only after that, so the base sees the port
    ''' settings already on the address.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As Vars.VarAddress)
        Me._deviceType = DEVICE_TYPE.UNIT
        Me._deviceModel = DEVICE_MODEL_SM1W.DM_METEODL.ToString
        Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_METEODL
        Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        ' di consueguenza al device model metto le impostazioni di comunicazione
        Dim theNetConfig As NetConfig = TheVarAddress.NetConfig

        Dim ComInfo2 As COMMSettings
        ComInfo2 = New COMMSettings(9600, 8, Parity.None, StopBits.One)
        ' The settings are stored on the port as their string form.
        theNetConfig.Port.Settings = ComInfo2.ToString

        TheVarAddress.NetConfig = theNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)


        ' The display name is set after InitBase and is built from the full friendly address.
        MyBase.Name = "Smart1 Wired Meteo Station " & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class
