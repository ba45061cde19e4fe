' Sends the C312 device's configuration, calibration, sample and status commands through the
' driver and decodes the replies. Each method clears cmd.Args, adds a two-byte command code and an
' optional payload, calls DriverRequest, then reads cmd.RtnArgs(0) at fixed byte offsets with
' BitConverter. The command code is either a literal pair, one from ReadCommands or WriteCommands,
' or one filled in by SimpleReadRequest. _isVersion2_10 selects shorter field layouts in several
' methods. ReadCalibrationParameters sets _isNewVersion, which later decides the buffer length in
' WriteCalibrationParameters, so the read has to run first on the instance. Because every call
' clears Args, one TaskCommand can be reused from call to call, one request at a time.
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Novazioni
Imports System.Data
Imports System.Data.SqlClient
Imports ZabutLegacy.StruttureDati
Imports ZabutLegacy.My.Resources
Imports CALRAVEL.Globals
Imports CALRAVEL.Drivers
Imports CALRAVEL.Tasks
Imports TaskCommand = CALRAVEL.Tasks.TaskCommand
Imports CALRAVEL.DBMs
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Protocols
Imports CALRAVEL.HeaderFooterSettings
Imports CALRAVEL.ReadingSettings
Imports CALRAVEL.ZabutTranslator
Imports CALRAVEL.Nodes
Imports System.Text

Partial Public Class DeviceSM1WC312
    Inherits DeviceSM1W


