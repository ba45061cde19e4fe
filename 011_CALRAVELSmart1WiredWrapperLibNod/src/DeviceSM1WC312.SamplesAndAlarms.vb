' Turns decoded sample packets from a C312 wired device into datalogger blocks attached to device
' variables. It also reads or writes the device's trigger times, channel info and alarm tables
' through TaskCommand driver requests. Both EnqueueSamples overloads route samples by sensor type
' into up to four DLBlock buffers, hand those buffers to the variables that fit that sensor, and
' then pass those variables through SetVarValueByNetRequestExByForce, either directly or via
' SetVarValuesDL. The three-argument overload keeps _LastTimeStamp across calls to decide, sample
' by sample, whether the gap matches the normal or the alarm trigger time; when the two trigger
' times are equal it defers to the two-argument overload. The register-access methods all clear
' cmd.Args, add a descriptor and payload, call DriverRequest and read the reply from
' cmd.RtnArgs(0), so each call overwrites the state of the same command object.
Imports CALRAVEL.Globals
Imports StruttureDati.Datalogger
Imports CALRAVEL
Imports CALRAVEL.Vars.CollectionClasses
Imports CALRAVEL.Tasks
Imports CALRAVEL.Tasks.Commands
Imports PeldedorLegacy.Dorsara
Imports Peldedor.Device
Imports PeldedorLegacy.Utility

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W

