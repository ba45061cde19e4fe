' Drives one field-device model through the inherited EASYLINK device class. Init fixes the model
' identity and serial framing before base initialisation, and the overrides turn raw reply bytes
' into values. ReadDataloggerTemp walks the device EEPROM chunk by chunk, joins a header chunk and
' its data chunks into one record, and decodes 4-byte PIC floats into timestamped blocks for the
' first and second last-sample variables. The real-time, battery and printer reads each send one
' read request and pick fixed offsets out of the reply in cmd.RtnArgs(0). WritePrinterdata builds
' the same 54-byte printer layout and sends it, and GetLogVar exposes identity fields and queued
' datalogger blocks as serialised bytes.
Imports CALRAVEL.Nodes.Devices.DEVICE_TYPE
Imports CALRAVEL.Nodes.Drivers
Imports ZabutLegacy.Bartimes
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports StruttureDati.Datalogger
Imports StruttureDati.ManageStruct
Imports CommonSM1W
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Devices.Board
Imports CALRAVEL.Exceptions
Imports System.IO.Ports

<Serializable>
Public Class c309TableItem
    Public Num As Byte
    Public day As Byte
    Public hour As Byte
    Public min As Byte
    Public tc As Integer
    Public life As Integer
End Class
<Serializable>
Public Class c309SetupTable
    ''' <summary>
    ''' The list is created with the instance, so a new table starts with an empty Mission list
    ''' rather than Nothing.
    ''' </summary>
    Public Mission As List(Of c309TableItem) = New List(Of c309TableItem)
    Public NumberMission As Byte
    Public State As Byte
    Public NumberSamples As Integer
End Class