#Region "Protected Subs"
    ''' <summary>
    ''' Sends one request for each of Alarms(0) through Alarms(8), so the array needs at least nine
    ''' entries. Each 26-byte payload has these fields: byte 0 is the alarm number i+1 (1 to 9),
    ''' bytes 1 to 3 are enabled, channel and level, 4 to 7 hold the threshold, 8 to 11 the
    ''' hysteresis, 12 to 17 are single-byte settings, 18 to 21 the sample count and 22 to 25 the
    ''' alarm time.
    ''' </summary>
    Protected Sub SetAlarms_New(ByVal cmd As TaskCommand, ByVal Alarms As Pritavik_Alarm_Data_Inout_New())
        Dim i As Integer
        For i = 0 To 8
            Dim args As New TaskCommandEventArgs(cmd)
            Dim arrayAlarmInfo(0 To 25) As Byte
            Dim arrayThreshold As Byte()
            Dim arrayHysteresis As Byte()
            Dim arrayAlarmSamples As Byte()
            Dim arrayAlarmTime As Byte()
            With Alarms(i)
                arrayAlarmInfo(0) = i + 1
                arrayAlarmInfo(1) = .enabled
                arrayAlarmInfo(2) = .channel
                arrayAlarmInfo(3) = .alarm_level
                ' BitConverter returns bytes in the machine's byte order, and the loop below
                ' copies exactly four of them. This assumes threshold and hysteresis are four-byte
                ' values.
                arrayThreshold = BitConverter.GetBytes(.threshold)
                arrayHysteresis = BitConverter.GetBytes(.hysteresis)
                For j As Integer = 0 To 3
                    arrayAlarmInfo(4 + j) = arrayThreshold(j)
                    arrayAlarmInfo(8 + j) = arrayHysteresis(j)
                Next
                arrayAlarmInfo(12) = .inverted
                arrayAlarmInfo(13) = .latched
                arrayAlarmInfo(14) = .fsad
                arrayAlarmInfo(15) = .trigger_delay
                arrayAlarmInfo(16) = .alarm_status
                arrayAlarmInfo(17) = .alarm_count
                arrayAlarmSamples = BitConverter.GetBytes(.alarm_samples)
                arrayAlarmTime = BitConverter.GetBytes(.alarm_time)
                For j As Integer = 0 To 3
                    arrayAlarmInfo(18 + j) = arrayAlarmSamples(j)
                    arrayAlarmInfo(22 + j) = arrayAlarmTime(j)
                Next
            End With
            ' Byte 1 of the command code is 11, as in the other literal codes in this file. Byte 0
            ' selects the operation.
            Dim newCommand(0 To 1) As Byte
            newCommand(1) = 11
            newCommand(0) = 25
            With cmd
                ' Args is cleared on every pass, so each of the nine requests carries only this
                ' alarm's code and payload.
                .Args.Clear()
                .Args.Add(newCommand)
                .Args.Add(arrayAlarmInfo)
            End With
            cmd.DriverRequest(args)
        Next
    End Sub

    ''' <summary>
    ''' Sends the one-byte channel number and decodes the channel's live information from the reply.
    ''' The value is assigned to ChannelInfo only after every field has been read.
    ''' </summary>
    Protected Sub GetChannelInfo(ByVal cmd As TaskCommand, ByVal NumCh As Byte, ByRef ChannelInfo As Pritavik_Channel_Info)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim newCommand(0 To 1) As Byte
        newCommand(1) = 11
        newCommand(0) = 28
        With cmd

            ' tipo comando
            Dim channel(0 To 0) As Byte
            channel(0) = NumCh
            .Args.Clear()
            .Args.Add(newCommand)
            .Args.Add(channel)
        End With

        ' effettua la richiesta
        cmd.DriverRequest(args)
        ' The last field ends at byte 46, so the reply needs at least 47 bytes. A shorter reply
        ' makes one of these fixed-offset reads throw before ChannelInfo is assigned.
        Dim rtnBuffer As Byte() = cmd.RtnArgs(0)

        Dim _pritavik_pinfo As New Pritavik_Channel_Info()
        With _pritavik_pinfo

            .canale = rtnBuffer(0)
            ' Bytes 1 to 6 hold the timestamp, because the float value starts at offset 7.
            .time_stamp = Me.DecodeTimeStamp(rtnBuffer, 1)
            .data = BitConverter.ToSingle(rtnBuffer, 7)
            .type = CType(rtnBuffer(11), AL_DATA_TYPE)
            Dim utfEncode As New UTF8Encoding()
            ' Units take 10 bytes from offset 12 and the name takes SAMPLE_SIZE bytes from 22.
            ' GetString keeps trailing zero bytes as NUL characters in the string.
            .units = utfEncode.GetString(rtnBuffer, 12, 10)
            .name = utfEncode.GetString(rtnBuffer, 22, SAMPLE_SIZE)
            ' The alarm level is at byte 42 and a four-byte alarm time follows at 43 to 46.
            .alarm_level = rtnBuffer(42)
            .alarm_time = BitConverter.ToUInt32(rtnBuffer, 43)
        End With
        ' The structure is assigned to the caller only at the end, so an exception during decoding
        ' leaves the caller's value unchanged.
        ChannelInfo = _pritavik_pinfo
    End Sub

    ''' <summary>
    ''' Reads a channel's settings. The request has the same shape as in GetChannelInfo but uses a
    ''' different code, and the reply layout depends on _isVersion2_10.
    ''' </summary>
    Protected Sub GetChannelSettings(ByVal cmd As TaskCommand, ByVal NumCh As Byte, ByRef ChannelSettings As Pritavik_Channel_Settings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim newCommand(0 To 1) As Byte
        newCommand(1) = 11
        newCommand(0) = 32
        With cmd

            ' tipo comando
            Dim channel(0 To 0) As Byte
            channel(0) = NumCh
            .Args.Clear()
            .Args.Add(newCommand)
            .Args.Add(channel)
        End With

        ' effettua la richiesta
        cmd.DriverRequest(args)
        Dim rtnBuffer As Byte() = cmd.RtnArgs(0)

        Dim _pritavik_ChS As New Pritavik_Channel_Settings()
        With _pritavik_ChS

            .canale = rtnBuffer(0)
            ' Byte 1 of the reply is not read here. SetChannelSettings always sends it as 0.
            .type = rtnBuffer(2)
            .number = rtnBuffer(3)
            Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
            ' On the 2.10 layout the name is 17 bytes from offset 4, so the two alarm bytes follow
            ' at 21 and 22. Otherwise the name is SAMPLE_SIZE bytes and the alarms are read at 24
            ' and 25.
            If _isVersion2_10 Then
                .name = encode.GetString(rtnBuffer, 4, 17)
                .alarm1 = rtnBuffer(21)
                .alarm2 = rtnBuffer(22)
            Else
                .name = encode.GetString(rtnBuffer, 4, SAMPLE_SIZE)
                .alarm1 = rtnBuffer(24)
                .alarm2 = rtnBuffer(25)
            End If
        End With
        ChannelSettings = _pritavik_ChS
    End Sub

    ''' <summary>
    ''' Builds the same layout that GetChannelSettings reads: 26 bytes, or 23 bytes when
    ''' _isVersion2_10 is set. The code has byte 0 = 33, one above the read code 32.
    ''' </summary>
    Protected Sub SetChannelSettings(ByVal cmd As TaskCommand, ByVal NumCh As Byte, ByVal ChannelSettings As Pritavik_Channel_Settings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim buffer(0 To 25) As Byte
        If _isVersion2_10 Then
            ' ReDim without Preserve gives a new zeroed array of 23 bytes, which ends at alarm2
            ' (offset 22).
            ReDim buffer(0 To 22)
        End If
        Dim InputVal As Pritavik_Channel_Settings = ChannelSettings
        buffer(0) = NumCh
        buffer(1) = 0
        buffer(2) = CType(InputVal.type, SENSOR_TYPE_C312)
        buffer(3) = InputVal.number
        Dim encode As System.Text.Encoding = System.Text.Encoding.GetEncoding(28591)
        If _isVersion2_10 Then
            ' At most 17 characters are encoded (SAMPLE_SIZE on the other layout). A shorter name
            ' leaves the rest of the field zero, and an empty name leaves the whole field zero.
            ' The name must not be Nothing, because its Length is read.
            If InputVal.name.Length > 0 Then encode.GetBytes(InputVal.name, 0, Math.Min(17, InputVal.name.Length), buffer, 4)
            buffer(21) = InputVal.alarm1
            buffer(22) = InputVal.alarm2
        Else
            If InputVal.name.Length > 0 Then encode.GetBytes(InputVal.name, 0, Math.Min(SAMPLE_SIZE, InputVal.name.Length), buffer, 4)
            buffer(24) = InputVal.alarm1
            buffer(25) = InputVal.alarm2
        End If

        Dim newCommand(0 To 1) As Byte
        newCommand(1) = 11
        newCommand(0) = 33
        With cmd
            .Args.Clear()
            .Args.Add(newCommand)
            .Args.Add(buffer)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Reads eight four-byte floats in the order K0, M0, P0, Q0, K1, M1, P1, Q1 from offsets 0 to
    ''' 28. A longer reply also carries a flag and a date.
    ''' </summary>
    Protected Sub ReadCalibrationParameters(ByVal cmd As TaskCommand, ByRef CalPar As C312Calibration)
        Me.SimpleReadRequest(VARS_SM1W.VAR_CALIBRATION_PARAMS, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        ' Fields are written directly into the caller's CalPar, so a short reply that throws
        ' partway leaves it partly updated.
        With CalPar
            .K0 = BitConverter.ToSingle(AnswerBytes, 0)
            .M0 = BitConverter.ToSingle(AnswerBytes, 4)
            .P0 = BitConverter.ToSingle(AnswerBytes, 8)
            .Q0 = BitConverter.ToSingle(AnswerBytes, 12)
            .K1 = BitConverter.ToSingle(AnswerBytes, 16)
            .M1 = BitConverter.ToSingle(AnswerBytes, 20)
            .P1 = BitConverter.ToSingle(AnswerBytes, 24)
            .Q1 = BitConverter.ToSingle(AnswerBytes, 28)
            ' A reply longer than 32 bytes marks the instance as the newer variant. Nothing in
            ' this file sets the flag back to False, and WriteCalibrationParameters relies on it
            ' to send 38 bytes.
            If AnswerBytes.Length > 32 Then
                'indica che non è la vecchia versione
                Me._isNewVersion = True
                ' Any failure in this block is discarded, such as an invalid date or a reply
                ' shorter than 38 bytes. LastOKCalibration then keeps its old value, while
                ' CalParamsModified may already have been updated.
                Try
                    ' Byte 32 packs two values: the top bit is the modified flag and the low seven
                    ' bits are the year after 2000. For 0x97 (151), 151 \ 128 = 1, so the flag is
                    ' set, and 151 Mod 128 = 23 gives 2023. Bytes 33 to 37 are month, day, hour,
                    ' minute and second.
                    If AnswerBytes(32) \ 128 = 1 Then
                        .CalParamsModified = True
                    Else
                        .CalParamsModified = False
                    End If
                    .LastOKCalibration = New DateTime(2000 + AnswerBytes(32) Mod 128, AnswerBytes(33), AnswerBytes(34), AnswerBytes(35), AnswerBytes(36), AnswerBytes(37))
                Catch ex As Exception

                End Try
            End If
        End With

    End Sub

    ''' <summary>
    ''' Writes the eight floats in the same order and at the same offsets that
    ''' ReadCalibrationParameters reads them. The buffer grows to 38 bytes only if a previous read
    ''' set _isNewVersion.
    ''' </summary>
    Protected Sub WriteCalibrationParameters(ByVal cmd As TaskCommand, ByVal CalPar As C312Calibration)
        Dim e As New TaskCommandEventArgs(cmd)
        Dim buffer(0 To 31) As Byte
        If Me._isNewVersion Then
            ReDim buffer(0 To 37)
        End If
        Dim inputVal As C312Calibration = CalPar
        Dim k0 As Byte() = BitConverter.GetBytes(inputVal.K0)
        Dim m0 As Byte() = BitConverter.GetBytes(inputVal.M0)
        Dim p0 As Byte() = BitConverter.GetBytes(inputVal.P0)
        Dim q0 As Byte() = BitConverter.GetBytes(inputVal.Q0)
        Dim k1 As Byte() = BitConverter.GetBytes(inputVal.K1)
        Dim m1 As Byte() = BitConverter.GetBytes(inputVal.M1)
        Dim p1 As Byte() = BitConverter.GetBytes(inputVal.P1)
        Dim q1 As Byte() = BitConverter.GetBytes(inputVal.Q1)
        For i As Integer = 0 To 3
            buffer(i) = k0(i)
            buffer(i + 4) = m0(i)
            buffer(i + 8) = p0(i)
            buffer(i + 12) = q0(i)
            buffer(i + 16) = k1(i)
            buffer(i + 20) = m1(i)
            buffer(i + 24) = p1(i)
            buffer(i + 28) = q1(i)
        Next

        If Me._isNewVersion Then
            For i As Integer = 0 To 5
                ' The six trailing bytes, which carry the flag and date when reading, are sent as
                ' zeros. CalParamsModified and LastOKCalibration from CalPar are not sent.
                buffer(i + 32) = 0
            Next
        End If

        With cmd
            .Args.Clear()
            ' The code comes from WriteCommands for the calibration variable, not from a literal
            ' pair.
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS))
            .Args.Add(buffer)
        End With
        cmd.DriverRequest(e)
    End Sub

    ''' <summary>
    ''' Reads one channel's calibration. Reply byte 0 is the channel and byte 1 is skipped. Four
    ''' coefficients and three readings follow, either as 16-bit values (2.10) or as four-byte
    ''' floats.
    ''' </summary>
    Protected Sub ReadCalibrationParameters2_03(ByVal cmd As TaskCommand, ByVal NumCh As Integer, ByRef CalPar As C312Calibration2_03)
        Dim allPar As New List(Of C312Calibration2_03)
        Dim newCommand(0 To 1) As Byte
        newCommand(1) = 11
        newCommand(0) = 65
        Dim channel(0 To 0) As Byte
        channel(0) = CType(NumCh, Byte)
        cmd.Args.Clear()
        cmd.Args.Add(newCommand)
        cmd.Args.Add(channel)
        Dim args As New TaskCommandEventArgs(cmd)
        cmd.DriverRequest(args)

        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        Dim _pritavik_cal As New C312Calibration2_03()

        With _pritavik_cal

            .Canale = AnswerBytes(0)
            If Me._isVersion2_10 Then
                ' On 2.10 the coefficients are signed 16-bit values in hundredths, so a stored 250
                ' gives K = 2.5 and -150 gives -1.5. The readings are scaled by the channel's
                ' decimals in DecodeInt16ToSingle.
                .K = BitConverter.ToInt16(AnswerBytes, 2) / 100
                .M = BitConverter.ToInt16(AnswerBytes, 4) / 100
                .P = BitConverter.ToInt16(AnswerBytes, 6) / 100
                .Q = BitConverter.ToInt16(AnswerBytes, 8) / 100
                .rawData = DecodeInt16ToSingle(AnswerBytes, 10, .Canale)
                .uncalData = DecodeInt16ToSingle(AnswerBytes, 12, .Canale)
                .calData = DecodeInt16ToSingle(AnswerBytes, 14, .Canale)
            Else
                ' Otherwise every value is a four-byte float, so the block runs from offset 2 to
                ' 29.
                .K = BitConverter.ToSingle(AnswerBytes, 2)
                .M = BitConverter.ToSingle(AnswerBytes, 6)
                .P = BitConverter.ToSingle(AnswerBytes, 10)
                .Q = BitConverter.ToSingle(AnswerBytes, 14)
                .rawData = BitConverter.ToSingle(AnswerBytes, 18)
                .uncalData = BitConverter.ToSingle(AnswerBytes, 22)
                .calData = BitConverter.ToSingle(AnswerBytes, 26)
            End If
        End With
        CalPar = _pritavik_cal
    End Sub

    ''' <summary>
    ''' Reads two bytes at start: unsigned for NTC thermistor channels and signed for others. It
    ''' then divides by 10 to the power of the channel's decimals. For example, 2345 with 2 decimals
    ''' gives 23.45, and -120 with 1 decimal gives -12. _channelInfo must hold type and decimals for
    ''' Ch.
    ''' </summary>
    Protected Function DecodeInt16ToSingle(ByVal b As Byte(), ByVal start As Integer, ByVal Ch As Integer) As Single
        Dim rtn As Single = 0

        If CType(_channelInfo.ChannelType(Ch), AL_DATA_TYPE) = AL_DATA_TYPE.SENSOR_TYPE_NTC_THERMISTOR Then
            rtn = BitConverter.ToUInt16(b, start)
        Else
            rtn = BitConverter.ToInt16(b, start)
        End If

        ' The fault marker is checked before scaling, so it is returned unscaled. Channels with
        ' zero decimals also skip the division.
        If rtn <> PROBE_FAULT_VALUE_INT16 AndAlso _channelInfo.ChannelDecimals(Ch) > 0 Then
            rtn = rtn / CSng(Math.Pow(10, _channelInfo.ChannelDecimals(Ch)))
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Writes one channel's coefficients: byte 0 is the channel, byte 1 stays zero, and K, M, P and
    ''' Q follow. The readings from CalPar are not sent. The code has byte 0 = 66, one above the
    ''' read code 65.
    ''' </summary>
    Protected Sub WriteCalibrationParameters2_03(ByVal cmd As TaskCommand, ByVal NumCh As Integer, ByVal CalPar As C312Calibration2_03)
        Dim buffer(0 To 1) As Byte
        buffer(1) = 11
        buffer(0) = 66
        Dim dati(0 To 17) As Byte
        Dim inputVal As C312Calibration2_03 = CalPar

        dati(0) = NumCh

        If Me._isVersion2_10 Then
            ' ReDim Preserve cuts the array to 10 bytes (0 to 9) and keeps the channel byte
            ' already stored at offset 0.
            ReDim Preserve dati(9)

            ' Each coefficient is scaled by 100 and converted to Int16 with VB rounding, which
            ' rounds ties to even, so K = 0.125 gives 12.5 and is stored as 12. A value above
            ' 327.67 or below -327.68 overflows Int16 and throws OverflowException.
            Dim k As Byte() = BitConverter.GetBytes(CType(inputVal.K * 100, Int16))
            Dim m As Byte() = BitConverter.GetBytes(CType(inputVal.M * 100, Int16))
            Dim p As Byte() = BitConverter.GetBytes(CType(inputVal.P * 100, Int16))
            Dim q As Byte() = BitConverter.GetBytes(CType(inputVal.Q * 100, Int16))
            For i As Integer = 0 To 1
                dati(i + 2) = k(i)
                dati(i + 4) = m(i)
                dati(i + 6) = p(i)
                dati(i + 8) = q(i)
            Next
        Else
            Dim k As Byte() = BitConverter.GetBytes(inputVal.K)
            Dim m As Byte() = BitConverter.GetBytes(inputVal.M)
            Dim p As Byte() = BitConverter.GetBytes(inputVal.P)
            Dim q As Byte() = BitConverter.GetBytes(inputVal.Q)
            For i As Integer = 0 To 3
                dati(i + 2) = k(i)
                dati(i + 6) = m(i)
                dati(i + 10) = p(i)
                dati(i + 14) = q(i)
            Next
        End If

        cmd.Args.Clear()
        cmd.Args.Add(buffer)
        cmd.Args.Add(dati)
        Dim args As New TaskCommandEventArgs(cmd)
        cmd.DriverRequest(args)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
    End Sub

    ''' <summary>
    ''' Reads two four-byte floats from offsets 0 and 4 into Data0 and Data1. Other fields of
    ''' RawSample keep their previous values.
    ''' </summary>
    Protected Sub ReadRawSample(ByVal cmd As TaskCommand, ByRef RawSample As SamplePacketC312)
        Me.SimpleReadRequest(VARS_SM1W.VAR_RAW_SAMPLE, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        With RawSample
            .Data0 = BitConverter.ToSingle(AnswerBytes, 0)
            .Data1 = BitConverter.ToSingle(AnswerBytes, 4)
        End With
    End Sub

    ''' <summary>
    ''' Decodes the reply the same way as ReadRawSample, but for the uncalibrated sample variable.
    ''' </summary>
    Protected Sub ReadUncalSample(ByVal cmd As TaskCommand, ByRef UncalSample As SamplePacketC312)
        Me.SimpleReadRequest(VARS_SM1W.VAR_UNCAL_SAMPLE, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        With UncalSample
            .Data0 = BitConverter.ToSingle(AnswerBytes, 0)
            .Data1 = BitConverter.ToSingle(AnswerBytes, 4)
        End With
    End Sub

    ''' <summary>
    ''' Only the first packet returned by DecodeSamples is used. If none is decoded, Sample keeps
    ''' its previous value, and that is what the log then records.
    ''' </summary>
    Protected Sub ReadSample(ByVal cmd As TaskCommand, ByRef Sample As SamplePacketC312)
        Me.SimpleReadRequest(VARS_SM1W.VAR_SAMPLE, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        Dim ll As List(Of SamplePacketC312) = Me.DecodeSamples(AnswerBytes, False)
        If Not ll Is Nothing AndAlso ll.Count > 0 Then
            Sample = ll(0)
        End If

        ' When logging is on, two lines are appended to a text file in the assembly directory. The
        ' file is named after the grandparent node's address, with "à" replaced by "_" and ":" by
        ' "-". The Error field is printed under the RSSI label.
        If MyBase.Log = True Then
            Dim strLog As String = String.Format("Ricevuto campione realtime da indirizzo {0}", MyBase.Address) & vbCrLf
            strLog &= String.Format("TimeStamp: {0} ; Data0: {1} ; Data1: {2} ; Data2: {3} ; Data3: {4} ; SensotType: {5} ; BatteryLevel: {6} ; RSSI: {7}", _
            Sample.TimeStamp.ToString("dd/MM/yy HH:mm:ss"), Sample.Data0.ToString(), Sample.Data1.ToString(), Sample.Data2.ToString(), Sample.Data3.ToString(), Sample.SensorType.ToString, Sample.BattLevel.ToString, Sample.Error.ToString) & vbCrLf
            MyBase.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory() & "\" & MyBase.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", strLog)
        End If
    End Sub

    ''' <summary>
    ''' Sends a two-byte payload: byte 0 is the real-time channel held on the instance and byte 1 is
    ''' NumCh. The reply is decoded with the 2.10 layout or the older layout.
    ''' </summary>
    Protected Sub ReadSample_03(ByVal cmd As TaskCommand, ByVal NumCh As Byte, ByRef Sample As SamplePacketC312_03)
        Dim newCommand(0 To 1) As Byte
        newCommand(1) = 11
        newCommand(0) = 36
        Dim bytes(1) As Byte
        ' Byte 0 comes from _rtChannel, not from the NumCh argument.
        bytes(0) = Me._rtChannel
        If Me._isVersion2_10 AndAlso Me._rtChannel > 0 Then  'In 2.10-2.16 ch. are 1-based from user's view and 0-based internally
            ' With _rtChannel = 3 on 2.10 the device receives 2. A value of 0 is sent unchanged.
            bytes(0) = Me._rtChannel - 1
        End If
        bytes(1) = NumCh
        cmd.Args.Clear()
        cmd.Args.Add(newCommand)
        cmd.Args.Add(bytes)
        Dim args As New TaskCommandEventArgs(cmd)
        cmd.DriverRequest(args)

        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        If Me._isVersion2_10 Then
            Sample = DecodeSample_10(AnswerBytes)
        Else
            Sample = DecodeSample_03(AnswerBytes)
        End If

        If MyBase.Log = True Then
            Dim strLog As String = String.Format("Ricevuto campione realtime da indirizzo {0}", MyBase.Address) & vbCrLf
            strLog &= String.Format("TimeStamp: {0} ; ", Sample.TimeStamp.ToString("dd/MM/yy HH:mm:ss"))
            ' Log labels start at Sample.Canale and count up, one for each of the NumCanali
            ' entries in Data.
            If Sample.NumCanali > 0 Then
                For k As Integer = 0 To Sample.NumCanali - 1
                    strLog &= String.Format("Canale {0}: {1} ; ", (Sample.Canale + k).ToString, Sample.Data(k).ToString)
                Next
            End If
            strLog &= vbCrLf
            MyBase.LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory() & "\" & MyBase.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", strLog)
        End If
    End Sub

    ''' <summary>
    ''' Adds a third argument here: the read code, a one-byte destination address and a count of 1
    ''' passed as a Byte. Only the first reply byte is kept.
    ''' </summary>
    Protected Sub ReadRSSI(ByVal cmd As TaskCommand, ByRef RSSI As Byte)
        ' An address outside 0 to 255 makes CByte throw OverflowException.
        Dim DesDevice() As Byte = New Byte() {CByte(MyBase.Address)}
        cmd.Args.Clear()
        cmd.Args.Add(Me.ReadCommands(VARS_SM1W.VAR_RSSI))
        cmd.Args.Add(DesDevice)
        cmd.Args.Add(CByte(1))
        Dim args As New TaskCommandEventArgs(cmd)
        cmd.DriverRequest(args)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        RSSI = AnswerBytes(0)
    End Sub

    ''' <summary>
    ''' Any exception from the reset request is discarded, so callers never see a failure from this
    ''' method.
    ''' </summary>
    Protected Sub ResetDevice(ByVal cmd As TaskCommand)
        Try
            Me.SimpleReadRequest(VARS_SM1W.VAR_RESET_DEVICE, cmd)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Both debug toggles are bare read requests for their own variables, and neither looks at the
    ''' reply.
    ''' </summary>
    Protected Sub DebugOn(ByVal cmd As TaskCommand)
        Me.SimpleReadRequest(VARS_SM1W.VAR_DEBUG_ON, cmd)
    End Sub

    Protected Sub DebugOff(ByVal cmd As TaskCommand)
        Me.SimpleReadRequest(VARS_SM1W.VAR_DEBUG_OFF, cmd)
    End Sub

    ''' <summary>
    ''' The reply's first two bytes are read as an unsigned 16-bit value in machine byte order.
    ''' </summary>
    Protected Sub ReadLifeMessageTime(ByVal cmd As TaskCommand, ByRef life As UInt16)
        Me.SimpleReadRequest(VARS_SM1W.VAR_LIFEMESSAGE_TIME, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        life = BitConverter.ToUInt16(AnswerBytes, 0)
    End Sub

    ''' <summary>
    ''' The two-byte array declared here is replaced by the result of GetBytes. On little-endian
    ''' hardware, 300 is sent as 0x2C, 0x01.
    ''' </summary>
    Protected Sub WriteLifeMessageTime(ByVal cmd As TaskCommand, ByVal life As UInt16)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim arrayOptions(0 To 1) As Byte
        arrayOptions = BitConverter.GetBytes(life)
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_LIFEMESSAGE_TIME))
            .Args.Add(arrayOptions)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Only the first byte of the reply is used.
    ''' </summary>
    Protected Sub ReadRecTimeAfterLifeMessage(ByVal cmd As TaskCommand, ByRef life As Byte)
        Me.SimpleReadRequest(VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        life = AnswerBytes(0)
    End Sub

    ''' <summary>
    ''' The payload is the single byte given, so the range is 0 to 255.
    ''' </summary>
    Protected Sub WriteRecTimeAfterLifeMessage(ByVal cmd As TaskCommand, ByVal life As Byte)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim arrayOptions(0 To 0) As Byte
        arrayOptions(0) = life
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE))
            .Args.Add(arrayOptions)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' The reply's first four bytes are read as an unsigned 32-bit value.
    ''' </summary>
    Protected Sub ReadAckRecTimeout(ByVal cmd As TaskCommand, ByRef life As UInt32)
        Me.SimpleReadRequest(VARS_SM1W.VAR_ACK_REC_TIMEOUT, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        life = BitConverter.ToUInt32(AnswerBytes, 0)
    End Sub

    ''' <summary>
    ''' GetBytes gives four bytes in machine byte order. On little-endian hardware, 1000 is sent as
    ''' 0xE8, 0x03, 0x00, 0x00.
    ''' </summary>
    Protected Sub WriteAckRecTimeout(ByVal cmd As TaskCommand, ByVal life As UInt32)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim arrayOptions(0 To 3) As Byte
        arrayOptions = BitConverter.GetBytes(life)
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_ACK_REC_TIMEOUT))
            .Args.Add(arrayOptions)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Decodes 24 bytes. Byte 0 is the type, 1-2 the capacity, 3 the level and 4-5 the voltage.
    ''' Bytes 6-7 are the signed current, 8-9 and 10-11 the min and max voltage, and 12, 16 and 20
    ''' each start a 32-bit value. A shorter reply throws partway, leaving BS partly updated.
    ''' </summary>
    Protected Sub ReadBatteryStatus(ByVal cmd As TaskCommand, ByRef BS As Battery_Status)
        Me.SimpleReadRequest(VARS_SM1W.VAR_BATTERY_STATUS, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        With BS
            .type = AnswerBytes(0)
            .capacity = BitConverter.ToUInt16(AnswerBytes, 1)
            .level = AnswerBytes(3)
            .voltage = BitConverter.ToUInt16(AnswerBytes, 4)
            .current = BitConverter.ToInt16(AnswerBytes, 6)
            .min_voltage = BitConverter.ToUInt16(AnswerBytes, 8)
            .max_voltage = BitConverter.ToUInt16(AnswerBytes, 10)
            .threshold = BitConverter.ToInt32(AnswerBytes, 12)
            .charge = BitConverter.ToInt32(AnswerBytes, 16)
            .average_current = BitConverter.ToInt32(AnswerBytes, 20)
        End With
    End Sub

    ''' <summary>
    ''' The payload is 97 bytes: an options byte, then three 32-byte UTF-8 fields from offsets 1, 33
    ''' and 65. Zero padding stays in the strings as NUL characters.
    ''' </summary>
    Protected Sub ReadPrinterSettings(ByVal cmd As TaskCommand, ByRef PS As PrinterSettingsC312)
        Me.SimpleReadRequest(VARS_SM1W.VAR_PRINTER_SETTINGS, cmd)
        Dim AnswerBytes() As Byte = cmd.RtnArgs(0)
        With PS
            .options = AnswerBytes(0)
            Dim utfEncode As New UTF8Encoding()
            .title = utfEncode.GetString(AnswerBytes, 1, 32)
            .subtitle = utfEncode.GetString(AnswerBytes, 33, 32)
            .footer = utfEncode.GetString(AnswerBytes, 65, 32)
        End With
    End Sub

    ''' <summary>
    ''' Sends the same 97-byte layout that ReadPrinterSettings reads. Before the request it copies
    ''' this variable's ProtocolConfig onto cmd, which most other write methods here do not do.
    ''' </summary>
    Protected Sub WritePrinterSettings(ByVal cmd As TaskCommand, ByVal PS As PrinterSettingsC312)
        Dim tempVARS As VARS_SM1W = VARS_SM1W.VAR_PRINTER_SETTINGS
        Dim args As New TaskCommandEventArgs(cmd)
        Dim arrayOptions(0 To 96) As Byte
        arrayOptions(0) = PS.options
        Dim utfEncode As New UTF8Encoding()
        ' Exactly 32 characters are taken from each string, so a shorter string makes GetBytes
        ' throw. A string whose 32 characters encode to more than 32 bytes runs into the next
        ' field or past the end.
        utfEncode.GetBytes(PS.title, 0, 32, arrayOptions, 1)
        utfEncode.GetBytes(PS.subtitle, 0, 32, arrayOptions, 33)
        utfEncode.GetBytes(PS.footer, 0, 32, arrayOptions, 65)
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_PRINTER_SETTINGS))
            .Args.Add(arrayOptions)
            .ProtocolConfig = _vars.ItemFromID(tempVARS).ProtocolConfig
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Sends 1 to start and 0 otherwise. The command code is a literal pair, but ProtocolConfig is
    ''' taken from the VAR_AVVIO entry.
    ''' </summary>
    Protected Sub WriteAvvio(ByVal cmd As TaskCommand, ByVal avvio As Boolean)
        Dim tempVARS As VARS_SM1W = VARS_SM1W.VAR_AVVIO
        Dim args As New TaskCommandEventArgs(cmd)
        Dim arrayOptions(0 To 0) As Byte
        If avvio = True Then
            arrayOptions(0) = 1
        Else
            arrayOptions(0) = 0
        End If
        'ipotizzo comando generico
        Dim newCommand(0 To 1) As Byte
        ' Unlike the other literal codes in this file, byte 1 here is 0 rather than 11.
        newCommand(0) = 18
        newCommand(1) = 0
        With cmd
            .Args.Clear()
            .Args.Add(newCommand)
            .Args.Add(arrayOptions)
            .ProtocolConfig = _vars.ItemFromID(tempVARS).ProtocolConfig
            .DriverRequest(args)
        End With
    End Sub