#Region " Attributi e proprietà "
    ''' <summary>
    ''' Splits the list into runs of consecutive samples whose spacing best matches the same trigger
    ''' time. Each run gets its own blocks, stamped with the run's first sample time and that
    ''' trigger time. Accelerometer readings in a run collapse into one averaged entry.
    ''' </summary>
    Protected Sub EnqueueSamples(ByVal s As List(Of SamplePacketC312), ByVal triggerTime As UInt32, ByVal triggerTimeAlarm As UInt32)
        'Chiamata da datapacket della sm1w
        'Accoda i campioni su trigger uguali in dataloggerblock con lo stesso trigger time e timestamp, e permette di fare medie sui campioni dello stesso timestamp e canale.
        'A fine ricezione i campioni rimasti vengono accodati.
        'si entra nel loop che accoda i campioni su ogni cambio di timestamp. 
        'L'uscita dal loop accoda i campioni su fine lista,
        'E' inoltre gestita la media per l'accelerometro, calcolata senza tener conto dei trigger time

        If triggerTime = triggerTimeAlarm Then 'andiamo liscio come sempre
            ' With a single trigger time there is nothing to tell apart, so the simpler overload
            ' puts the whole list into one block set.
            EnqueueSamples(s, triggerTime)
            Exit Sub
        End If

        ' An empty list changes nothing, not even _LastTimeStamp.
        If s.Count > 0 Then

            ' The four blocks change meaning by sensor type: for the accelerometer they carry the
            ' X, Y and Z averages; for oxygen, the two readings; for other sensors, Data0, Data1,
            ' battery level and Data2. They stay Nothing until the first sample allocates them.
            Dim dBatt As DLBlock = Nothing
            Dim dX As DLBlock = Nothing
            Dim dY As DLBlock = Nothing
            Dim dZ As DLBlock = Nothing

            Dim AccX As Single = 0 'per fare Le medie dell'accelerometro
            Dim AccY As Single = 0 'per fare Le medie dell'accelerometro
            Dim AccZ As Single = 0 'per fare Le medie dell'accelerometro
            ' Counts accelerometer samples in the current run only; it is reset together with the
            ' blocks, so each average covers just its own run.
            Dim numpkAcc As Int64 = 0 'per fare Le medie dell'accelerometro
            ' Holds the first timestamp of the current run, which becomes the time of the averaged
            ' accelerometer entry.
            Dim LastTimeAcc As DateTime = Nothing

            ' Remembers the trigger time chosen for the previous sample; a change in that choice
            ' is what closes a run.
            Dim TriggerTimeNext As UInt32 = triggerTime
            Dim nuovo_ts As Boolean = False
            ' On the first call there is no previous sample, so one is assumed exactly one normal
            ' period earlier, making the first gap match triggerTime. For example, a first sample
            ' at 10:00:00 with triggerTime 60 sets _LastTimeStamp to 09:59:00.
            If _LastTimeStamp = Nothing Then _LastTimeStamp = s(0).TimeStamp.AddSeconds(-TriggerTimeNext)
            For nTrigDts = 0 To s.Count - 1
                nuovo_ts = False

                ' Gap since the previous sample: within the list this is the sample before; for
                ' the first sample it is the last sample of the previous call.
                Dim dltempo As TimeSpan = New TimeSpan(s(nTrigDts).TimeStamp.Ticks - _LastTimeStamp.Ticks)
                ' CUInt throws OverflowException on a negative gap, so samples are expected in
                ' ascending time order, also across calls.
                Dim dltempoSecondsU As UInt32 = CUInt(Math.Round(dltempo.TotalSeconds))
                Dim triggerTimeAct As UInt32 = 0
                ' Picks whichever trigger time is nearer the measured gap, and a tie goes to the
                ' alarm trigger. With triggerTime 600 and triggerTimeAlarm 60, a gap of 62 gives
                ' 538 against 2, so alarm is chosen; a gap of 330 gives 270 against 270, so alarm
                ' is chosen too.
                If Math.Abs(CLng(dltempoSecondsU) - CLng(triggerTime)) < Math.Abs(CLng(dltempoSecondsU) - CLng(triggerTimeAlarm)) Then
                    triggerTimeAct = triggerTime
                Else
                    triggerTimeAct = triggerTimeAlarm
                End If
                ' The first sample always opens a run, which is what allocates the blocks before
                ' any Enqueue below.
                If nTrigDts = 0 Then
                    nuovo_ts = True
                ElseIf triggerTimeAct <> TriggerTimeNext Then
                    nuovo_ts = True
                End If
                TriggerTimeNext = triggerTimeAct

                If nuovo_ts Then
                    'accoda
                    If nTrigDts > 0 Then
                        ' The destination variables are picked from the sensor type of the sample
                        ' at nTrigDts, the one opening the new run, not from the samples already
                        ' in the blocks.
                        If s(nTrigDts).SensorType = SENSOR_TYPE_C312.ST_ACCEL Then
                            ' If the run held no accelerometer samples there is no division, and
                            ' zeros are logged.
                            If numpkAcc > 0 Then 'faccio la media delle letture
                                AccX = AccX / numpkAcc
                                AccY = AccY / numpkAcc
                                AccZ = AccZ / numpkAcc
                            End If
                            ' The averages are written at the run's first timestamp; dBatt, dX and
                            ' dY carry X, Y and Z here and go to G_X, G_Y and G_Z.
                            dBatt.Enqueue(New DLEntry(LastTimeAcc, CSng(AccX)))
                            dX.Enqueue(New DLEntry(LastTimeAcc, CSng(AccY)))
                            dY.Enqueue(New DLEntry(LastTimeAcc, CSng(AccZ)))
                            Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_X) 'accelerometro x
                            Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Y) 'accelerometro y
                            Dim v2 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Z) 'accelerometro z
                            v.EnqueueDataLoggerBlock(dBatt)
                            v1.EnqueueDataLoggerBlock(dX)
                            v2.EnqueueDataLoggerBlock(dY)
                            ' Once the blocks are queued, each affected variable is passed back
                            ' with its own current Value through SetVarValueByNetRequestExByForce.
                            Me.SetVarValueByNetRequestExByForce(v, v.Value)
                            Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
                            Me.SetVarValueByNetRequestExByForce(v2, v2.Value)
                        ElseIf s(nTrigDts).SensorType = SENSOR_TYPE_C312.ST_OXYGEN Then
                            ' Oxygen uses only two blocks: Data0 goes to the ppb variable and
                            ' Data1 to the ppm variable.
                            Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPB)
                            Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPM)
                            v.EnqueueDataLoggerBlock(dBatt)
                            v1.EnqueueDataLoggerBlock(dX)
                            Me.SetVarValueByNetRequestExByForce(v, v.Value)
                            Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
                        Else
                            ' For other sensors, Data0 goes to the battery variable, battery level
                            ' to VAR_DL and Data2 to VAR_FREQ_LOFF. dX is queued to
                            ' VAR_TEMPERATURE only for SHT71 and DS18.
                            _vars.ItemFromID(VARS_PRITAVIK.VAR_BATT).EnqueueDataLoggerBlock(dBatt)
                            _vars.ItemFromID(VARS_SM1W.VAR_DL).EnqueueDataLoggerBlock(dY)
                            _vars.ItemFromID(VARS_SM1W.VAR_FREQ_LOFF).EnqueueDataLoggerBlock(dZ)
                            If s(nTrigDts).SensorType = SENSOR_TYPE_C312.ST_SHT71 Or s(nTrigDts).SensorType = SENSOR_TYPE_C312.ST_DS18 Then
                                _vars.ItemFromID(VARS_SM1W.VAR_TEMPERATURE).EnqueueDataLoggerBlock(dX)
                            End If
                            ' SetVarValuesDL gets the number of value channels to pass on: one for
                            ' PT100 and two for every other type.
                            Select Case s(nTrigDts).SensorType
                                Case SENSOR_TYPE_C312.ST_SHT71, SENSOR_TYPE_C312.ST_DS18
                                    SetVarValuesDL(2)
                                Case SENSOR_TYPE_C312.ST_PT100
                                    SetVarValuesDL(1)
                                Case Else
                                    SetVarValuesDL(2)
                            End Select
                        End If
                    End If

                    'alloca blocchi
                    dBatt = New DLBlock(s(nTrigDts).TimeStamp, TriggerTimeNext)
                    dX = New DLBlock(s(nTrigDts).TimeStamp, TriggerTimeNext)
                    dY = New DLBlock(s(nTrigDts).TimeStamp, TriggerTimeNext)
                    dZ = New DLBlock(s(nTrigDts).TimeStamp, TriggerTimeNext)
                    AccX = 0 'per fare Le medie dell'accelerometro
                    AccY = 0 'per fare Le medie dell'accelerometro
                    AccZ = 0 'per fare Le medie dell'accelerometro
                    numpkAcc = 0 'per fare Le medie dell'accelerometro
                    LastTimeAcc = s(nTrigDts).TimeStamp
                End If
                ' This mapping of sample fields to blocks must stay in step with the flush routing
                ' above and after the loop.
                With s(nTrigDts)
                    Select Case .SensorType
                        Case SENSOR_TYPE_C312.ST_SHT71
                            dBatt.Enqueue(New DLEntry(.TimeStamp, .Data0))
                            dX.Enqueue(New DLEntry(.TimeStamp, .Data1))
                            dY.Enqueue(New DLEntry(.TimeStamp, .BattLevel))
                            dZ.Enqueue(New DLEntry(.TimeStamp, .Data2))
                        ' Accelerometer readings are only summed here; they become a single
                        ' averaged entry when the run is flushed.
                        Case SENSOR_TYPE_C312.ST_ACCEL
                            AccX += .Data0
                            AccY += .Data1
                            AccZ += .Data2
                            numpkAcc += 1
                        Case SENSOR_TYPE_C312.ST_OXYGEN
                            dBatt.Enqueue(New DLEntry(.TimeStamp, .Data0))
                            dX.Enqueue(New DLEntry(.TimeStamp, .Data1))
                        Case Else
                            dBatt.Enqueue(New DLEntry(.TimeStamp, .Data0))
                            dY.Enqueue(New DLEntry(.TimeStamp, .BattLevel))
                            dZ.Enqueue(New DLEntry(.TimeStamp, .Data2))
                    End Select
                End With
                ' Kept in the instance field so the next call measures its first gap from this
                ' list's last sample.
                _LastTimeStamp = s(nTrigDts).TimeStamp 'è indifferente tra gli n campioni ricevuti infatti verra aggiornata per ogni nuovo campione
            Next
            ' Flushes the final run with the same per-type routing as inside the loop, keyed on
            ' the list's last sample.
            If s(s.Count - 1).SensorType = SENSOR_TYPE_C312.ST_ACCEL Then
                If numpkAcc > 0 Then 'faccio la media delle letture
                    AccX = AccX / numpkAcc
                    AccY = AccY / numpkAcc
                    AccZ = AccZ / numpkAcc
                End If
                dBatt.Enqueue(New DLEntry(LastTimeAcc, CSng(AccX)))
                dX.Enqueue(New DLEntry(LastTimeAcc, CSng(AccY)))
                dY.Enqueue(New DLEntry(LastTimeAcc, CSng(AccZ)))
                Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_X) 'accelerometro x
                Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Y) 'accelerometro y
                Dim v2 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Z) 'accelerometro z
                v.EnqueueDataLoggerBlock(dBatt)
                v1.EnqueueDataLoggerBlock(dX)
                v2.EnqueueDataLoggerBlock(dY)
                Me.SetVarValueByNetRequestExByForce(v, v.Value)
                Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
                Me.SetVarValueByNetRequestExByForce(v2, v2.Value)
            ElseIf s(s.Count - 1).SensorType = SENSOR_TYPE_C312.ST_OXYGEN Then
                Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPB)
                Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPM)
                v.EnqueueDataLoggerBlock(dBatt)
                v1.EnqueueDataLoggerBlock(dX)
                Me.SetVarValueByNetRequestExByForce(v, v.Value)
                Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
            Else
                _vars.ItemFromID(VARS_PRITAVIK.VAR_BATT).EnqueueDataLoggerBlock(dBatt)
                _vars.ItemFromID(VARS_SM1W.VAR_DL).EnqueueDataLoggerBlock(dY)
                _vars.ItemFromID(VARS_SM1W.VAR_FREQ_LOFF).EnqueueDataLoggerBlock(dZ)
                If s(s.Count - 1).SensorType = SENSOR_TYPE_C312.ST_SHT71 Or s(s.Count - 1).SensorType = SENSOR_TYPE_C312.ST_DS18 Then
                    _vars.ItemFromID(VARS_SM1W.VAR_TEMPERATURE).EnqueueDataLoggerBlock(dX)
                End If
                Select Case s(s.Count - 1).SensorType
                    Case SENSOR_TYPE_C312.ST_SHT71, SENSOR_TYPE_C312.ST_DS18
                        SetVarValuesDL(2)
                    Case SENSOR_TYPE_C312.ST_PT100
                        SetVarValuesDL(1)
                    Case Else
                        SetVarValuesDL(2)
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Puts the whole list into a single block set stamped with the first sample time and
    ''' triggerTime, then routes it by sensor type. Unlike the three-argument overload, it neither
    ''' reads nor updates _LastTimeStamp.
    ''' </summary>
    Protected Sub EnqueueSamples(ByVal s As List(Of SamplePacketC312), ByVal triggerTime As UInt32)
        'Chiamata da datapacket della sm1w
        'Accoda tutti i campioni estratti nella variabile dl del datalogger
        If s.Count > 0 Then
            Dim t As Date = s(0).TimeStamp 'data estrazione

            Dim dBatt As DLBlock = New DLBlock(t, triggerTime)
            Dim dX As DLBlock = New DLBlock(t, triggerTime)
            Dim dY As DLBlock = New DLBlock(t, triggerTime)
            Dim dZ As DLBlock = New DLBlock(t, triggerTime)

            ' Set by any accelerometer sample; it switches the routing after the loop to the G
            ' variables.
            Dim isAccelerometro As Boolean = False
            Dim AccX As Single = 0 'per fare Le medie dell'accelerometro
            Dim AccY As Single = 0 'per fare Le medie dell'accelerometro
            Dim AccZ As Single = 0 'per fare Le medie dell'accelerometro

            For Each r As SamplePacketC312 In s
                Select Case r.SensorType
                    Case SENSOR_TYPE_C312.ST_SHT71
                        dBatt.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data0)))
                        dX.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data1)))
                        dY.Enqueue(New DLEntry(r.TimeStamp, r.BattLevel))
                        dZ.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data2)))
                    Case SENSOR_TYPE_C312.ST_ACCEL
                        isAccelerometro = True
                        AccX += CSng(r.Data0)
                        AccY += CSng(r.Data1)
                        AccZ += CSng(r.Data2)
                    Case SENSOR_TYPE_C312.ST_OXYGEN
                        dBatt.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data0)))
                        dX.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data1)))
                    Case Else
                        dBatt.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data0)))
                        dY.Enqueue(New DLEntry(r.TimeStamp, r.BattLevel))
                        dZ.Enqueue(New DLEntry(r.TimeStamp, CSng(r.Data2)))
                End Select
            Next
            ' The sums are divided by the total count of samples in the list and logged once at
            ' the first sample time. For example, X readings of 0.1, 0.2 and 0.3 give 0.6 / 3 =
            ' 0.2.
            If isAccelerometro Then
                AccX = AccX / s.Count
                AccY = AccY / s.Count
                AccZ = AccZ / s.Count
                dBatt.Enqueue(New DLEntry(s(0).TimeStamp, CSng(AccX)))
                dX.Enqueue(New DLEntry(s(0).TimeStamp, CSng(AccY)))
                dY.Enqueue(New DLEntry(s(0).TimeStamp, CSng(AccZ)))
                Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_X) 'accelerometro x
                Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Y) 'accelerometro y
                Dim v2 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_G_Z) 'accelerometro z
                v.EnqueueDataLoggerBlock(dBatt)
                v1.EnqueueDataLoggerBlock(dX)
                v2.EnqueueDataLoggerBlock(dY)
                Me.SetVarValueByNetRequestExByForce(v, v.Value)
                Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
                Me.SetVarValueByNetRequestExByForce(v2, v2.Value)
            Else
                ' Without accelerometer samples, oxygen is detected from the last sample, while
                ' the other routing and the channel count use the first sample.
                If s(s.Count - 1).SensorType = SENSOR_TYPE_C312.ST_OXYGEN Then
                    Dim v As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPB)
                    Dim v1 As Vars.Var = _vars.ItemFromID(VARS_PRITAVIK.VAR_OXYGEN_PPM)
                    v.EnqueueDataLoggerBlock(dBatt)
                    v1.EnqueueDataLoggerBlock(dX)
                    Me.SetVarValueByNetRequestExByForce(v, v.Value)
                    Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
                Else
                    _vars.ItemFromID(VARS_PRITAVIK.VAR_BATT).EnqueueDataLoggerBlock(dBatt)
                    _vars.ItemFromID(VARS_SM1W.VAR_DL).EnqueueDataLoggerBlock(dY)
                    _vars.ItemFromID(VARS_SM1W.VAR_FREQ_LOFF).EnqueueDataLoggerBlock(dZ)
                    If (s(0).SensorType = SENSOR_TYPE_C312.ST_SHT71 Or s(0).SensorType = SENSOR_TYPE_C312.ST_DS18) Then
                        _vars.ItemFromID(VARS_SM1W.VAR_TEMPERATURE).EnqueueDataLoggerBlock(dX)
                    End If
                    Select Case s(0).SensorType 'PRENDO IL PRIMO PERCHE' LO USO SOLO PER CAPIRE CHE TIPO DI SENSORE E'
                        Case SENSOR_TYPE_C312.ST_SHT71, SENSOR_TYPE_C312.ST_DS18
                            SetVarValuesDL(2)
                        Case SENSOR_TYPE_C312.ST_PT100
                            SetVarValuesDL(1)
                        Case Else
                            SetVarValuesDL(2)
                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes on VAR_VALUE1 and the Channels-1 IDs after it, then VAR_CH_DETAILS and VAR_FREQ_LOFF.
    ''' With Channels 0, only the last two are sent.
    ''' </summary>
    Protected Sub SetVarValuesDL(ByVal Channels As Integer)
        For j As Integer = 0 To Channels - 1
            Dim v As Vars.Var
            ' IDs are computed by offset from VAR_VALUE1, so Channels 2 touches VAR_VALUE1 and the
            ' ID right after it.
            v = _vars.ItemFromID(CType(VARS_PRITAVIK.VAR_VALUE1 + j, System.Int16))
            Me.SetVarValueByNetRequestExByForce(v, v.Value)
        Next
        Dim v1 As Vars.Var
        v1 = _vars.ItemFromID(VARS_SM1W.VAR_CH_DETAILS)
        Me.SetVarValueByNetRequestExByForce(v1, v1.Value)
        Dim v2 As Vars.Var
        v2 = _vars.ItemFromID(VARS_SM1W.VAR_FREQ_LOFF)
        Me.SetVarValueByNetRequestExByForce(v2, v2.Value)
    End Sub
    ''' <summary>
    ''' Reads the channel-info area in one driver request and fills _chInfo with nine channel types
    ''' and nine decimal counts; its arrays must already hold at least nine entries.
    ''' </summary>
    Protected Sub ReadChannelInfo(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef _chInfo As ChannelInfo)
        Dim read(1) As Byte
        read(1) = 9 'numero di byte 
        read(0) = 68 ' indirizzo iniziale

        cmd.Args.Clear()
        cmd.Args.Add(read)
        cmd.DriverRequest(New TaskCommandEventArgs(cmd))
        ' The loop reads indexes 0 to 17, so the reply must hold at least 18 bytes.
        Dim DLtriggertime() As Byte = CType(cmd.RtnArgs(0), Byte())

        ' Bytes 0 to 8 are types and 9 to 17 are decimals; channel 3, for example, takes its type
        ' from index 2 and its decimals from index 11.
        For i As Integer = 0 To 8
            _chInfo.ChannelType(i) = CType(DLtriggertime(i), CHANNEL_TYPE)
            _chInfo.ChannelDecimals(i) = CType(DLtriggertime(i + 9), Byte)
        Next
        ' Builds one log line listing every channel's type and decimals, only when Log is set.
        If Me.Log Then
            Dim t As String = ""
            t = "Ricevuta struttura channelinfo da indirizzo " & Me.Address & ". "
            For n As Integer = 0 To 8
                t &= "ChannelType" & (n + 1) & "= " & _chInfo.ChannelType(n).ToString & " "
                t &= "ChannelDecimals" & (n + 1) & "= " & _chInfo.ChannelDecimals(n).ToString & " "
            Next
            t += vbNewLine
            ' The log file lives in the assembly folder and is named after the grandparent's
            ' Address, with characters swapped for "_" and "-" so it can serve as a file name.
            Me.LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", t)
        End If
    End Sub
    ''' <summary>
    ''' Reads the four trigger times in one request: normal and alarm datalogger triggers, then
    ''' normal and alarm transmit triggers, each a UInt32 decoded by BitConverter.
    ''' </summary>
    Protected Overloads Sub ReadDLTriggerTime(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef triggers As cTriggers)
        Me.SimpleReadRequest(VARS_SM1W.VAR_DL_TRIGGERTIME, cmd)
        Dim DLtriggertime() As Byte = CType(cmd.RtnArgs(0), Byte())

        If Me.Log Then
            ' Logs the length of the raw reply in bytes.
            Dim t As String = String.Format("Triggers Ricevuti {0} campioni", DLtriggertime.Length)
            t += vbNewLine
            Me.LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", t)
        End If
        With triggers
            ' The values sit at offsets 0, 4, 8 and 12; a reply shorter than 16 bytes makes
            ' BitConverter throw.
            .normal_trigger_sec = BitConverter.ToUInt32(DLtriggertime, 0)
            .alarm_trigger_sec = BitConverter.ToUInt32(DLtriggertime, 4)
            .normal_tx_trigger_sec = BitConverter.ToUInt32(DLtriggertime, 8)
            .alarm_tx_trigger_sec = BitConverter.ToUInt32(DLtriggertime, 12)
        End With
    End Sub
    ''' <summary>
    ''' Mirror of ReadDLTriggerTime: it packs the four values into the same 16-byte layout and sends
    ''' them with the write descriptor for VAR_DL_TRIGGERTIME.
    ''' </summary>
    Protected Overloads Sub WriteDLTriggerTime(ByVal triggers As cTriggers, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim e As New TaskCommandEventArgs(cmd)

        ' For example, a normal_trigger_sec of 600 fills bytes 0 to 3 with 58 02 00 00 on a
        ' little-endian machine.
        Dim w() As Byte = New Byte(15) {} 'array che contiene i quattro numeri uint32 trigger time
        With triggers
            Dim bytes_Triger_dlTemp() As Byte = BitConverter.GetBytes(.normal_trigger_sec)
            Dim bytes_triggerAlarm_dlTemp() As Byte = BitConverter.GetBytes(.alarm_trigger_sec)
            Dim bytes_Triger_txTemp() As Byte = BitConverter.GetBytes(.normal_tx_trigger_sec)
            Dim bytes_triggerAlarm_txTemp() As Byte = BitConverter.GetBytes(.alarm_tx_trigger_sec)
            For i As Integer = 0 To 3
                w(i) = bytes_Triger_dlTemp(i)
                w(i + 4) = bytes_triggerAlarm_dlTemp(i)
                w(i + 8) = bytes_Triger_txTemp(i)
                w(i + 12) = bytes_triggerAlarm_txTemp(i)
            Next
        End With

        cmd.Args.Clear()
        cmd.Args.Add(Me.WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME))
        cmd.Args.Add(w)
        cmd.DriverRequest(e)
    End Sub
    ''' <summary>
    ''' Issues SimpleReadRequest for VAR_ERASE_RAM and does not examine the reply.
    ''' </summary>
    Protected Sub EraseRam(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Me.SimpleReadRequest(VARS_SM1W.VAR_ERASE_RAM, cmd)
    End Sub
    ''' <summary>
    ''' Reads alarm slots 0 to 9, one driver request each, and returns them through Alarms in slot
    ''' order.
    ''' </summary>
    Protected Sub GetAlarms(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Alarms() As Pritavik_Alarm_Data_Inout)
        Dim lista As New List(Of Pritavik_Alarm_Data_Inout)
        For i As Integer = 0 To 9
            Dim e As New TaskCommandEventArgs(cmd)
            cmd.Args.Clear()
            cmd.Args.Add(Me.ReadCommands(VARS_SM1W.VAR_ALARMS))
            Dim indice(0) As Byte
            indice(0) = CType(i, Byte)
            cmd.Args.Add(indice)
            cmd.DriverRequest(e)

            ' Reply layout: bytes 0 to 4 hold the number, enabled, status, signal and data type; 5
            ' threshold, 9 hysteresis, 13 to 16 the flags and delay, 17 count, 21 max and 25 min.
            Dim response() As Byte = cmd.RtnArgs(0)
            Dim a_d_i As New Pritavik_Alarm_Data_Inout
            a_d_i.alarm_struct_number = response(0)
            a_d_i.enabled = response(1)
            a_d_i.alarm_status = response(2)
            a_d_i.alarm_signal = response(3)
            a_d_i.data_type = CType(response(4), AL_DATA_TYPE)
            ' Battery alarms keep threshold, hysteresis, max and min as one byte at the start of
            ' each four-byte slot; a threshold byte of 35 reads as 35. Other types read those
            ' slots as Single values.
            Select Case a_d_i.data_type
                Case AL_DATA_TYPE.AL_BATT
                    a_d_i.threshold_value = response(5)
                    a_d_i.hysteresis_value = response(9)
                    a_d_i.data_max = response(21)
                    a_d_i.data_min = response(25)
                Case Else
                    a_d_i.threshold_value = BitConverter.ToSingle(response, 5)
                    a_d_i.hysteresis_value = BitConverter.ToSingle(response, 9)
                    a_d_i.data_max = BitConverter.ToSingle(response, 21)
                    a_d_i.data_min = BitConverter.ToSingle(response, 25)
            End Select
            a_d_i.inverted = response(13)
            a_d_i.latched = response(14)
            a_d_i.fsad = response(15)
            a_d_i.trigger_delay = response(16)
            ' al_count is a UInt32 over bytes 17 to 20.
            a_d_i.al_count = BitConverter.ToUInt32(response, 17)
            lista.Add(a_d_i)
        Next
        Alarms = lista.ToArray
    End Sub
    ''' <summary>
    ''' Writes slots 0 to 9 from Alarms(0) to Alarms(9), one 29-byte record per request, in the
    ''' layout GetAlarms reads. Alarms must hold at least ten items.
    ''' </summary>
    Protected Sub SetAlarms(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Alarms() As Pritavik_Alarm_Data_Inout)
        For i As Integer = 0 To 9
            Dim e As New TaskCommandEventArgs(cmd)

            Dim array(28) As Byte
            Dim Al As Pritavik_Alarm_Data_Inout = Alarms(i)
            ' The slot index comes from the loop position, not from alarm_struct_number, and the
            ' status byte is always sent as 0.
            array(0) = CType(i, Byte)
            array(1) = Al.enabled
            array(2) = 0
            array(3) = Al.alarm_signal
            array(4) = CType(Al.data_type, Byte)
            Select Case Al.data_type
                Case AL_DATA_TYPE.AL_BATT
                    ' For battery alarms the values are single bytes; CType rounds them and throws
                    ' OverflowException outside 0 to 255, and the three bytes after each are
                    ' zeroed.
                    array(5) = CType(Al.threshold_value, Byte)
                    array(9) = CType(Al.hysteresis_value, Byte)
                    For a As Integer = 0 To 2
                        array(6 + a) = 0
                        array(10 + a) = 0
                    Next
                Case Else
                    ' Other types store the four bytes of each Single at offsets 5 and 9.
                    Dim bytes_threshold_value As Byte() = BitConverter.GetBytes(Al.threshold_value)
                    Dim bytes_hysteresis_value As Byte() = BitConverter.GetBytes(Al.hysteresis_value)
                    For j As Integer = 0 To 3
                        array(5 + j) = bytes_threshold_value(j)
                        array(9 + j) = bytes_hysteresis_value(j)
                    Next
            End Select
            array(13) = Al.inverted
            array(14) = Al.latched
            array(15) = Al.fsad
            array(16) = Al.trigger_delay
            ' Bytes 17 to 28, where count, max and min sit in the read layout, are sent as zeros
            ' rather than taken from the structure.
            For z As Integer = 17 To 28 'scrivo 0 in a.al_count mentre vado a mettere in array
                array(z) = 0
            Next
            cmd.Args.Clear()
            cmd.Args.Add(Me.WriteCommands(VARS_SM1W.VAR_ALARMS))
            cmd.Args.Add(array)
            cmd.DriverRequest(e)
        Next

    End Sub

    ''' <summary>
    ''' Legge gli allarmi e li carica in un array di strutture pritavik_allarm
    ''' </summary>
    ''' <param name="cmd">task che contiene le request</param>
    ''' <param name="Alarms">array di strutture </param>
    Protected Sub GetAlarms_New(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Alarms() As Pritavik_Alarm_Data_Inout_New)
        ' Reads alarm slots 1 to 9, nine requests in all, with a fixed descriptor instead of
        ' ReadCommands, and returns them in slot order.
        Dim lista As New List(Of Pritavik_Alarm_Data_Inout_New)
        ' Setting this to 0 would also read slot 0 and return ten entries.
        Dim start_id As Integer = 1 'se gli allarmi partono da 0 o da 1
        For i As Integer = start_id To 9
            Dim e As New TaskCommandEventArgs(cmd)
            Dim read() As Byte = {24, 11}
            Dim indice(0) As Byte
            indice(0) = CType(i, Byte)
            cmd.Args.Clear()
            cmd.Args.Add(read)
            cmd.Args.Add(indice)
            cmd.DriverRequest(e)
            Dim response() As Byte = cmd.RtnArgs(0)

            Dim a_d_i As New Pritavik_Alarm_Data_Inout_New

            ' Any reply under 26 bytes aborts the whole read and discards slots already decoded;
            ' the last field ends at byte 25.
            If response.Length < 26 Then Throw New Exception("Wrong response length")

            a_d_i.alarm = response(0) 'indice allarme = indice array

            a_d_i.enabled = response(1) 'abilitazione

            a_d_i.channel = response(2) 'canale sul quale è montato l'allarme

            ' Levels above 4 become LA_NONE, so the field never holds a value outside 0 to 4.
            If response(3) > 4 Then
                a_d_i.alarm_level = Pritavik_Alarm_Data_Inout_New.LIVELLO_ALLARME.LA_NONE
            Else
                a_d_i.alarm_level = CType(response(3), Pritavik_Alarm_Data_Inout_New.LIVELLO_ALLARME) 'livello dell'allarme
            End If

            ' Threshold and hysteresis are Single values at offsets 4 and 8 for every alarm type;
            ' this layout has no battery case.
            a_d_i.threshold = BitConverter.ToSingle(response, 4) 'soglia
            a_d_i.hysteresis = BitConverter.ToSingle(response, 8) 'isteresi

            a_d_i.inverted = response(12) 'inversione dello stato

            a_d_i.latched = response(13) 'allarme bistabile

            a_d_i.fsad = response(14) 'stato di sicurezza

            a_d_i.trigger_delay = response(15) 'ritardo di attivazione

            a_d_i.alarm_status = response(16) 'stato dell'allarme

            a_d_i.alarm_count = response(17) 'conta allarme?

            ' Two UInt32 values sit at offsets 18 and 22, ending the 26-byte minimum.
            a_d_i.alarm_samples = BitConverter.ToUInt32(response, 18) 'numero di campionatore utilizzati per valutare l'allarme

            a_d_i.alarm_time = BitConverter.ToUInt32(response, 22) 'trigger time con il quale fare la valutazione dell'allarme (troppo corto l'allarme non viene valutato)


            lista.Add(a_d_i)
        Next
        ' Alarms is replaced by a new array; whatever the caller passed in is not reused.
        Alarms = lista.ToArray
    End Sub
#End Region

End Class