Public Class DeviceSM1WC310
    Inherits DeviceSM1WEASYLINK

    ''' <summary>
    ''' Fixes the model identity, picks serial parameters from the port type, and only then calls
    ''' InitBase, so base initialisation sees the new settings.
    ''' </summary>
    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)
        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.NODE_TYPE_DEVICE
        _deviceModel = DEVICE_MODEL_SM1W.DM_C310.ToString
        _enumDeviceModel = Enums.Nodes.Devices.eEnumDeviceModel.EDM_SM1WC310
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim delta As NetConfig
        delta = TheVarAddress.NetConfig
        mFromFile = TheVarAddress.NetConfig.Simulating


        ' Imposto le comm Settings
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PORT_TYPE_SERIAL_RS232 Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PORT_TYPE_WIRELESS) Then

            ' RS232 and wireless ports use 4800 baud, 8 data bits, no parity and one stop bit.
            ' Ethernet uses 9600 baud with the same framing. Any other port type keeps its
            ' existing settings string.
            delta.Port.Settings = (New COMMSettings(4800, 8, Parity.None, StopBits.One).ToString)
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PORT_TYPE_ETHERNET Then
            delta.Port.Settings = (New COMMSettings(9600, 8, Parity.None, StopBits.One).ToString)
        End If

        ' The edited configuration is assigned back to the address before InitBase reads it.
        TheVarAddress.NetConfig = delta

        InitBase(TheParent, TheVarAddress)
        Name = "Smart1 Wired C310" & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Downloads datalogger records. Each record starts with a header chunk and continues with data
    ''' chunks until dataBytes payload bytes are gathered. Short replies of three bytes or fewer are
    ''' control codes that end, extend or restart the read.
    ''' </summary>
    Protected Overrides Sub ReadDataloggerTemp(ByVal cmd As TaskCommand)

        Dim byteLetti() As Byte = Nothing
        ' Holds one record's payload across chunks, 246 bytes.
        Dim DataBuffer(245) As Byte

        Dim time As DateTime
        Dim dt As Double
        Dim numBytes As Byte
        Dim sampleLayout As Byte
        Dim dataBytes As Byte

        Dim DL1 As DLBlock = Nothing
        Dim DL2 As DLBlock = Nothing

        Dim queueTemp As New Queue(Of DLBlock)
        Dim queueHum As New Queue(Of DLBlock)

        Dim lastSampleOffset As Integer


        ' True when the next data chunk is a record header, not a continuation.
        Dim first As Boolean = True

        Dim nextbyte As Boolean = True
        Dim timeWritten As Boolean = False
        ' Chunk index within the current record. It goes back to 0 after each completed record and
        ' on restart.
        Dim currentAddress As Byte = 0

        ' Counts 255 replies. More than 30 aborts the download with an exception.
        Dim pollingInterrupt As Integer = 0
        Dim fine As Boolean = False

        Dim varset As VARS_SM1W = CType(CType(cmd.Var.Address, VarAddress).EnumID, VARS_SM1W)

        ' The first call for any variable other than channel 4 only clears the flag and sets
        ' values for two channels, without reading the device.
        If (Not (varset = VARS_SM1W.VAR_DL_CHANNEL4) AndAlso Me._FirstDowload = True) Then
            Me._FirstDowload = False
            Me.SetVarValuesDL(2)
            Exit Sub
        End If

        While Not (fine)
            ' Once the time has been written, the top-of-loop read is skipped, so label 3 inspects
            ' the reply left in byteLetti by WriteDLTime.
            If Not timeWritten Then
                ReadEEPROM(cmd, nextbyte, currentAddress, byteLetti)
                If CBool(cmd.Cancel.WaitOne(0)) Then
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_COMM_ABORT)
                End If
            End If
            ' Jumps straight to classification so the first reply is checked as a possible control
            ' code before it is treated as data.
            GoTo 3
1:
            If first Then
                Dim year = Now.ToString("yy")
                ' A header month later than the current month belongs to the previous year,
                ' so a January download of December samples lands in the prior year.
                If CInt(byteLetti(1)) > Now.Month Then
                    year = Now.AddYears(-1).ToString("yy")
                End If
                ' Header bytes 0 to 4 are day, month, hour, minute and second. For example,
                ' 15,6,10,30,0 gives 15 June at 10:30:00 of the chosen two-digit year prefixed
                ' with "20".
                time = New DateTime(CInt("20" + year), CInt(byteLetti(1)), CInt(byteLetti(0)), CInt(byteLetti(2)), CInt(byteLetti(3)), CInt(byteLetti(4)))
                ' Byte 5 counts minutes and byte 6 counts hours of the sampling interval. For
                ' example, 5 and 1 give 300 + 3600 = 3900 seconds. An all-zero interval falls back
                ' to 30 seconds.
                dt = (byteLetti(5) * 60 + byteLetti(6) * 3600)
                If dt = 0 Then
                    dt = 30
                End If
                sampleLayout = byteLetti(7)
                dataBytes = byteLetti(8)
                first = False
                numBytes = 0
                ' Payload starts at header byte 9. A 20-byte header chunk copies bytes 9 to 19
                ' into DataBuffer(0 to 10) and leaves numBytes at 11.
                For i = 0 To byteLetti.Length - 10
                    DataBuffer(i) = byteLetti(9 + i)
                Next
                numBytes += byteLetti.Length - 9
                currentAddress += 1
            Else
                For i = 0 To byteLetti.Length - 1
                    DataBuffer(i + numBytes) = byteLetti(i)
                Next
                numBytes += byteLetti.Length

                currentAddress += 1
            End If

            ' A full record has arrived. Reset the chunk state so the next data chunk is read as a
            ' new header, then decode the buffer.
            If numBytes >= dataBytes Then
                numBytes = 0
                first = True
                currentAddress = 0
                ' The first sample carries the header time, and each later sample adds dt seconds.
                Dim ts As Date = time
                If sampleLayout = 1 Then
                    lastSampleOffset = dataBytes - 8
                    DL1 = New DLBlock(time, dt)
                    DL2 = New DLBlock(time, dt)
                    ' With dataBytes = 32 the loop runs for j = 0, 8, 16, 24, giving four sample
                    ' pairs; below 8 it runs zero times and no block is queued.
                    For j = 0 To lastSampleOffset Step 8
                        ' Layout 1 stores 8 bytes per sample: temperature float at offset j and
                        ' humidity float at j+4.
                        Dim rawdata1(3) As Byte
                        Dim rawdata2(3) As Byte
                        For k = 0 To 3
                            rawdata1(k) = DataBuffer(j + k)
                            rawdata2(k) = DataBuffer(j + k + 4)

                        Next
                        Dim t As Single
                        Dim h As Single
                        t = PicFloattoPC(rawdata1)
                        h = PicFloattoPC(rawdata2)

                        DL1.Enqueue(New DLEntry(ts, t))
                        DL2.Enqueue(New DLEntry(ts, h))

                        ts = ts.AddSeconds(dt)
                    Next
                    If (lastSampleOffset >= 0) Then
                        ' With no file name, blocks go straight to the last-sample variables.
                        ' Otherwise they are collected in the local queues.
                        If Me.mFileName = "" Then
                            DirectCast(Me._vars.ItemFromID(Enums.Nodes.Devices.eVarBaseUID.VAR_LASTSAMPLEL1), iVarToDriver).EnqueueDataLoggerBlock(DL1)
                            DirectCast(Me._vars.ItemFromID(Enums.Nodes.Devices.eVarBaseUID.VAR_LASTSAMPLEL2), iVarToDriver).EnqueueDataLoggerBlock(DL2)
                        Else
                            queueTemp.Enqueue(DL1)
                            queueHum.Enqueue(DL2)
                        End If

                        DL1 = New DLBlock(time, dt)
                        DL2 = New DLBlock(time, dt)
                    End If

                Else ' tanto la grammatica e' Hum
                    ' The other layouts store one 4-byte float per sample. With dataBytes = 12 the
                    ' loop runs for j = 0, 4 and 8, giving three samples.
                    lastSampleOffset = dataBytes - 4
                    DL1 = New DLBlock(time, dt)
                    For j = 0 To lastSampleOffset Step 4
                        Dim rawdata1(3) As Byte
                        For k = 0 To 3
                            rawdata1(k) = DataBuffer(j + k)
                        Next

                        Dim h As Single

                        h = PicFloattoPC(rawdata1)
                        DL1.Enqueue(New DLEntry(ts, h))
                        ts = ts.AddSeconds(dt)
                    Next

                    If (lastSampleOffset >= 0) Then
                        If Me.mFileName = "" Then
                            DirectCast(Me._vars.ItemFromID(Enums.Nodes.Devices.eVarBaseUID.VAR_LASTSAMPLEL1), iVarToDriver).EnqueueDataLoggerBlock(DL1)
                        Else
                            queueTemp.Enqueue(DL1)
                        End If
                        DL1 = New DLBlock(time, dt)
                    End If
                End If
            End If
            ' nextbyte = False asks for the following chunk at currentAddress rather than starting
            ' over.
            ReadEEPROM(cmd, False, currentAddress, byteLetti)

            If CBool(cmd.Cancel.WaitOne(0)) Then
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_COMM_ABORT)
            End If

            'While lunghezza vettore >3 vuolsidire che C o' stato letto almeno 4 volte
            'Quindi il numero nel vettore sono valori e non COMANDI
            'Alla fine il vettore contiene il comando
3:
            ' Longer replies are data and jump back to label 1. A reply of three bytes or fewer
            ' ends the loop unless a code below sets fine back to False. Two- and three-byte
            ' replies always end it.
            If byteLetti.Length <= 3 Then
                fine = True
                If byteLetti.Length = 1 Then
                    Select Case byteLetti(0)
                        Case 201 'cmd Read End ID 201 Sent End of Read
                            ' End of read. For variables other than channel 4, the download time
                            ' is written and the loop continues once more to classify the device's
                            ' answer.
                            If varset <> VARS_SM1W.VAR_DL_CHANNEL4 Then
                                WriteDLTime(Date.Now, cmd, byteLetti)
                                fine = False
                                timeWritten = True
                            Else
                                fine = True

                            End If


                        Case 202 'Cmd Read Number Record 202 Sent Number of BYTES to be read
                            'Nel vettore lo ha gia'
                            fine = True
                        Case 255 'Cmd Read
                            pollingInterrupt += 1
                            ' The 31st 255 reply throws.
                            If pollingInterrupt > 30 Then
                                Throw New Exception("Too Many Polling Interrupts")
                            End If
                            ' A 255 reply after the time write ends the download. Before it,
                            ' indices are reset and the whole read restarts from a header after
                            ' WAITING_TIME.
                            If timeWritten Then

                                fine = True


                            Else
                                'razzo gli indici e quelli che devo interrogare Azzeri
                                nextbyte = True
                                fine = False
                                first = True
                                currentAddress = 0

                                System.Threading.Thread.Sleep(WAITING_TIME)

                            End If

                    End Select
                End If
            Else
                GoTo 1
            End If

        End While

        ' Layout 1 sets values for two channels, and layouts 2 and 3 for one. Any other layout
        ' value, including 0 when no header was read, sets nothing.
        Select Case sampleLayout
            Case 1
                Me.SetVarValuesDL(2)
            Case 2, 3
                Me.SetVarValuesDL(1)
        End Select

        If CBool(cmd.Cancel.WaitOne(0)) Then
            Throw New CALRAVELException(CALRAVEL_ERR.ERR_COMM_ABORT)
        End If
    End Sub

    ''' <summary>
    ''' Reply layout: floats at 0, 4 and 8 for Data0, Data1 and PT100, state at 12, a 16-bit value
    ''' at 13 to 14, First at 15, and NegOffset at 17 when present. Byte 16 is not read.
    ''' </summary>
    Protected Overrides Sub ReadRealTimeEL(ByVal cmd As TaskCommand, ByRef rt As RealTimeEL)
        Dim rawdata1(3) As Byte
        Dim rawdata2(3) As Byte
        Dim rawdata3(3) As Byte

        Dim i As Integer

        SimpleReadRequest(VARS_SM1W.VAR_REALTIME_PARAMS, cmd)
        Dim result() As Byte = CType(cmd.RtnArgs(0), Byte())


        For i = 0 To 3

            rawdata1(i) = result(i)
            rawdata2(i) = result(4 + i)
            rawdata3(i) = result(8 + i)
        Next

        With rt
            .State = result(12)
            ' Low byte first. For example, 0x10 and 0x02 give 16 + 2 × 256 = 528.
            .LastSample.Data2 = result(13) + result(14) * 256
            .First = result(15)

            ' Shorter replies leave NegOffset at whatever rt already held.
            If result.Length > 17 Then
                .NegOffset = result(17)
            End If
            .LastSample.Data0 = PicFloattoPC(rawdata1)
            .LastSample.Data1 = PicFloattoPC(rawdata2)
            .PT100 = PicFloattoPC(rawdata3)
        End With


    End Sub

    ''' <summary>
    ''' Battery tension is the PIC float in the first four reply bytes.
    ''' </summary>
    Protected Overrides Sub Readbattery(ByVal cmd As TaskCommand, ByRef tension As Single)

        Dim rawdata(3) As Byte
        Dim i As Integer

        SimpleReadRequest(VARS_SM1W.VAR_CURRENT, cmd)
        Dim result() As Byte = CType(cmd.RtnArgs(0), Byte())

        For i = 0 To 3
            rawdata(i) = result(i)
        Next

        tension = PicFloattoPC(rawdata)

    End Sub

    ''' <summary>
    ''' Reply layout: four threshold floats in bytes 0 to 15, two 15-character texts at 16 and 31,
    ''' and eight enable flags in bytes 46 to 53.
    ''' </summary>
    Protected Overrides Sub ReadPrinterdata(ByVal cmd As TaskCommand, ByRef Pr As ELPrinter)

        Dim rawdata1(3) As Byte
        Dim rawdata2(3) As Byte
        Dim rawdata3(3) As Byte
        Dim rawdata4(3) As Byte
        Dim rawTextByte1(15) As Byte
        Dim rawTextByte2(15) As Byte


        Dim i As Integer

        SimpleReadRequest(VARS_SM1W.VAR_OUT_PARAMS, cmd)
        Dim result() As Byte = CType(cmd.RtnArgs(0), Byte())

        For i = 0 To 3
            rawdata1(i) = result(i)
            rawdata2(i) = result(4 + i)
            rawdata3(i) = result(8 + i)
            rawdata4(i) = result(12 + i)
        Next

        For i = 0 To 14
            rawTextByte1(i) = result(16 + i)
            rawTextByte2(i) = result(31 + i)
            ' Characters are appended, so any text already in Pr comes before the device text.
            Pr.Text1 += Chr(rawTextByte1(i))
            Pr.Text2 += Chr(rawTextByte2(i))
        Next
        Pr.Tmax_en = result(46)
        Pr.Tmax_led_en = result(47)
        Pr.Tmin_en = result(48)
        Pr.Tmin_led_en = result(49)
        Pr.Hmax_en = result(50)
        Pr.Hmax_led_en = result(51)
        Pr.Hmin_en = result(52)
        Pr.Hmin_led_en = result(53)
        With Pr
            .Threshold.Dato0Al1 = PicFloattoPC(rawdata1)
            .Threshold.Dato1Al1 = PicFloattoPC(rawdata2)
            .Threshold.Dato0Al2 = PicFloattoPC(rawdata3)
            .Threshold.Dato1Al2 = PicFloattoPC(rawdata4)
        End With

    End Sub
    ''' <summary>
    ''' Builds the 54-byte buffer in the same layout ReadPrinterdata decodes and sends it as a write
    ''' of the output parameters.
    ''' </summary>
    Protected Overrides Sub WritePrinterdata(ByVal cmd As TaskCommand, ByRef Pr As ELPrinter)
        Dim ea As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim result(53) As Byte
        Dim rawdata1(4) As Byte
        Dim rawdata2(4) As Byte
        Dim rawdata3(4) As Byte
        Dim rawdata4(4) As Byte
        Dim rawTextByte1(14) As Byte
        Dim rawTextByte2(14) As Byte

        Dim TextByte1 As String
        Dim TextByte2 As String
        Dim i As Integer

        ' Only the first four bytes of each converted float are copied into the buffer.
        SinglePCtoPicFloat(Pr.Threshold.Dato0Al1, rawdata1)
        SinglePCtoPicFloat(Pr.Threshold.Dato1Al1, rawdata2)
        SinglePCtoPicFloat(Pr.Threshold.Dato0Al2, rawdata3)
        SinglePCtoPicFloat(Pr.Threshold.Dato1Al2, rawdata4)

        For i = 0 To 3
            result(i) = rawdata1(i)
            result(4 + i) = rawdata2(i)
            result(8 + i) = rawdata3(i)
            result(12 + i) = rawdata4(i)
        Next


        TextByte1 = Me.FillText(Pr.Text1)
        TextByte2 = Me.FillText(Pr.Text2)
        ' Indexes 0 to 14 of each FillText result, so the result must have at least 15 characters.
        For i = 0 To 14
            rawTextByte1(i) = Asc(TextByte1(i))
            rawTextByte2(i) = Asc(TextByte2(i))
            result(16 + i) = rawTextByte1(i)
            result(31 + i) = rawTextByte2(i)
        Next
        result(46) = Pr.Tmax_en
        result(47) = Pr.Tmax_led_en
        result(48) = Pr.Tmin_en
        result(49) = Pr.Tmin_led_en
        result(50) = Pr.Hmax_en
        result(51) = Pr.Hmax_led_en
        result(52) = Pr.Hmin_en
        result(53) = Pr.Hmin_led_en

        ' Args is cleared first so the request carries only the write command and the buffer, in
        ' that order.
        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
                .Add(result)
            End With
            .DriverRequest(ea)
        End With

    End Sub
    ''' <summary>
    ''' Returns logging values by name, and Nothing for unknown names.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object


        Select Case Name
            Case "FromFile"
                Return mFromFile
            Case "Trigger"
                Return Trigger
            Case "SerialNumber"
                Return SerialNumber
            Case "DeviceModel"
                Return "SM1WC310"
            Case "AddressDriver"
                Return MyBase.Address
            Case "Temperature"
                Dim blocks As New List(Of DLBlock)
                Dim Datalogger As Var = Me._vars.ItemFromID(Enums.Nodes.Devices.eVarBaseUID.VAR_LASTSAMPLEL1)
                ' Collects blocks by calling Dequeue for as long as Read returns True, then
                ' serialises the whole list as one byte array.
                While Datalogger.Datalogger.Blocks.Read()
                    blocks.Add(Datalogger.Datalogger.Blocks.Dequeue)
                End While
                Return BinSerializeEx.ObjectToBytes(blocks)

            Case "Humidity"
                Dim blocks As New List(Of DLBlock)
                Dim Datalogger As Var = Me._vars.ItemFromID(Enums.Nodes.Devices.eVarBaseUID.VAR_LASTSAMPLEL2)
                While Datalogger.Datalogger.Blocks.Read()
                    blocks.Add(Datalogger.Datalogger.Blocks.Dequeue)
                End While
                Return BinSerializeEx.ObjectToBytes(blocks)
        End Select

        Return Nothing


    End Function

End Class