#Region "Set Parameters"
    ''' <summary>
    ''' The caller's bytes are sent as they are, so the caller must supply the payload layout the
    ''' device expects.
    ''' </summary>
    Protected Sub WriteMissionAutoParams(ByVal cmd As TaskCommand, ByVal avvio As Byte())
        Dim args As New TaskCommandEventArgs(cmd)
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_MISSION_AUTO_PARAMS))
            .Args.Add(avvio)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' The caller supplies the raw payload, as in WriteMissionAutoParams. No encoding mirrors
    ''' ReadBatteryStatus.
    ''' </summary>
    Protected Sub WriteBatteryStatus(ByVal cmd As TaskCommand, ByVal avvio As Byte())
        Dim args As New TaskCommandEventArgs(cmd)
        With cmd
            .Args.Clear()
            .Args.Add(Me.WriteCommands(VARS_SM1W.VAR_BATTERY_STATUS))
            .Args.Add(avvio)
        End With
        cmd.DriverRequest(args)
    End Sub
#End Region

    ''' <summary>
    ''' StatoDownload is set to waiting before the request, so it stays in that state even if the
    ''' request throws.
    ''' </summary>
    Protected Sub ForceDownload(ByVal cmd As TaskCommand)
        StatoDownload = C312_STATO_DOWNLOAD.SD_WAITING
        Me.SimpleReadRequest(VARS_SM1W.VAR_FORCE_DOWNLOAD, cmd)
    End Sub

    Protected Sub StartCalibration(ByVal cmd As TaskCommand)
        Me.SimpleReadRequest(VARS_SM1W.VAR_START_CALIBRATION, cmd)
    End Sub

    '*****************************************************************************************
    Protected Sub CheckPassword(ByVal cmd As TaskCommand, ByVal pwd_level As Byte, ByVal pwd As String)

        ' Sends an 11-byte payload: byte 0 is the password level and bytes 1 to 10 hold the UTF-8
        ' password, with unused bytes left zero.
        Dim args As New TaskCommandEventArgs(cmd)

        Dim newCommand(1) As Byte
        newCommand(1) = 0
        newCommand(0) = 0 + 11
        Dim Buffer(10) As Byte
        Buffer(0) = pwd_level

        Dim utfEncode As New UTF8Encoding()
        ' The password must encode to at most 10 bytes, or GetBytes throws because the buffer is
        ' too small. A Nothing password throws on Length.
        utfEncode.GetBytes(pwd, 0, pwd.Length, Buffer, 1)

        With cmd
            .Args.Clear()
            .Args.Add(newCommand)
            .Args.Add(Buffer)

            Try

                'effettua la richiesta
                .DriverRequest(args)

            Catch ex As Exception

                ' Only this exact driver message text is turned into a wrong-password error. Every
                ' other exception is rethrown.
                If ex.Message = "Errore di ricezione ACK0 ACK1" Then
                    Throw New Exception("Wrong Password")
                Else
                    Throw ex
                End If
            End Try

        End With
    End Sub

#End Region

End Class
