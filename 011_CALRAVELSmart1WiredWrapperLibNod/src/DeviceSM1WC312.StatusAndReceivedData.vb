' Reads and writes settings of a wired data-logger node (clock, address, channel, sensor type,
' mission start and stop) through TaskCommand requests, decodes its status blocks, and handles
' frames the node pushes to the server. Each request fills cmd.Args with a command from
' WriteCommands plus a payload, or goes through SimpleReadRequest, and reads the reply from
' cmd.RtnArgs(0). ServerReceivedData dispatches incoming frames on their two command bytes,
' passing sample lists to the enqueue methods and updating triggers, channel info, booking and
' download progress. Download state lives in StatoDownload, which times out back to SD_NO. Version
' flags set by incoming frames change how DecodeStatus and DecodeStatus_2 read later replies.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Exceptions
Imports CALRAVEL.Smart1.Wired.WrapperLib.Frames
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Variables
Imports CALRAVEL.Globals
Imports CALRAVEL.Tasks
Imports TaskCommand = CALRAVEL.Tasks.TaskCommand
Imports StruttureDati
Imports ZabutLegacy.Globals
Imports ZabutLegacy.Calcara
Imports System.Threading
Imports CALRAVEL.Smart1.Wired.WrapperLib.Smart1Protocol
Imports StruttureDati.Allarm
Imports StruttureDati.Datalogger
Imports StruttureDati.Alarms

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W



    ''' <summary>
    ''' Reads the logger clock as six bytes: year offset from 2000, month, day, hour, minute,
    ''' second. Returns False and leaves theDateTime unchanged when the bytes are not a valid date;
    ''' a failing request or a reply that is not a byte array is not caught and propagates to the
    ''' caller.
    ''' </summary>
    Protected Function ReadDLTimeNew(ByVal cmd As TaskCommand, ByRef theDateTime As DateTime) As Boolean
        Dim result As Boolean = True
        SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)

        Dim DL_TIME() As Byte = CType(cmd.RtnArgs(0), Byte())
        Try
            ' A year byte of 5 becomes year 2005. A month or day out of range, or a reply shorter
            ' than six bytes, throws here and is turned into a False result.
            theDateTime = New Date(2000 + DL_TIME(0), DL_TIME(1), DL_TIME(2), DL_TIME(3), DL_TIME(4), DL_TIME(5))
        Catch ex As Exception
            result = False
        End Try

        Return result
    End Function

    ''' <summary>
    ''' Uses the same six-byte layout as the clock reply, starting at offset start. Returns
    ''' Date.MinValue when the bytes are not a valid date or the array is shorter than start + 6, so
    ''' callers cannot tell an invalid stamp from an unset one.
    ''' </summary>
    Protected Function DecodeTimeStamp(b() As Byte, start As Integer) As DateTime
        Dim result As Date = Date.MinValue

        Try
            result = New Date(CInt(2000 + b(start)), CInt(b(start + 1)), CInt(b(start + 2)), CInt(b(start + 3)), CInt(b(start + 4)), CInt(b(start + 5)))
        Catch ex As Exception

        End Try

        Return result
    End Function

    ''' <summary>
    ''' Sends the given local time in the same six-byte layout that ReadDLTimeNew and
    ''' DecodeTimeStamp read back; no reply is read.
    ''' </summary>
    Protected Overrides Sub WriteDLTime(ByVal theDateTime As System.DateTime, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        'Expects a local date/time
        Dim ev As New TaskCommandEventArgs(cmd)
        Dim data(5) As Byte
        ' The two-digit year text is converted implicitly to a byte, so "09" becomes 9, matching
        ' the 2000 offset added when decoding.
        data(0) = theDateTime.ToString("yy")
        data(1) = CByte(theDateTime.Month())
        data(2) = CByte(theDateTime.Day())
        data(3) = CByte(theDateTime.Hour())
        data(4) = CByte(theDateTime.Minute())
        data(5) = CByte(theDateTime.Second())
        'Scrivo l'orario
        With CType(cmd, TaskCommand)
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_DL_TIME))
            .Args.Add(data)
            ' Args now holds the command frame followed by the payload, the same order used by the
            ' other write methods here.
            cmd.DriverRequest(ev)
        End With
    End Sub

    ''' <summary>
    ''' Only the first reply byte is used as the address; any further bytes are ignored.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As TaskCommand, ByRef Addr As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)

        Dim BufferArg() As Byte = CType(cmd.RtnArgs(0), Byte())

        Addr = CInt(BufferArg(0))

    End Sub


    ''' <summary>
    ''' Writes a one-byte node address. CByte throws OverflowException for values outside 0 to 255
    ''' before anything is sent.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As TaskCommand, ByVal Addr As Integer)

        Dim ev As New TaskCommandEventArgs(cmd)
        Dim data(0 To 0) As Byte
        data(0) = CByte(Addr)
        'Scrivo l'indirizzo: porta il device in spegnimento
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
            .Args.Add(data)
            ' If the write request throws, the address is read back. When that read succeeds the
            ' write's exception is rethrown. When the read also fails, both errors are dropped and
            ' the method returns normally, in line with the comment above that the device shuts
            ' down after this write.
            Try
                cmd.DriverRequest(ev)
            Catch ex As Exception
                Dim res As Boolean = False
                Try
                    ReadAddr(cmd, Addr)
                    res = True
                Catch
                End Try
                If res = True Then
                    Throw ex
                End If
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Same pattern as ReadAddr: the channel is the first reply byte.
    ''' </summary>
    Protected Sub ReadSchannel(ByVal cmd As TaskCommand, ByRef Schannel As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)

        Dim BufferArg() As Byte = CType(cmd.RtnArgs(0), Byte())

        Schannel = CInt(BufferArg(0))

    End Sub


    ''' <summary>
    ''' Sends a one-byte value; CByte throws for values outside 0 to 255. Unlike WriteAddr, a
    ''' failing request propagates unchanged.
    ''' </summary>
    Protected Sub WriteSchannel(ByVal cmd As TaskCommand, ByVal Schannel As Integer)

        Dim ev As New TaskCommandEventArgs(cmd)
        Dim data(0 To 0) As Byte
        data(0) = CByte(Schannel)
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_SCHANNEL))
            .Args.Add(data)
            .DriverRequest(ev)
        End With
    End Sub

    ''' <summary>
    ''' Fills rt from a status read. WriteStartMission and WriteStopMission call it to confirm the
    ''' mode after each command.
    ''' </summary>
    Protected Overridable Sub ReadStatus(ByVal cmd As TaskCommand, ByRef rt As SystemStatus)
        SimpleReadRequest(VARS_SM1W.VAR_STATUS, cmd)
        Dim bytesReceived() As Byte = CType(cmd.RtnArgs(0), Byte())
        DecodeStatus(rt, bytesReceived)
    End Sub

    ''' <summary>
    ''' Decodes a status block by fixed offsets. When _isVersion2_10 is set, the sample count at
    ''' offset 18 is four bytes instead of two, so vers210 shifts every later field by 2. For
    ''' example, sensor_type moves from offset 36 to 38. The block must hold at least 42 bytes, or
    ''' 46 with version 2.10, or an index exception escapes to the caller.
    ''' </summary>
    Protected Sub DecodeStatus(ByRef rt As SystemStatus, bytesReceived As Byte())
        With rt
            .model = bytesReceived(0)
            .tx_rf_power = bytesReceived(1)
            .firmware_rev(0) = bytesReceived(2)
            .firmware_rev(1) = bytesReceived(3)
            .channel = bytesReceived(4)
            .status_mode = bytesReceived(5)
            .alarm_status = bytesReceived(6)
            .address = bytesReceived(7)
            ' Ten serial-number bytes are turned into characters and appended to whatever
            ' serial_no already holds. Pass a fresh structure to get only this block's serial.
            For i As Integer = 8 To 17
                .serial_no &= Chr(bytesReceived(i))
            Next
            Dim vers210 As Integer = 0
            If _isVersion2_10 Then
                .sample_in_memory = BitConverter.ToUInt32(bytesReceived, 18)
                vers210 = 2
            Else
                .sample_in_memory = BitConverter.ToUInt16(bytesReceived, 18)
            End If
            ' The first trigger's offset uses the SAMPLE_SIZE constant. The next three follow at
            ' 24, 28 and 32, each four bytes wide and shifted by vers210.
            .triggers.normal_trigger_sec = BitConverter.ToUInt32(bytesReceived, SAMPLE_SIZE + vers210)
            .triggers.alarm_trigger_sec = BitConverter.ToUInt32(bytesReceived, 24 + vers210)
            .triggers.normal_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 28 + vers210)
            .triggers.alarm_tx_trigger_sec = BitConverter.ToUInt32(bytesReceived, 32 + vers210)
            .sensor_type = bytesReceived(36 + vers210)
            .error_count = BitConverter.ToUInt16(bytesReceived, 37 + vers210)
            .ack_timeout = bytesReceived(39 + vers210)
            .ack_timeout_service = bytesReceived(40 + vers210)
            .rolloverEnable = bytesReceived(41 + vers210)

            ' Version 2.10 blocks carry only the lifetime. Older blocks carry lifetime plus
            ' mission start, end and option, read only when the 2.01 flag is set or the reply is
            ' at least 60 bytes; otherwise those fields keep their previous values.
            If _isVersion2_10 Then
                .lifetime = BitConverter.ToUInt16(bytesReceived, 42 + vers210)
            Else
                If _isVersion2_01 Or bytesReceived.Length >= 60 Then
                    .lifetime = BitConverter.ToUInt16(bytesReceived, 42 + vers210)
                    ' Mission start and end are six-byte stamps at 44 and 50. An invalid stamp
                    ' becomes Date.MinValue rather than failing the decode.
                    .mission_start = DecodeTimeStamp(bytesReceived, 44 + vers210)
                    .mission_end = DecodeTimeStamp(bytesReceived, 50 + vers210)
                    .mission_option = bytesReceived(56 + vers210)
                End If
            End If

        End With

    End Sub

    ''' <summary>
    ''' Builds the request frame directly as the two bytes 4, 0 instead of going through
    ''' WriteCommands or SimpleReadRequest. The first returned array is then decoded into rt.
    ''' </summary>
    Protected Overridable Sub ReadStatus_2(ByVal cmd As TaskCommand, ByRef rt As SystemStatus_2)
        Dim data(1) As Byte
        data(1) = &H0
        data(0) = &H4
        cmd.Args.Clear()
        cmd.Args.Add(data)
        Dim ev As New TaskCommandEventArgs(cmd)
        cmd.DriverRequest(ev)
        Dim bytesReceived() As Byte = CType(cmd.RtnArgs(0), Byte())
        DecodeStatus_2(rt, bytesReceived)
    End Sub

    ''' <summary>
    ''' Handles two layouts. With the 2.10 flag or a 10-byte reply there are no radio or battery
    ''' bytes, and the timestamp starts at 4 (4 + 6 = 10 bytes). Otherwise radio signal and battery
    ''' sit at 1 and 2, which shifts channels, alarms and the timestamp by two, so that layout needs
    ''' 12 bytes. Fields absent from the chosen layout are left untouched.
    ''' </summary>
    Protected Sub DecodeStatus_2(ByRef rt As SystemStatus_2, bytesReceived As Byte())
        If _isVersion2_10 Or bytesReceived.Length = 10 Then
            With rt
                .stato_dispositivo = bytesReceived(0)
                .channels = bytesReceived(1)
                .alarms_level = bytesReceived(2)
                .alarms = bytesReceived(3)
                .time_stamp_t = DecodeTimeStamp(bytesReceived, 4)
            End With
        Else
            With rt
                .stato_dispositivo = bytesReceived(0)
                .radio_signal = bytesReceived(1)
                .battery_level = bytesReceived(2)
                .channels = bytesReceived(3)
                .alarms_level = bytesReceived(4)
                .alarms = bytesReceived(5)
                .time_stamp_t = DecodeTimeStamp(bytesReceived, 6)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sends the start-mission command with no payload, then reads status back into _status. A
    ''' device still reporting STATUS_DOWNLOAD throws an exception. _status is assigned before the
    ''' check, so the cache holds the reported state even when the command is judged to have failed.
    ''' </summary>
    Protected Sub WriteStartMission(ByVal cmd As TaskCommand)
        Dim ev As New TaskCommandEventArgs(cmd)
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_START_MISSION))
            'Scrivo la start mission

            .DriverRequest(ev)

            Dim status As New SystemStatus
            ReadStatus(cmd, status)
            _status = status

            If status.status_mode = STATUS_MODE.STATUS_DOWNLOAD Then
                Throw New Exception("Start mission command failed")
            End If

        End With
    End Sub

    ''' <summary>
    ''' Mirror of WriteStartMission: success means the device now reports STATUS_DOWNLOAD. Any other
    ''' mode throws after _status has been refreshed.
    ''' </summary>
    Protected Sub WriteStopMission(ByVal cmd As TaskCommand)
        Dim ev As New TaskCommandEventArgs(cmd)
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_STOP_MISSION))
            'Scrivo la stop mission

            .DriverRequest(ev)

            Dim status As New SystemStatus
            ReadStatus(cmd, status)
            _status = status

            If status.status_mode <> STATUS_MODE.STATUS_DOWNLOAD Then
                Throw New Exception("Stop mission command failed")
            End If

        End With
    End Sub

    ''' <summary>
    ''' The first reply byte is cast to SENSOR_TYPE_C312 without a range check, so an unknown byte
    ''' yields an enum value with no named member.
    ''' </summary>
    Protected Sub ReadSensorType(ByVal cmd As TaskCommand, ByRef SensorType As SENSOR_TYPE_C312)

        SimpleReadRequest(VARS_SM1W.VAR_SENSOR_TYPE, cmd)

        Dim BufferArg() As Byte = CType(cmd.RtnArgs(0), Byte())

        SensorType = CType(BufferArg(0), SENSOR_TYPE_C312)

    End Sub


    Protected Sub WriteSensorType(ByVal cmd As TaskCommand, ByVal SensorType As Byte)
        Dim ev As New TaskCommandEventArgs(cmd)
        ' The array starts as {1} only to give it one element; its content is replaced by
        ' SensorType before sending.
        Dim payload() As Byte = {1}
        Dim data() As Byte
        payload(0) = SensorType
        data = WriteCommands(VARS_SM1W.VAR_SENSOR_TYPE)
        With cmd
            .Args.Clear()
            .Args.Add(data)
            .Args.Add(payload)
            .DriverRequest(ev)
        End With
    End Sub

    ''' <summary>
    ''' Reading has a side effect. If SD_TRIGGERS, SD_INCORSO, SD_WAITING or SD_INFO_CANALI was last
    ''' set more than 10 seconds ago, the state reverts to SD_NO and the time is restamped. For
    ''' example, SD_INCORSO read 11 seconds after being set returns SD_NO. Every set restamps the
    ''' time, so frames that keep arriving keep an active state alive.
    ''' </summary>
    Protected Friend Property StatoDownload As C312_STATO_DOWNLOAD
        Get
            If (_statoDownload = C312_STATO_DOWNLOAD.SD_TRIGGERS Or _statoDownload = C312_STATO_DOWNLOAD.SD_INCORSO Or _statoDownload = C312_STATO_DOWNLOAD.SD_WAITING Or _statoDownload = C312_STATO_DOWNLOAD.SD_INFO_CANALI) AndAlso Date.Compare(Now, _lastUpdateStatoDownload.AddSeconds(10)) > 0 Then
                _statoDownload = C312_STATO_DOWNLOAD.SD_NO
                _lastUpdateStatoDownload = Now
            End If
            Return _statoDownload
        End Get
        Set(value As C312_STATO_DOWNLOAD)
            _statoDownload = value
            _lastUpdateStatoDownload = Now
        End Set
    End Property
    ''' <summary>
    ''' Returns True if any node under Parent is in one of the four active states. Each check goes
    ''' through the StatoDownload getter, so stale states expire here as well. Every item of Parent
    ''' must convert to DeviceSM1WC312, or the loop throws.
    ''' </summary>
    Private Function IsDownloadInProcess() As Boolean
        For Each nodo As DeviceSM1WC312 In Parent
            If nodo.StatoDownload = C312_STATO_DOWNLOAD.SD_INCORSO Or nodo.StatoDownload = C312_STATO_DOWNLOAD.SD_TRIGGERS Or nodo.StatoDownload = C312_STATO_DOWNLOAD.SD_WAITING Or nodo.StatoDownload = C312_STATO_DOWNLOAD.SD_INFO_CANALI Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Handles one frame pushed by a node and dispatches on its two command bytes. Ack becomes True
    ''' once the address matches, and is set to False by specific branches below and by any
    ''' exception. Command bytes that match no branch are acknowledged with no further action.
    ''' </summary>
    Protected Sub ServerReceivedData(ByVal Address As Byte, ByVal Command() As Byte, ByVal Data() As Byte, ByRef Ack As Boolean, ByVal Annidato As Boolean)
        Try

            ' A node whose own address is 254 accepts frames from any address. Any other node
            ' returns early for frames from another address, leaving Ack untouched.
            If CByte(Me.Address) <> 254 Then
                If Address <> CByte(Me.Address) Then
                    Exit Sub
                End If
            End If

            ' The arrival time is recorded and persisted for every accepted frame before its
            ' command is examined.
            _lastDataArrival = Now
            SaveDataArrival()

            Ack = True
            Dim logString As String = ""
            ' Sample frame. The first one after an end-of-data frame (progress -1) restarts
            ' progress at 0 and takes the current time as the provisional first-sample time.
            If Command(0) = SAMPLE_SIZE And Command(1) = 0 Then
                StatoDownload = C312_STATO_DOWNLOAD.SD_INCORSO
                If _downloadInProgress = -1 Then
                    _downloadInProgress = 0
                    _firstSampleTimeStamp = Now
                End If
                ' Error counters reset on every sample frame, including one with no data.
                CountErrorDati = 0
                CountErrorNoDati = 0
                If Data IsNot Nothing Then

                    Dim ListSamplePacket As List(Of SamplePacketC312) = DecodeSamples(Data)

                    If Log Then
                        logString = String.Format("Ricevuti {0} campioni da indirizzo {1}", ListSamplePacket.Count, Address) & vbCrLf
                        For i As Integer = 0 To ListSamplePacket.Count - 1
                            logString &= String.Format("TimeStamp: {0} ; Data0: {1} ; Data1: {2} ; Data2: {3} ; Data3: {4} ; SensotType: {5} ; BatteryLevel: {6} ; RSSI: {7}", ListSamplePacket(i).TimeStamp.ToString("dd/MM/yy HH:mm:ss"), ListSamplePacket(i).Data0.ToString, ListSamplePacket(i).Data1.ToString, ListSamplePacket(i).Data2.ToString, ListSamplePacket(i).Data3.ToString, ListSamplePacket(i).SensorType.ToString, ListSamplePacket(i).BattLevel.ToString, ListSamplePacket(i).Error.ToString) & vbCrLf
                        Next
                        ' The log file name is the assembly directory plus the grandparent's
                        ' address, with à replaced by _ and : replaced by -.
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                    End If

                    ' Triggers come from whatever _status currently holds, filled by ReadStatus, a
                    ' mission command or an earlier triggers frame.
                    Dim NormalTimeTrigger As UInt32 = Me._status.triggers.normal_trigger_sec
                    Dim AlarmTimeTrigger As UInt32 = Me._status.triggers.alarm_trigger_sec

                    'salvataggio dell'ultimo samplempo
                    If ListSamplePacket.Count > 0 Then
                        _LastSampleTimeStamp = ListSamplePacket(ListSamplePacket.Count - 1).TimeStamp
                        ' _firstSampleTimeStamp is moved back to the earliest sample seen. The
                        ' progress base is therefore the older of the first frame's arrival and
                        ' its oldest sample.
                        If Date.Compare(ListSamplePacket(0).TimeStamp, _firstSampleTimeStamp) < 0 Then
                            _firstSampleTimeStamp = ListSamplePacket(0).TimeStamp
                        End If
                    End If

                    Dim TimeSinceStart As TimeSpan = Now - _firstSampleTimeStamp
                    Dim TimeDownloaded As TimeSpan = _LastSampleTimeStamp - _firstSampleTimeStamp

                    ' Progress is the downloaded span divided by the span from first sample to
                    ' now, as a percent. Example: first sample 200 s ago and last sample 100 s ago
                    ' gives 100 * 100 / 200 = 50. The zero check skips the update when the first
                    ' timestamp is exactly now.
                    If TimeSinceStart.TotalSeconds <> 0 Then _downloadInProgress = CInt(TimeDownloaded.TotalSeconds * 100 / TimeSinceStart.TotalSeconds)

                    ' Samples are queued with both trigger intervals. The saved-data time is
                    ' recorded only after queueing returns without error.
                    Me.EnqueueSamples(ListSamplePacket, NormalTimeTrigger, AlarmTimeTrigger)

                    _lastDataSaved = Now
                    SaveDataSaved()
                End If


            ElseIf Command(0) = CByte(C312xFunctions.fDatiDebug) And Command(1) = 0 Then
                ' A debug-data frame marks the node as version 2.03. This method only ever sets
                ' that flag.
                If _isVersion2_03 = False Then
                    _isVersion2_03 = True
                End If
                StatoDownload = C312_STATO_DOWNLOAD.SD_INCORSO
                Me._lastUpdateStatoDownload = Now
                If _downloadInProgress = -1 Then
                    _downloadInProgress = 0
                    _firstSampleTimeStamp = Now
                End If
                CountErrorDati = 0
                CountErrorNoDati = 0
                If Data IsNot Nothing Then

                    Dim rssi As Byte = 0
                    Dim battery As Byte = 0
                    Dim timestamp As New Date
                    ' DecodeSamples203 returns the entries and hands back the frame's timestamp,
                    ' battery and rssi through its ByRef arguments. The log below treats each
                    ' entry as one channel of a single sample.
                    Dim ListSamplePacket As List(Of DLEntry) = DecodeSamples203(Data, timestamp, battery, rssi)

                    If Log Then
                        logString = String.Format("Ricevuto {0} campione da indirizzo {1}", 1, Address) & vbCrLf
                        If ListSamplePacket.Count > 0 Then
                            logString &= String.Format("TimeStamp: {0} ;", ListSamplePacket(0).Time.ToString("dd/MM/yy HH:mm:ss"))
                        End If
                        logString &= String.Format(" Battery Level: {0} ;", battery.ToString)
                        logString &= String.Format(" Radio Signal: {0} ;", rssi.ToString)
                        For i As Integer = 0 To ListSamplePacket.Count - 1
                            logString &= String.Format(" Value Channel {0}: {1} ;", i.ToString, ListSamplePacket(i).Value.ToString)
                        Next
                        logString &= vbCrLf
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                    End If

                    Dim NormalTimeTrigger As UInt32 = Me._status.triggers.normal_trigger_sec
                    Dim AlarmTimeTrigger As UInt32 = Me._status.triggers.alarm_trigger_sec

                    'salvataggio dell'ultimo samplempo
                    If ListSamplePacket.Count > 0 Then
                        ' Same first/last timestamp and progress handling as the sample branch,
                        ' using each entry's Time.
                        _LastSampleTimeStamp = ListSamplePacket(ListSamplePacket.Count - 1).Time
                        If Date.Compare(ListSamplePacket(0).Time, _firstSampleTimeStamp) < 0 Then
                            _firstSampleTimeStamp = ListSamplePacket(0).Time
                        End If
                    End If

                    Dim TimeSinceStart As TimeSpan = Now - _firstSampleTimeStamp
                    Dim TimeDownloaded As TimeSpan = _LastSampleTimeStamp - _firstSampleTimeStamp

                    If TimeSinceStart.TotalSeconds <> 0 Then _downloadInProgress = CInt(TimeDownloaded.TotalSeconds * 100 / TimeSinceStart.TotalSeconds)

                    ' Unlike the plain sample branch, the frame-level timestamp, battery and rssi
                    ' go to EnqueueSamples203 alongside the entries.
                    EnqueueSamples203(ListSamplePacket, timestamp, battery, rssi, NormalTimeTrigger, AlarmTimeTrigger)
                    _lastDataSaved = Now
                    SaveDataSaved()
                End If
            ElseIf (Command(0) = 24 And Command(1) = 0) Then
                ' This frame type marks the node as both 2.03 and 2.10. From then on DecodeStatus
                ' reads a four-byte sample count and DecodeStatus_2 uses the short layout.
                If _isVersion2_10 = False Then
                    _isVersion2_03 = True
                    _isVersion2_10 = True
                End If


                StatoDownload = C312_STATO_DOWNLOAD.SD_INCORSO
                Me._lastUpdateStatoDownload = Now
                If _downloadInProgress = -1 Then
                    _downloadInProgress = 0
                    _firstSampleTimeStamp = Now
                End If
                CountErrorDati = 0
                CountErrorNoDati = 0
                If Data IsNot Nothing Then

                    Dim timestamp As New Date
                    ' DecodeSamples209 returns only the entries and the frame timestamp; there are
                    ' no battery or radio values for this format.
                    Dim ListSamplePacket As List(Of DLEntry) = DecodeSamples209(Data, timestamp)

                    If Log Then
                        logString = String.Format("Ricevuto {0} campione da indirizzo {1}", 1, Address) & vbCrLf
                        If ListSamplePacket.Count > 0 Then
                            logString &= String.Format("TimeStamp: {0} ;", ListSamplePacket(0).Time.ToString("dd/MM/yy HH:mm:ss"))
                        End If
                        For i As Integer = 0 To ListSamplePacket.Count - 1
                            logString &= String.Format(" Value Channel {0}: {1} ;", i.ToString, ListSamplePacket(i).Value.ToString)
                        Next
                        logString &= vbCrLf
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                    End If

                    Dim NormalTimeTrigger As UInt32 = Me._status.triggers.normal_trigger_sec
                    Dim AlarmTimeTrigger As UInt32 = Me._status.triggers.alarm_trigger_sec

                    'salvataggio dell'ultimo samplempo
                    If ListSamplePacket.Count > 0 Then
                        _LastSampleTimeStamp = ListSamplePacket(ListSamplePacket.Count - 1).Time
                        If Date.Compare(ListSamplePacket(0).Time, _firstSampleTimeStamp) < 0 Then
                            _firstSampleTimeStamp = ListSamplePacket(0).Time
                        End If
                    End If

                    Dim TimeSinceStart As TimeSpan = Now - _firstSampleTimeStamp
                    Dim TimeDownloaded As TimeSpan = _LastSampleTimeStamp - _firstSampleTimeStamp

                    If TimeSinceStart.TotalSeconds <> 0 Then _downloadInProgress = CInt(TimeDownloaded.TotalSeconds * 100 / TimeSinceStart.TotalSeconds)

                    EnqueueSamples209(ListSamplePacket, timestamp, NormalTimeTrigger, AlarmTimeTrigger)
                    _lastDataSaved = Now
                    SaveDataSaved()
                End If

            ElseIf Command(0) = CByte(C312xFunctions.fSetTriggers) And Command(1) = 10 Then
                ' A triggers frame moves SD_WAITING to SD_TRIGGERS. From any other state, if any
                ' node under the same parent is mid-download, the frame is refused with Ack False
                ' and the state stays unchanged, but its triggers are still stored and saved.
                ' Otherwise the state becomes SD_TRIGGERS.
                If StatoDownload = C312_STATO_DOWNLOAD.SD_WAITING Then
                    StatoDownload = C312_STATO_DOWNLOAD.SD_TRIGGERS
                ElseIf IsDownloadInProcess() Then
                    Ack = False
                Else
                    StatoDownload = C312_STATO_DOWNLOAD.SD_TRIGGERS
                End If
                Me.CountErrorTriggers = 0
                With Me._status.triggers
                    ' The payload holds four UInt32 values at 0, 4, 8 and 12, so it needs at least
                    ' 16 bytes. A null or short payload throws into the outer handler, which
                    ' refuses the frame.
                    .normal_trigger_sec = BitConverter.ToUInt32(Data, 0)
                    .alarm_trigger_sec = BitConverter.ToUInt32(Data, 4)
                    .normal_tx_trigger_sec = BitConverter.ToUInt32(Data, 8)
                    .alarm_tx_trigger_sec = BitConverter.ToUInt32(Data, 12)
                End With
                SaveTriggers()
                If Log Then
                    logString = String.Format("Ricevuta struttura triggers da indirizzo {0}. normal_trigger_sec={1} alarm_trigger_sec={2} normal_tx_trigger_sec={3} alarm_tx_trigger_sec={4}",
                                              Address, _status.triggers.normal_trigger_sec, _status.triggers.alarm_trigger_sec, _status.triggers.normal_tx_trigger_sec, _status.triggers.alarm_tx_trigger_sec) &
                                              vbCrLf
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)

                End If
            ElseIf Command(0) = 68 And Command(1) = 9 Then
                ' A channel-info frame advances SD_TRIGGERS to SD_INFO_CANALI. It follows the same
                ' refusal rule as the triggers frame when another download is active.
                If StatoDownload = C312_STATO_DOWNLOAD.SD_TRIGGERS Then
                    StatoDownload = C312_STATO_DOWNLOAD.SD_INFO_CANALI
                ElseIf IsDownloadInProcess() Then
                    Ack = False
                Else
                    StatoDownload = C312_STATO_DOWNLOAD.SD_INFO_CANALI
                End If
                ' Nine channels: types are in bytes 0 to 8 and decimal counts in bytes 9 to 17, so
                ' the payload needs 18 bytes. Type bytes are cast to CHANNEL_TYPE without a range
                ' check.
                For i As Integer = 0 To 8

                    _channelInfo.ChannelType(i) = CType(Data(i), CHANNEL_TYPE)
                    _channelInfo.ChannelDecimals(i) = Data(i + 9)
                Next
                SaveChannelInfo()
                If Log Then
                    logString = "Ricevuta struttura channelinfo da indirizzo " & Address & ". "
                    For i As Integer = 0 To 8
                        ' Channel numbers in the log are one-based, so index 0 is written as
                        ' ChannelType1.
                        logString &= "ChannelType" & i + 1 & "= " & _channelInfo.ChannelType(i).ToString & " "
                        logString &= "ChannelDecimals" & i + 1 & "= " & _channelInfo.ChannelDecimals(i).ToString & " "
                    Next
                    logString &= vbCrLf
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                End If
            ElseIf Command(0) = 0 And Command(1) = 3 Then
                ' Life message. An empty payload clears _isNewVersion. A non-empty payload sets
                ' it, and its first two bytes are the life-message interval.
                CountErrorLife = 0
                If Data Is Nothing OrElse Data.Length = 0 Then
                    _isNewVersion = False
                    If Log Then
                        logString = String.Format("Ricevuto LIFE MESSAGE da indirizzo {0}", Address)
                        logString &= vbCrLf
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                    End If
                Else
                    _isNewVersion = True
                    Dim prev As Boolean = _deviceBooked
                    _tempoLifeMessage = BitConverter.ToUInt16(Data, 0)
                    _lastLifeMessage = Now
                    ' Every life message with a payload clears the booking and saves it. Ack is
                    ' False only when the node was booked before this frame. A booked node's first
                    ' life message is therefore refused and the ones after it are acknowledged.
                    _deviceBooked = False
                    SaveBookingInfo()
                    If prev Then Ack = False
                    If Log Then
                        logString = String.Format("Ricevuto LIFE MESSAGE da indirizzo {0}, TempoLifeMessage: {1}", Address, _tempoLifeMessage.ToString)
                        logString &= vbCrLf
                        LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                    End If
                End If
            ElseIf Command(0) = 23 And Command(1) = 0 Then
                ' End of data: the state becomes SD_FINE and progress returns to -1, so the next
                ' sample frame starts a new progress count.
                StatoDownload = C312_STATO_DOWNLOAD.SD_FINE
                _downloadInProgress = -1
                If Log Then
                    logString = String.Format("Ricevuto FINE DATI da indirizzo {0}", Address)
                    logString &= vbCrLf
                    LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", logString)
                End If
                _isNewVersion = True
                ' For a booked node, the booking is cleared, _fineDati is set and the frame is
                ' refused. The clock check below runs only for nodes that are not booked.
                If _deviceBooked Then
                    _deviceBooked = False
                    _fineDati = True
                    Ack = False
                Else
                    'salvataggio dell'ultimo samplempo
                    If Data IsNot Nothing AndAlso Data.Length > 0 Then
                        Try
                            _LastSampleTimeStamp = New Date(2000 + CInt(Data(0)), CInt(Data(1)), CInt(Data(2)), CInt(Data(3)), CInt(Data(4)), CInt(Data(5)))
                        Catch ex As Exception
                            _LastSampleTimeStamp = Date.MinValue
                        End Try
                    End If
                    Dim TimeFineDati As TimeSpan = Now - _LastSampleTimeStamp
                    ' If the last sample time differs from now by more than the normal trigger
                    ' interval, the frame is refused and the logger clock is rewritten with the
                    ' current time. Example: with a 60-second trigger and a last sample 90 s old,
                    ' 90 > 60 causes the write. A MinValue stamp always exceeds the limit.
                    If Math.Abs(TimeFineDati.TotalSeconds) > Me._status.triggers.normal_trigger_sec Then
                        Ack = False
                        ' The clock write uses a new task built from the grandparent's driver and
                        ' the variable with ID 16. A failure here reaches the outer handler, which
                        ' refuses the frame.
                        Dim Task As New TaskCommandSM1WSimple(Me._parent.Parent.Driver, Me, Me._vars.ItemFromID(16), False)
                        WriteDLTime(Now, Task)
                    End If

                End If

            End If
        Catch ex As Exception
            ' Any error pushes the arrival time a year back and persists it, refuses the frame,
            ' and, when logging is on, records the message and stack trace.
            _lastDataArrival = Now.AddYears(-1)
            Ack = False
            SaveDataArrival()
            If Log Then
                LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", "Error: " & ex.Message & "; " & ex.StackTrace & vbCrLf)
            End If
        End Try
    End Sub

End Class
