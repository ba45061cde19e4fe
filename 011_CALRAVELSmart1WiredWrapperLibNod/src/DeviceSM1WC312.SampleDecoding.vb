' Turns raw byte payloads read from the C312 device into sample objects, then queues the values on
' the device's variables for sending to the web. The decode functions share one header: six bytes
' of timestamp (year offset from 2000, month, day, hour, minute, second), then optional status
' bytes, then packed values. The Enqueue overloads take the decoded DLEntry lists and choose the
' acquisition interval between the normal and alarm trigger times, using the shared
' _LastTimeStamp. They then hand one-entry datalogger blocks to variables looked up by ID.
' ServerWrongMessage counts parser errors per command and sets Ack once a counter reaches three.
Imports CALRAVEL.Vars

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W

    ''' <summary>
    ''' Counts parser errors for the replies this device cares about, and sets Ack to True when a
    ''' counter reaches three. Ack is only ever set to True here, so otherwise the caller's value
    ''' comes back unchanged.
    ''' </summary>
    Protected Shadows Sub ServerWrongMessage(Address As Byte, Command() As Byte, WrongMessageType As CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE, ByRef Ack As Boolean, Annidato As Boolean)
        Try
            ' A NoAnswer on address 0 is counted before the address filter below, so it is
            ' recorded for every device instance that receives it.
            If Address = 0 And WrongMessageType = CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE.NoAnswer Then
                CountErrorNoDati += 1
                Exit Sub
            End If
            If Address <> CByte(Me.Address) Then Exit Sub
            ' VB's And does not short-circuit, so Command(1) is always read. A Command shorter
            ' than two bytes throws, the empty Catch absorbs it, and Ack stays unchanged.
            If Command(0) = CByte(C312xFunctions.fDati) And Command(1) = 0 Then
                ' Risposta dat acquisiti
                If WrongMessageType = CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE.ParserError Then
                    ' Only the limit of three resets this counter in this method. fDati and
                    ' fDatiDebug share it, so two errors on one plus one on the other also reach
                    ' three.
                    CountErrorDati += 1
                    If CountErrorDati >= 3 Then
                        Ack = True
                        CountErrorDati = 0
                    End If
                End If
            ElseIf Command(0) = CByte(C312xFunctions.fDatiDebug) And Command(1) = 0 Then
                ' Risposta dat acquisiti
                If WrongMessageType = CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE.ParserError Then
                    CountErrorDati += 1
                    If CountErrorDati >= 3 Then
                        Ack = True
                        CountErrorDati = 0
                    End If
                End If
            ElseIf Command(0) = CByte(C312xFunctions.fSetTriggers) And Command(1) = 10 Then
                ' Setup trigger modalità debug
                If WrongMessageType = CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE.ParserError Then
                    ' Only the fSetTriggers request whose second byte is 10 is counted here. Other
                    ' trigger sub-commands fall through without effect.
                    CountErrorTriggers += 1
                    If CountErrorTriggers >= 3 Then
                        Ack = True
                        CountErrorTriggers = 0
                    End If
                End If
            ElseIf Command(0) = 0 And Command(1) = 3 Then
                If WrongMessageType = CALRAVEL.Nodes.Drivers.Driver.WRONG_MESSAGE_TYPE.ParserError Then
                    CountErrorLife += 1
                    If CountErrorLife >= 3 Then
                        Ack = True
                        CountErrorLife = 0
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

#Region "Decodifica campioni scaricati"

    ''' <summary>
    ''' Same as the two-argument form with the timestamp always decoded.
    ''' </summary>
    Protected Function DecodeSamples(b() As Byte) As List(Of SamplePacketC312)
        Return DecodeSamples(b, True)
    End Function
    ''' <summary>
    ''' Splits b into fixed records of SAMPLE_SIZE bytes. Each record holds a timestamp in bytes
    ''' 0–5, the sensor type in 6, battery in 7, data from 8, Data3 in 18 and Error in 19.
    ''' </summary>
    Protected Function DecodeSamples(b() As Byte, DecodeDate As Boolean) As List(Of SamplePacketC312)
        Dim lst As New List(Of SamplePacketC312)
        ' Integer division drops any trailing bytes that do not fill a whole record.
        Dim n_samples As Integer = b.Length \ SAMPLE_SIZE
        If n_samples <= 0 Then Return lst
        For i = 0 To n_samples - 1
            Try
                Dim s As New SamplePacketC312
                ' An impossible date, such as month 0, throws, and the Catch skips the whole
                ' record, so the list can be shorter than n_samples.
                If DecodeDate Then s.TimeStamp = New Date(2000 + b(0 + i * SAMPLE_SIZE), b(1 + i * SAMPLE_SIZE), b(2 + i * SAMPLE_SIZE), b(3 + i * SAMPLE_SIZE), b(4 + i * SAMPLE_SIZE), b(5 + i * SAMPLE_SIZE))
                ' CType does not check the byte against the enum, so an unknown type code is
                ' simply decoded by the non-accelerometer branch.
                Dim st As SENSOR_TYPE_C312 = CType(b(6 + i * SAMPLE_SIZE), SENSOR_TYPE_C312)
                s.SensorType = st
                s.BattLevel = b(7 + i * SAMPLE_SIZE)
                If s.SensorType = SENSOR_TYPE_C312.ST_ACCEL Then
                    ' The accelerometer gives three signed 16-bit axes, read in the host's byte
                    ' order by BitConverter.
                    s.Data0 = BitConverter.ToInt16(b, 8 + i * SAMPLE_SIZE)
                    s.Data1 = BitConverter.ToInt16(b, 10 + i * SAMPLE_SIZE)
                    s.Data2 = BitConverter.ToInt16(b, 12 + i * SAMPLE_SIZE)
                Else
                    s.Data0 = BitConverter.ToSingle(b, 8 + i * SAMPLE_SIZE)
                    s.Data1 = BitConverter.ToSingle(b, 12 + i * SAMPLE_SIZE)
                    ' Assembled explicitly as little-endian. For example, byte 16 = 0x10 and byte
                    ' 17 = 0x27 give 16 + 39×256 = 10000, which the next line scales to about
                    ' 1526.
                    s.Data2 = (b(16 + i * SAMPLE_SIZE) + b(17 + i * SAMPLE_SIZE) * 256)
                    s.Data2 = s.Data2 * 0.1526 ' calcolo da moltiplicare per una costante per il valore calcolato v.TOTEXP.v.(8000000/2^19)
                End If
                s.Data3 = b(18 + i * SAMPLE_SIZE)
                s.Error = b(19 + i * SAMPLE_SIZE)
                lst.Add(s)
            Catch ex As Exception

            End Try
        Next
        Return lst
    End Function

    Protected Function DecodeSamples203(b() As Byte, ByRef ts As Date, ByRef battery_level As Byte, ByRef radio_signal As Byte) As List(Of StruttureDati.Datalogger.DLEntry)
        Return DecodeSamples203(b, True, ts, battery_level, radio_signal)
    End Function
    ''' <summary>
    ''' Layout: timestamp in bytes 0–5, battery in 6, radio signal in 7, then 4-byte Singles. For
    ''' example, a 20-byte buffer gives (20−8)\4 = 3 values at offsets 8, 12 and 16.
    ''' </summary>
    Protected Function DecodeSamples203(b() As Byte, DecodeDate As Boolean, ByRef ts As Date, ByRef battery_level As Byte, ByRef radio_signal As Byte) As List(Of StruttureDati.Datalogger.DLEntry)
        Dim lst As New List(Of StruttureDati.Datalogger.DLEntry)
        Dim n_samples As Integer = (b.Length - 8) \ 4
        ' Buffers under 12 bytes return an empty list before ts, battery_level and radio_signal
        ' are written, so those ByRef arguments keep the caller's values.
        If n_samples <= 0 Then Return lst
        ' With DecodeDate False, ts is left untouched and every entry carries Date's default
        ' value.
        Dim time_stamp As Date = Nothing
        If DecodeDate Then
            ' This line is outside any Try, so an invalid header date throws to the caller instead
            ' of skipping a sample.
            time_stamp = New Date(2000 + b(0), b(1), b(2), b(3), b(4), b(5))
            ts = time_stamp
        End If
        battery_level = b(6)
        radio_signal = b(7)
        For i = 0 To n_samples - 1
            Try
                Dim val As Single = BitConverter.ToSingle(b, 8 + 4 * i)
                ' Every entry gets the same header timestamp; only their order in the list tells
                ' the values apart.
                Dim s As New StruttureDati.Datalogger.DLEntry(time_stamp, val)
                lst.Add(s)
            Catch ex As Exception

            End Try
        Next
        Return lst
    End Function

    Protected Function DecodeSamples209(b() As Byte, ByRef ts As Date) As List(Of StruttureDati.Datalogger.DLEntry)
        Return DecodeSamples209(b, True, ts)
    End Function
    ''' <summary>
    ''' Layout: timestamp in bytes 0–5, then 2-byte values with no battery or radio bytes. For
    ''' example, 12 bytes give (12−6)\2 = 3 values at offsets 6, 8 and 10.
    ''' </summary>
    Protected Function DecodeSamples209(b() As Byte, DecodeDate As Boolean, ByRef ts As Date) As List(Of StruttureDati.Datalogger.DLEntry)
        Dim lst As New List(Of StruttureDati.Datalogger.DLEntry)
        Dim n_samples As Integer = (b.Length - 6) \ 2
        If n_samples <= 0 Then Return lst
        Dim time_stamp As Date = Nothing
        If DecodeDate Then
            time_stamp = New Date(2000 + b(0), b(1), b(2), b(3), b(4), b(5))
            ts = time_stamp
        End If
        For i = 0 To n_samples - 1
            Try
                ' The index i is passed along with the offset, so DecodeInt16ToSingle can treat
                ' each position differently.
                Dim val As Single = DecodeInt16ToSingle(b, 6 + 2 * i, i)
                Dim s As New StruttureDati.Datalogger.DLEntry(time_stamp, val)
                lst.Add(s)
            Catch ex As Exception

            End Try
        Next
        Return lst
    End Function

    ''' <summary>
    ''' Decodes one packet: timestamp in bytes 0–5, Canale in 6, NumCanali in 7, then 4-byte Singles
    ''' into Data.
    ''' </summary>
    Protected Function DecodeSample_03(b() As Byte) As SamplePacketC312_03
        Dim t As New SamplePacketC312_03
        Dim n_samples As Integer = (b.Length - 8) \ 4
        ' Under 12 bytes the packet returns with no header fields set and Data not allocated by
        ' this method.
        If n_samples <= 0 Then Return t
        Dim time_stamp As Date = Nothing
        Try
            ' Unlike DecodeSamples203, a bad date is caught here and TimeStamp stays at Date's
            ' default.
            time_stamp = New Date(2000 + b(0), b(1), b(2), b(3), b(4), b(5))
        Catch ex As Exception

        End Try
        t.TimeStamp = time_stamp
        t.Canale = b(6)
        t.NumCanali = b(7)
        ' Data is sized to exactly n_samples. A value that fails to convert keeps the array's
        ' default 0 at its index.
        ReDim t.Data(n_samples - 1)
        For i = 0 To n_samples - 1
            Try
                Dim val As Single = BitConverter.ToSingle(b, 8 + 4 * i)
                t.Data(i) = val
            Catch ex As Exception

            End Try
        Next
        Return t
    End Function

    ''' <summary>
    ''' Same header as DecodeSample_03, but values are 2 bytes each. For example, 14 bytes give
    ''' (14−8)\2 = 3 values at offsets 8, 10 and 12.
    ''' </summary>
    Protected Function DecodeSample_10(b() As Byte) As SamplePacketC312_03
        Dim t As New SamplePacketC312_03
        Dim n_samples As Integer = (b.Length - 8) \ 2
        If n_samples <= 0 Then Return t
        Dim time_stamp As Date = Nothing
        Try
            time_stamp = New Date(2000 + b(0), b(1), b(2), b(3), b(4), b(5))
        Catch ex As Exception

        End Try
        t.TimeStamp = time_stamp
        t.Canale = b(6)
        t.NumCanali = b(7)
        ReDim t.Data(n_samples - 1)
        For i = 0 To n_samples - 1
            Try
                Dim val As Single = DecodeInt16ToSingle(b, 8 + 2 * i, i)
                t.Data(i) = val
            Catch ex As Exception

            End Try
        Next
        Return t
    End Function

#End Region

#Region "Accodamento campioni su variabili (per invio su web)"

    ''' <summary>
    ''' Picks which of the two trigger periods matches the real spacing of this download, then
    ''' enqueues with it.
    ''' </summary>
    Protected Sub EnqueueSamples203(s As List(Of StruttureDati.Datalogger.DLEntry), time_stamp As Date, battery_level As Byte, radio_signal As Byte, triggerTime As UInt32, triggerTimeAlarm As UInt32)
        Try
            ' With equal periods there is nothing to choose, and _LastTimeStamp is not touched.
            If triggerTime = triggerTimeAlarm Then
                EnqueueSamples203(s, time_stamp, battery_level, radio_signal, triggerTime)
                Exit Sub
            End If
            Dim triggerTimeEffettivo As UInt32 = triggerTime
            ' On the first call, _LastTimeStamp is seeded one normal period before the first
            ' sample. The measured gap then equals triggerTime exactly, so the normal period wins.
            ' This method only seeds the field; it never advances it.
            If _LastTimeStamp = Nothing Then
                If s.Count > 0 Then
                    _LastTimeStamp = s(0).Time.AddSeconds(-triggerTimeEffettivo)
                Else
                    _LastTimeStamp = time_stamp.AddSeconds(-triggerTimeEffettivo)
                End If
            End If

            Dim ts As TimeSpan
            If s.Count > 0 Then
                ts = s(0).Time - _LastTimeStamp
            Else
                ts = time_stamp - _LastTimeStamp
            End If

            ' The Double is rounded to whole seconds. A negative gap cannot fit a UInt32, throws,
            ' and ends in the Catch below with nothing enqueued.
            Dim triggerTimeTS As UInt32 = ts.TotalSeconds
            Dim TriggerTimeEffettivoConfronto As UInt32 = 0

            ' Strict less-than sends ties to the alarm period. For example, with a 70 s gap,
            ' normal 600 and alarm 60, the distances are 530 and 10, so 60 is used.
            If Math.Abs(CType(triggerTimeTS, Int64) - CType(triggerTime, Int64)) < Math.Abs(CType(triggerTimeTS, Int64) - CType(triggerTimeAlarm, Int64)) Then
                TriggerTimeEffettivoConfronto = triggerTime
            Else
                TriggerTimeEffettivoConfronto = triggerTimeAlarm
            End If

            'Il tempo di Acquisizione è quello che ha il Time()s più vicino in campioni scaricati al trigger time Normale piuttosto che a quello alarm

            triggerTimeEffettivo = TriggerTimeEffettivoConfronto
            EnqueueSamples203(s, time_stamp, battery_level, radio_signal, triggerTimeEffettivo)
        Catch ex As Exception
            ' The log file is named after the grandparent's address, with "à" and ":" replaced so
            ' it forms a valid file name.
            If Log() Then
                Dim str As String = "Eccezione EnqueueSamples203 (1): " & ex.Message & "; " & ex.StackTrace
                str &= vbNewLine
                LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Entries are mapped to variables by position: entry 0 goes to T0 and entry i to ADV1+(i−1).
    ''' Battery and radio values are then queued on their own variables.
    ''' </summary>
    Protected Sub EnqueueSamples203(s As List(Of StruttureDati.Datalogger.DLEntry), time_stamp As Date, battery_level As Byte, radio_signal As Byte, triggerTime As UInt32)
        Try
            If s.Count > 0 Then
                Dim Time0 As Date = s(0).Time
                For i = 0 To s.Count - 1
                    Dim se As StruttureDati.Datalogger.DLEntry = s(i)
                    ' Every block starts at the first entry's time, so all variables from one
                    ' download share a common block start.
                    Dim b As New StruttureDati.Datalogger.DLBlock(Time0, triggerTime)
                    b.Enqueue(New StruttureDati.Datalogger.DLEntry(se.Time, se.Value))
                    If i = 0 Then
                        Dim v1 As Var = _vars.ItemFromID(CALRAVEL.Vars.ID.T0)
                        CType(v1, Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(b)
                        ' Re-sets the variable to its current value right after the block is
                        ' queued, through the forced network-request path.
                        SetVarValueByNetRequestExByForce(v1, v1.Value)
                    Else
                        Dim v As Var = _vars.ItemFromID(CALRAVEL.Vars.ID.ADV1 + (i - 1))
                        CType(v, Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(b)
                        SetVarValueByNetRequestExByForce(v, v.Value)
                    End If
                Next
            End If
            ' Battery and radio blocks are queued even when s is empty, dated with the header
            ' time_stamp.
            Dim bat_block As New StruttureDati.Datalogger.DLBlock(time_stamp, triggerTime)
            bat_block.Enqueue(New StruttureDati.Datalogger.DLEntry(time_stamp, battery_level))
            Dim v1b As Var = _vars.ItemFromID(CALRAVEL.Vars.ID.BATTERY_LEVEL)
            CType(v1b, Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(bat_block)
            SetVarValueByNetRequestExByForce(v1b, v1b.Value)

            Dim radio_block As New StruttureDati.Datalogger.DLBlock(time_stamp, triggerTime)
            radio_block.Enqueue(New StruttureDati.Datalogger.DLEntry(time_stamp, radio_signal))
            Dim v1c As Var = _vars.ItemFromID(CALRAVEL.Vars.ID.RADIO_SIGNAL)
            CType(v1c, Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(radio_block)
            SetVarValueByNetRequestExByForce(v1c, v1c.Value)

            ' Reached only if every enqueue succeeded. A failure part-way leaves earlier variables
            ' queued and _lastDataSaved unchanged.
            _lastDataSaved = Now
            SaveDataSaved()

        Catch ex As Exception
            If Log() Then
                Dim str As String = "Eccezione EnqueueSamples203 (2): " & ex.Message & "; " & ex.StackTrace
                str &= vbNewLine
                LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                ' Recovery path: it first tries to log the variable names, and only rebuilds _vars
                ' if that listing itself throws.
                If _vars IsNot Nothing Then
                    Try
                        str = "_vars: "
                        For Each v As Var In _vars
                            str &= v.Name & " "
                        Next
                        str &= vbNewLine
                        LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    Catch ex2 As Exception
                        str = "Creazione variabili..."
                        str &= vbNewLine
                        LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                        ' The rebuilt collection is filled by CreateVars, then overwritten with
                        ' the node's existing variables for this device address.
                        _vars = New Vars.Vars()
                        CreateVars(_varAddress)
                        str = "Node.vars: " & Me.Parent.Parent.Vars.Count
                        str &= vbNewLine
                        LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                        For Each v As Var In Me.Parent.Parent.Vars
                            If v.Address.DeviceAddress = Me.Address Then
                                ' Remove before Add replaces an entry with the same address rather
                                ' than adding a second one.
                                _vars.Remove(v.Address)
                                _vars.Add(v)
                                str = v.Address.FullAddress & " added from Node.vars"
                                str &= vbNewLine
                                LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                            End If
                        Next
                        str = "Creazione variabili completata"
                        str &= vbNewLine
                        LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    End Try
                Else
                    str = "_vars=nothing"
                    str &= vbNewLine
                    LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                End If
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same period selection as the 203 overload, but with no Try. A failure such as a negative gap
    ''' propagates to the caller.
    ''' </summary>
    Protected Sub EnqueueSamples209(s As List(Of StruttureDati.Datalogger.DLEntry), time_stamp As Date, triggerTime As UInt32, triggerTimeAlarm As UInt32)
        If triggerTime = triggerTimeAlarm Then
            EnqueueSamples209(s, time_stamp, triggerTime)
            Exit Sub
        End If
        Dim triggerTimeEffettivo As UInt32 = triggerTime
        If _LastTimeStamp = Nothing Then
            If s.Count > 0 Then
                _LastTimeStamp = s(0).Time.AddSeconds(-triggerTimeEffettivo)
            Else
                _LastTimeStamp = time_stamp.AddSeconds(-triggerTimeEffettivo)
            End If
        End If

        Dim ts As TimeSpan
        If s.Count > 0 Then
            ts = s(0).Time - _LastTimeStamp
        Else
            ts = time_stamp - _LastTimeStamp
        End If

        Dim triggerTimeTS As UInt32 = ts.TotalSeconds
        Dim TriggerTimeEffettivoConfronto As UInt32 = 0

        If Math.Abs(CType(triggerTimeTS, Int64) - CType(triggerTime, Int64)) < Math.Abs(CType(triggerTimeTS, Int64) - CType(triggerTimeAlarm, Int64)) Then
            TriggerTimeEffettivoConfronto = triggerTime
        Else
            TriggerTimeEffettivoConfronto = triggerTimeAlarm
        End If

        'Il tempo di Acquisizione è quello che ha il Time()s più vicino in campioni scaricati al trigger time Normale piuttosto che a quello alarm

        triggerTimeEffettivo = TriggerTimeEffettivoConfronto
        EnqueueSamples209(s, time_stamp, triggerTimeEffettivo)
    End Sub

    ''' <summary>
    ''' Maps entry i to variable ADV1+i, with no T0, battery or radio variable, and does not update
    ''' _lastDataSaved.
    ''' </summary>
    Protected Sub EnqueueSamples209(s As List(Of StruttureDati.Datalogger.DLEntry), time_stamp As Date, triggerTime As UInt32)
        ' An empty list queues nothing at all.
        If s.Count <= 0 Then Exit Sub
        Dim Time0 As Date = s(0).Time
        For i = 0 To s.Count - 1
            Dim se As StruttureDati.Datalogger.DLEntry = s(i)
            Dim b As New StruttureDati.Datalogger.DLBlock(Time0, triggerTime)
            b.Enqueue(New StruttureDati.Datalogger.DLEntry(se.Time, se.Value))
            Dim v As Var = Nothing
            Try
                ' A lookup failure is handled per entry, so later entries are still attempted
                ' against the rebuilt _vars.
                v = _vars.ItemFromID(CALRAVEL.Vars.ID.ADV1 + i)
            Catch ex As Exception
                If Log() Then
                    Dim str As String = "Eccezione EnqueueSamples209: " & ex.Message & "; " & ex.StackTrace
                    str &= vbNewLine
                    LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    If _vars IsNot Nothing Then
                        Try
                            ' The inner Try makes the rebuild below run even if logging the names
                            ' fails. That differs from the 203 overload, which rebuilds only in
                            ' that case.
                            Try
                                str = "_vars: "
                                For Each v2 As Var In _vars
                                    If v2 Is Nothing Then
                                        str &= "Nothing "
                                    Else
                                        str &= v2.Name & " "
                                    End If
                                Next
                                str &= vbNewLine
                                LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                            Catch ex2b As Exception

                            End Try
                            str = "Creazione variabili..."
                            str &= vbNewLine
                            LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                            ' Each entry whose lookup throws triggers its own full rebuild of
                            ' _vars.
                            _vars = New Vars.Vars()
                            CreateVars(_varAddress)
                            str = "Node.vars: " & Me.Parent.Parent.Vars.Count
                            str &= vbNewLine
                            LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                            For Each v2 As Var In Me.Parent.Parent.Vars
                                If v2.Address.DeviceAddress = Me.Address Then
                                    _vars.Remove(v2.Address)
                                    _vars.Add(v2)
                                    str = v2.Address.FullAddress & " added from Node.vars"
                                    str &= vbNewLine
                                    LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                                End If
                            Next
                            str = "Creazione variabili completata"
                            str &= vbNewLine
                            LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                        Catch ex2 As Exception
                            str = "Eccezione ex2 EnqueueSamples209: " & ex2.Message & "; " & ex2.StackTrace
                            str &= vbNewLine
                            LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                        End Try
                    Else
                        str = "_vars=nothing"
                        str &= vbNewLine
                        LogWithSizeControl(Globals.GlobalFunctions.GetAssemblyDirectory & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    End If
                End If
            End Try
            ' An entry whose variable could not be found is skipped; its block is discarded.
            If v IsNot Nothing Then
                CType(v, Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(b)
                SetVarValueByNetRequestExByForce(v, v.Value)
            End If
        Next
    End Sub

#End Region

End Class
