' Drives a C118 sensor on the Smart1 wired bus. It declares the device variables, turns read and
' write requests on them into queued tasks, and runs each task by building a binary request for
' the driver and decoding the byte array it returns. ReadVar and WriteVar accept only listed
' variables and enqueue a TaskSM1W; when the task runs, NetRequest picks a Get/Set/Read/Write
' helper by action and variable, then publishes the decoded value through
' SetVarValueByNetRequestEx. Each helper clears the command's Args, adds a two-byte command array
' and an optional payload, calls DriverRequest and reads the reply from RtnArgs(0). The cached
' systemInfo object is shared state: firmware, serial and system-info reads refresh it, the
' sensor-type write sets its channel count, and the sensor-type read depends on that count.
Imports System.Text
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Stregatto
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon.BinSerializeEx
Imports CALRAVEL.Smart1.Wired.WrapperLib.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Exceptions

Public Class DeviceSM1WC118
    Inherits DeviceSM1W

    ''' <summary>
    ''' Last known system information, shared across NetRequest branches. Firmware and serial reads
    ''' patch it and republish VAR_SYSTEM_INFO, a system-info read replaces it, and a sensor-type
    ''' write sets Channels. The sensor-type read uses Channels as its loop bound, and GetLogVar
    ''' reads HardwareVersion from here. Until one of those operations runs, the fields hold
    ''' whatever a new C118SystemInfo starts with.
    ''' </summary>
    Protected systemInfo As New C118SystemInfo

    ''' <summary>
    ''' One-based default channel for calibration reads. NetRequest subtracts one before sending it,
    ''' so the default 1 asks the device for channel index 0. SetLogVar can change it under the name
    ''' "_calChannel".
    ''' </summary>
    Protected _calChannel As Byte = 1

    ''' <summary>
    ''' Tells the scheduler whether two read tasks can be served by one another. Two reads of the
    ''' same variable are linked. So are any two reads drawn from datalogger channels 1 to 5 and
    ''' VAR_SAMPLE, because NetRequest answers each of those with a single sample request that
    ''' publishes the packet and every channel value. Writes and mixed actions are never linked. For
    ''' example, VAR_DL_CHANNEL2 with VAR_SAMPLE gives True, while VAR_DL_CHANNEL2 with VAR_ADDRESS
    ''' gives False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READ, TASK_ACTION.ASYNC_READ
                ' actions
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ, TASK_ACTION.ASYNC_READ
                        Dim v1 As VARS_SM1W = task1.Command.Var.Address.EnumID
                        Dim v2 As VARS_SM1W = task2.Command.Var.Address.EnumID
                        If v1 = v2 Then Return True
                        ' AndAlso binds tighter than OrElse, so this reads as (v1 within
                        ' CHANNEL1..CHANNEL5) or (v1 is VAR_SAMPLE). The range test depends on the
                        ' channel enum values being contiguous and ascending.
                        If v1 >= VARS_SM1W.VAR_DL_CHANNEL1 AndAlso v1 <= VARS_SM1W.VAR_DL_CHANNEL5 OrElse v1 = VARS_SM1W.VAR_SAMPLE Then
                            If v2 >= VARS_SM1W.VAR_DL_CHANNEL1 AndAlso v2 <= VARS_SM1W.VAR_DL_CHANNEL5 OrElse v2 = VARS_SM1W.VAR_SAMPLE Then
                                Return True
                            End If
                        End If
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Accepts a read only for the listed variables and queues it as a normal-priority TaskSM1W.
    ''' VAR_PRESSURE is write-only here. VAR_MODEL has a branch in NetRequest but is not in this
    ''' list, so it is rejected.
    ''' </summary>
    Protected Overrides Function ReadVar(var As Var, args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim t As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, _
                 VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_RELE_1, _
                 VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, _
                 VARS_SM1W.VAR_ADDRESS, _
                 VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, _
                 VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4, _
                 VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_SENSOR_TYPE, _
                 VARS_SM1W.VAR_SAMPLE, _
                 VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_SYSTEM_INFO, _
                 VARS_SM1W.VAR_FORMULA_PARAMS, VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                ' The task is bound to the driver of this device's parent's parent and to this
                ' device; TaskAdd returns the async handle the caller waits on.
                t = New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(t, TASK_PRIORITY.NORMAL)
            Case Else
                ' Any other variable fails with NOTFOUND before anything is queued.
                Throw New CALRAVELException(CALRAVEL_ERR.NOTFOUND, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Write counterpart of ReadVar: only the listed variables are queued as WRITE tasks with the
    ''' caller's args, which NetRequest later takes from cmd.Args(0). VAR_FIRMWARE_VERSION,
    ''' VAR_SYSTEM_INFO, VAR_SAMPLE and the channel variables are not writable and end in the
    ''' NOTFOUND exception.
    ''' </summary>
    Protected Overrides Function WriteVar(var As Var, args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim t As TaskSM1W
        Select Case var.Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_RELE_1, _
                VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CALIBRATION_PARAMS, _
                VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, _
                VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_PASSWORD, _
                VARS_SM1W.VAR_FORMULA_PARAMS, VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                t = New TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(t, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NOTFOUND, "WriteVar - invalid variable")
        End Select
    End Function

    ''' <summary>
    ''' The override ignores variable changes for this model.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs one queued task against the device. For reads it calls the matching helper, which
    ''' performs the driver exchange and decodes the reply, then stores the result on cmd.Var;
    ''' several branches also publish derived values on other variables so related variables stay in
    ''' step. For writes it takes the new value from cmd.Args(0), sends it and, once the request
    ''' returns, echoes it back as the variable's value. Helpers overwrite cmd.Args with the wire
    ''' request, so every write branch copies its argument into a local first. Unknown actions or
    ''' variables raise NOTFOUND.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command

        Select Case cmd.Action

            Case TASK_ACTION.READ, TASK_ACTION.ASYNC_READ

                Select Case cmd.Var.Address.EnumID

                    ' The model string comes from the base-class helper and is published
                    ' unchanged.
                    Case VARS_SM1W.VAR_MODEL
                        Dim val As String = String.Empty
                        ' ------------------------------------------------
                        ReadModel(cmd, val)
                        SetVarValueByNetRequestEx(cmd.Var, val)

                    ' The base helper returns the firmware version in w and the hardware version
                    ' in i. Both are copied into the cache, which is then republished so
                    ' VAR_SYSTEM_INFO matches VAR_FIRMWARE_VERSION.
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim w As String = String.Empty
                        Dim i As String = String.Empty
                        ReadFirmware(cmd, w, i)
                        systemInfo.HardwareVersion = i
                        systemInfo.FirmwareVersion = w
                        SetVarValueByNetRequestEx(cmd.Var, w)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SYSTEM_INFO, systemInfo)

                    ' Follows the firmware branch: the serial number goes into the cache, and both
                    ' the serial variable and VAR_SYSTEM_INFO are refreshed.
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim val As String = String.Empty
                        ' ------------------------------------------------
                        ReadSerialNumber(cmd, val)
                        systemInfo.SerialNumber = val
                        SetVarValueByNetRequestEx(cmd.Var, val)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SYSTEM_INFO, systemInfo)

                    ' The address is the first reply byte, so the published value lies between 0
                    ' and 255.
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim addr As Integer = 0
                        ' ------------------------------------------------
                        ReadAddr(cmd, addr)
                        SetVarValueByNetRequestEx(cmd.Var, addr)

                    ' A fresh object is filled and replaces the cache wholesale. Firmware and
                    ' serial variables are then republished from it so all three agree. The
                    ' hardware version has no variable of its own and lives only in the cache.
                    Case VARS_SM1W.VAR_SYSTEM_INFO
                        Dim si As New C118SystemInfo
                        ' ------------------------------------------------
                        ReadSystemInfo(cmd, si)
                        systemInfo = si
                        SetVarValueByNetRequestEx(cmd.Var, si)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_FIRMWARE_VERSION, systemInfo.FirmwareVersion)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, systemInfo.SerialNumber)
                        ' ---
                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        ' Collects settings for up to systemInfo.Channels channels, asking for
                        ' zero-based indices 0, 1, and so on. The loop stops at the first channel
                        ' reporting NO_SENSOR: with Channels = 4 and index 2 empty, only indices 0
                        ' and 1 are returned. If Channels is 0, because nothing has set it yet, an
                        ' empty array is published with no device traffic.
                        Dim chSettings As New List(Of C118ChannelSettings)
                        ' ------------------------------------------------
                        If systemInfo.Channels > 0 Then
                            For i As Integer = 1 To systemInfo.Channels
                                Dim chset As New C118ChannelSettings
                                GetChannelSettings(cmd, CByte(i - 1), chset)
                                If chset.type = SENSOR_TYPE_C118.NO_SENSOR Then
                                    Exit For
                                Else
                                    chSettings.Add(chset)
                                End If
                            Next
                        End If
                        SetVarValueByNetRequestEx(cmd.Var, chSettings.ToArray)

                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' Two outputs are fetched, by zero-based index 0 and 1, into a two-element
                        ' array.
                        Dim outSettings(1) As C118OutputSettings
                        ' ------------------------------------------------
                        For i As Integer = 0 To 1
                            Dim ou As New C118OutputSettings
                            GetOutputSettings(cmd, CByte(i), ou)
                            outSettings(i) = ou
                        Next
                        SetVarValueByNetRequestEx(cmd.Var, outSettings)

                    ' Whichever of these variables triggered the read, one sample request is
                    ' issued. The full packet is stored on the requested variable, and each
                    ' decoded channel value is also pushed onto its datalogger channel variable.
                    ' This is what lets ReadTasksAreLinked treat these reads as interchangeable.
                    Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, _
                         VARS_SM1W.VAR_DL_CHANNEL3, VARS_SM1W.VAR_DL_CHANNEL4, _
                         VARS_SM1W.VAR_DL_CHANNEL5, VARS_SM1W.VAR_SAMPLE
                        Dim Sample As New SamplePacketC118
                        ' ------------------------------------------------
                        ReadSample(cmd, Sample)
                        SetVarValueByNetRequestEx(cmd.Var, Sample)
                        If Sample.NumCanali > 0 Then
                            For ci As Integer = 0 To Sample.NumCanali - 1
                                ' Channel variables are addressed by offset from VAR_DL_CHANNEL1:
                                ' with NumCanali = 3, Data(0), Data(1) and Data(2) go to channels
                                ' 1, 2 and 3.
                                SetVarValueByNetRequestEx(CShort(VARS_SM1W.VAR_DL_CHANNEL1 + ci), Sample.Data(ci))
                            Next
                        End If

                    ' The formula record is decoded entirely by GetFormulaParameters and published
                    ' as one object.
                    Case VARS_SM1W.VAR_FORMULA_PARAMS
                        Dim param As New C118PortataVolumetrica
                        ' ------------------------------------------------
                        GetFormulaParameters(cmd, param)
                        SetVarValueByNetRequestEx(cmd.Var, param)

                    Case VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                        Dim param As New C118PortataNormalizzata
                        ' ------------------------------------------------
                        GetPortataNormalizzata(cmd, param)
                        SetVarValueByNetRequestEx(cmd.Var, param)

                    ' Chooses which channel's calibration to read. By default it is the one-based
                    ' _calChannel converted to zero-based. A first task argument overrides it and
                    ' is sent unchanged. With _calChannel = 2 and no args the device is asked for
                    ' index 1; with Args(0) = 0 it is asked for index 0.
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim cchannel As Integer = _calChannel
                        cchannel -= 1
                        If cmd.Args IsNot Nothing AndAlso cmd.Args.Count > 0 Then cchannel = CInt(cmd.Args(0))
                        Dim param As New C118CalibrationParameters
                        ' ------------------------------------------------
                        ReadCalibrationParameters(cmd, cchannel, param)
                        SetVarValueByNetRequestEx(cmd.Var, param)

                    ' The passwords come back as two fixed ten-character fields decoded by
                    ' GetPasswords.
                    Case VARS_SM1W.VAR_PASSWORD
                        Dim pwd As New C118Passwords
                        ' ------------------------------------------------
                        GetPasswords(cmd, pwd)
                        SetVarValueByNetRequestEx(cmd.Var, pwd)

                    ' VAR_RELE_1 is backed by the single byte read by GetEnOut2.
                    Case VARS_SM1W.VAR_RELE_1
                        Dim en As Byte
                        ' ------------------------------------------------
                        GetEnOut2(cmd, en)
                        SetVarValueByNetRequestEx(cmd.Var, en)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NOTFOUND, "undefined Var")

                End Select

            ' Write branches convert cmd.Args(0) to the expected type implicitly, so an argument
            ' of the wrong type raises an invalid-cast error before any request is sent.
            Case TASK_ACTION.WRITE

                Select Case cmd.Var.Address.EnumID

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' In simulation mode the serial write is skipped entirely and the variable
                        ' keeps its value.
                        If cmd.Var.Address.NetConfig.Simulating = False Then
                            Dim val As String = cmd.Args(0).ToString
                            ' ------------------------------------------------
                            WriteSerialNumber(cmd, val)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, val)
                        End If

                    ' If the write throws and the read-back inside WriteAddr also fails, WriteAddr
                    ' returns normally, and the new address is still published here.
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim addr As Integer = cmd.Args(0)
                        WriteAddr(cmd, addr)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, addr)

                    ' Writes the caller's channel list to consecutive zero-based indices, then
                    ' writes a default-constructed record at index c.Length. With three channels,
                    ' indices 0, 1 and 2 get the settings and index 3 gets the empty record.
                    Case VARS_SM1W.VAR_SENSOR_TYPE
                        Dim c As C118ChannelSettings() = cmd.Args(0)
                        ' ------------------------------------------------
                        For i As Integer = 1 To c.Length
                            SetChannelSettings(cmd, CByte(i - 1), c(i - 1))
                        Next
                        'set last ch nothing
                        Dim empty As New C118ChannelSettings
                        SetChannelSettings(cmd, CByte(c.Length), empty)
                        SetVarValueByNetRequestEx(cmd.Var, c)
                        ' The cached channel count follows the written list, so the next
                        ' sensor-type read loops over the right number of channels. The updated
                        ' cache is republished.
                        systemInfo.Channels = CByte(c.Length)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SYSTEM_INFO, systemInfo)

                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' Indices 0 and 1 are always sent, so the argument array must hold at
                        ' least two records.
                        Dim c As C118OutputSettings() = cmd.Args(0)
                        ' ------------------------------------------------
                        For i As Integer = 0 To 1
                            SetOutputSettings(cmd, CByte(i), c(i))
                        Next
                        SetVarValueByNetRequestEx(cmd.Var, c)

                    ' Pressure zeroing is a command with no payload; afterwards the variable is
                    ' set to the byte 0.
                    Case VARS_SM1W.VAR_PRESSURE
                        SetZeroPressure(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, CByte(0))

                    Case VARS_SM1W.VAR_FORMULA_PARAMS
                        Dim c As C118PortataVolumetrica = cmd.Args(0)
                        ' ------------------------------------------------
                        SetFormulaParameters(cmd, c)
                        SetVarValueByNetRequestEx(cmd.Var, c)

                    Case VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                        Dim c As C118PortataNormalizzata = cmd.Args(0)
                        ' ------------------------------------------------
                        SetPortataNormalizzata(cmd, c)
                        SetVarValueByNetRequestEx(cmd.Var, c)

                    ' The calibration record carries its own one-based channel number, which is
                    ' converted to the zero-based index the device expects: Canale = 1 writes
                    ' index 0. Only K, M, P and Q are sent; the record's measured fields are
                    ' published back but not written.
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim c As C118CalibrationParameters = cmd.Args(0)
                        Dim cchannel As Integer = c.Canale
                        cchannel -= 1
                        ' ------------------------------------------------
                        WriteCalibrationParameters(cmd, cchannel, c)
                        SetVarValueByNetRequestEx(cmd.Var, c)

                    Case VARS_SM1W.VAR_PASSWORD
                        Dim c As C118Passwords = cmd.Args(0)
                        ' ------------------------------------------------
                        SetPasswords(cmd, c)
                        SetVarValueByNetRequestEx(cmd.Var, c)

                    Case VARS_SM1W.VAR_RELE_1
                        Dim en As Byte = cmd.Args(0)
                        ' ------------------------------------------------
                        SetEnOut2(cmd, en)
                        SetVarValueByNetRequestEx(cmd.Var, en)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.NOTFOUND, "Net Request undefined Var")

                End Select

            ' Only READ, ASYNC_READ and WRITE are handled.
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.NOTFOUND, "undefined Action")

        End Select

    End Sub

    ''' <summary>
    ''' Requests the system-information block through the base helper and decodes it by fixed
    ''' offsets. Bytes 0–1 are firmware, 2–3 hardware, 4 address, 5–14 serial characters, 15 sensor
    ''' type, 16 channel count, 17 VisNorm and 18 VisOut2, so the reply needs at least 19 bytes.
    ''' Versions are rendered as two numbers joined by a dot: bytes 2 and 5 give "2.5".
    ''' </summary>
    Protected Sub ReadSystemInfo(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal si As C118SystemInfo)
        SimpleReadRequest(VARS_SM1W.VAR_SYSTEM_INFO, cmd)
        ' -----------------------------------------------------------------------
        If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = CType(New Byte() {0}, Object)
        Dim res() As Byte = CType(cmd.RtnArgs(0), Byte())
        ' -----------------------------------------------------------------------
        si.FirmwareVersion = res(0).ToString & "." & res(1).ToString
        si.HardwareVersion = res(2).ToString & "." & res(3).ToString
        si.Address = res(4)
        Dim sn As String
        sn = String.Empty
        ' Bounds 5 to 14 inclusive give ten serial characters, each byte mapped to one character
        ' by Chr.
        For i As Integer = 5 To 15 - 1
            sn &= Chr(res(i))
        Next
        si.SerialNumber = sn
        si.SensorType = res(15)
        si.Channels = res(16)
        si.VisNorm = res(17)
        si.VisOut2 = res(18)
    End Sub

    ''' <summary>
    ''' Reads the address variable through the base helper and returns the first reply byte through
    ''' Addr.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Addr As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Addr = res(0)
    End Sub
    ''' <summary>
    ''' Sends the address write with the new value as a single byte. Values outside 0–255 fail the
    ''' byte conversion before anything is sent. If the driver call throws, the address is read back
    ''' from the device. When that read succeeds, the original exception is rethrown; when it also
    ''' fails, both errors are dropped and the method returns normally.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Addr As Integer)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim data(0) As Byte
        data(0) = Addr
        With cmd
            .Args.Clear()
            .Args.Add(WriteCommands(VARS_SM1W.VAR_ADDRESS)) ' variabile
            .Args.Add(data) ' dati
            Try
                .DriverRequest(args)
            Catch ex As Exception
                Dim re As Boolean = False
                Try
                    ReadAddr(cmd, Addr)
                    re = True
                Catch exx As Exception
                End Try
                If re Then Throw ex
            End Try
        End With
    End Sub
    ''' <summary>
    ''' Requests one channel's settings with command code 16, sending the zero-based channel index
    ''' as payload. It decodes the 40-byte reply as follows: byte 0 channel, 1 type, 2 inputNumber,
    ''' 3–22 a 20-byte name, 23–38 the floats minValue, maxValue, minValueRid and maxValueRid, and
    ''' 39 ana_input. The name is not trimmed, so padding bytes in the reply stay in the string.
    ''' </summary>
    Protected Sub GetChannelSettings(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Byte, ByRef ChannelSettings As C118ChannelSettings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        ' Command codes travel as a two-byte array with the code in element 0. Element 1 is 0 for
        ' every request here except the two password requests.
        com(0) = 16
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .Args.Add(New Byte() {NumCh})
            .DriverRequest(args)
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Dim chs As New C118ChannelSettings
        chs.canale = res(0)
        chs.type = res(1)
        chs.inputNumber = res(2)
        ' Code page 28591 is ISO-8859-1, which maps each byte to exactly one character, so 20
        ' bytes always decode to 20 characters.
        Dim iso_8859_1 As Encoding = Encoding.GetEncoding(28591)
        Dim nome As String = iso_8859_1.GetString(res, 3, 20)
        chs.name = nome
        ' Each float takes four bytes and is decoded in the host's byte order.
        chs.minValue = System.BitConverter.ToSingle(res, 23)
        chs.maxValue = System.BitConverter.ToSingle(res, 27)
        chs.minValueRid = System.BitConverter.ToSingle(res, 31)
        chs.maxValueRid = System.BitConverter.ToSingle(res, 35)
        chs.ana_input = res(39)
        ChannelSettings = chs
    End Sub
    ''' <summary>
    ''' Inverse of GetChannelSettings: packs NumCh and the record into the same 40-byte layout and
    ''' sends it with command code 17. The record's canale field is not sent; NumCh takes its place
    ''' in byte 0. Names longer than 20 characters are cut to 20, and shorter names leave the
    ''' remaining name bytes at zero.
    ''' </summary>
    Protected Sub SetChannelSettings(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Byte, ByVal ChannelSettings As C118ChannelSettings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim outData(39) As Byte
        With ChannelSettings
            outData(0) = NumCh
            outData(1) = .type
            outData(2) = .inputNumber
            Dim iso_8859_1 As Encoding = Encoding.GetEncoding(28591)
            ' An empty name skips encoding, leaving all 20 name bytes at zero.
            If .name.Length > 0 Then _
                iso_8859_1.GetBytes(.name, 0, Math.Min(20, .name.Length), outData, 3)
            Dim minV As Byte() = System.BitConverter.GetBytes(.minValue)
            Dim maxV As Byte() = System.BitConverter.GetBytes(.maxValue)
            Dim minVRid As Byte() = System.BitConverter.GetBytes(.minValueRid)
            Dim maxVRid As Byte() = System.BitConverter.GetBytes(.maxValueRid)
            ' Each four-byte float is copied into its slot at offsets 23, 27, 31 and 35, matching
            ' the read layout.
            For j As Integer = 0 To 3
                outData(23 + j) = minV(j)
                outData(27 + j) = maxV(j)
                outData(31 + j) = minVRid(j)
                outData(35 + j) = maxVRid(j)
            Next
            outData(39) = .ana_input

            Dim com(1) As Byte
            com(1) = 0
            com(0) = 17
            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(outData)
                .DriverRequest(args)
            End With
        End With
    End Sub
    ''' <summary>
    ''' Requests one output's settings with command code 18, sending the output index as payload. It
    ''' decodes the 32-byte reply as follows: byte 0 nOutput, 1 nCh, six floats at offsets 2–25, the
    ''' 16-bit nCampFiltro at 26–27 and the cutOff float at 28–31.
    ''' </summary>
    Protected Sub GetOutputSettings(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Byte, ByRef OutputSettings As C118OutputSettings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 18
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .Args.Add(New Byte() {NumCh})
            .DriverRequest(args)
        End With

        Dim res As Byte()
        res = CType(cmd.RtnArgs(0), Byte())
        Dim ou As New C118OutputSettings
        ou.nOutput = res(0)
        ou.nCh = res(1)
        ou.minValueIn = System.BitConverter.ToSingle(res, 2)
        ou.maxValueIn = System.BitConverter.ToSingle(res, 6)
        ou.minValueOut_mA = System.BitConverter.ToSingle(res, 10)
        ou.maxValueOut_mA = System.BitConverter.ToSingle(res, 14)
        ou.overflow_mA = System.BitConverter.ToSingle(res, 18)
        ou.underflow_mA = System.BitConverter.ToSingle(res, 22)
        ' nCampFiltro is the only 16-bit field, which is why cutOff starts at 28 rather than at
        ' the next four-byte step.
        ou.nCampFiltro = System.BitConverter.ToInt16(res, 26)
        ou.cutOff = System.BitConverter.ToSingle(res, 28)
        OutputSettings = ou
    End Sub
    ''' <summary>
    ''' Packs the same 32-byte layout as GetOutputSettings and sends it with command code 19. Byte 0
    ''' is the NumCh argument rather than the record's nOutput, so the index passed by NetRequest
    ''' decides which output is written.
    ''' </summary>
    Protected Sub SetOutputSettings(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Byte, ByVal OutputSettings As C118OutputSettings)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim outData(31) As Byte
        With OutputSettings
            outData(0) = NumCh
            outData(1) = .nCh

            Dim minV As Byte() = System.BitConverter.GetBytes(OutputSettings.minValueIn)
            Dim maxV As Byte() = System.BitConverter.GetBytes(OutputSettings.maxValueIn)
            Dim minVInmA As Byte() = System.BitConverter.GetBytes(OutputSettings.minValueOut_mA)
            Dim maxVInmA As Byte() = System.BitConverter.GetBytes(OutputSettings.maxValueOut_mA)
            Dim overflow As Byte() = System.BitConverter.GetBytes(OutputSettings.overflow_mA)
            Dim underflow As Byte() = System.BitConverter.GetBytes(OutputSettings.underflow_mA)
            Dim cutOff As Byte() = System.BitConverter.GetBytes(OutputSettings.cutOff)
            For j As Integer = 0 To 3
                outData(2 + j) = minV(j)
                outData(6 + j) = maxV(j)
                outData(10 + j) = minVInmA(j)
                outData(14 + j) = maxVInmA(j)
                outData(18 + j) = overflow(j)
                outData(22 + j) = underflow(j)
                outData(28 + j) = cutOff(j)
            Next
            ' The Int16 filter count fills bytes 26 and 27, between the underflow and cutOff
            ' floats.
            Dim ci As Byte() = System.BitConverter.GetBytes(OutputSettings.nCampFiltro)
            outData(26) = ci(0)
            outData(27) = ci(1)

            Dim com(1) As Byte
            com(1) = 0
            com(0) = 19
            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(outData)
                .DriverRequest(args)
            End With
        End With
    End Sub
    ''' <summary>
    ''' Requests a realtime sample with command code 20 and no payload, and decodes it with
    ''' DecodeSample. When logging is on, it also appends a text entry with each channel's value to
    ''' a per-node file.
    ''' </summary>
    Protected Sub ReadSample(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Sample As SamplePacketC118)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 20
        With cmd
            .Args.Clear()
            .Args.Add(com)
            ' The reply is the raw sample packet, found in RtnArgs(0).
            .DriverRequest(New TaskCommandEventArgs(cmd))
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte = CType(cmd.RtnArgs(0), Byte())
        ' ------------------------------------------------------------------------
        Sample = DecodeSample(res)
        ' Logging runs only after a successful decode, because DecodeSample throws first on a
        ' packet too short for Out1 and Out2.
        If Log Then
            Dim sb As New System.Text.StringBuilder
            sb.AppendFormat("Ricevuto campione realtime da indirizzo {0}", Me.Address)
            sb.Append(ControlChars.CrLf)
            If Sample.NumCanali > 0 Then
                For i As Integer = 0 To Sample.NumCanali - 1
                    sb.AppendFormat("Canale {0}: {1} ; ", (i + 1).ToString, Sample.Data(i).ToString)
                Next
                sb.Append(ControlChars.CrLf)
            End If
            ' The log file sits in the assembly directory and is named after the grandparent
            ' node's address, with "à" replaced by "_" and ":" by "-"; size limits are left to
            ' LogWithSizeControl.
            LogWithSizeControl(CALRAVEL.Globals.GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", sb.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Decodes a sample packet: byte 0 is the channel count N, then N floats at offsets 1, 5, 9 and
    ''' so on, then the Out1 and Out2 floats. With N = 3, the channel values are at 1, 5 and 9, Out1
    ''' at 13 and Out2 at 17, so the packet needs at least 21 bytes. With N = 0, Out1 and Out2 sit
    ''' at 1 and 5 and Data stays unallocated.
    ''' </summary>
    Protected Function DecodeSample(ByVal b() As Byte) As SamplePacketC118
        Dim Sample As New SamplePacketC118
        ' prima
        Sample.NumCanali = b(0)
        '  poi dati NumCanali*float
        If Sample.NumCanali > 0 Then
            ReDim Sample.Data(Sample.NumCanali - 1)
            For i As Integer = 0 To Sample.NumCanali - 1
                ' Errors reading one channel are swallowed, leaving that Data(i) at its default
                ' while decoding continues with the next channel.
                Try
                    Dim val As Single = System.BitConverter.ToSingle(b, 1 + i * 4)
                    Sample.Data(i) = val
                Catch ex As Exception
                End Try
            Next
        End If
        ' infine out1 e out2 float
        Dim po As Integer = 1 + 4 * Sample.NumCanali
        ' po points just past the channel floats, at 1 + 4 * N.
        Sample.Out1 = System.BitConverter.ToSingle(b, po)
        Sample.Out2 = System.BitConverter.ToSingle(b, po + 4)
        ' ------------------------------------------------------------------------
        DecodeSample = Sample
    End Function

    ''' <summary>
    ''' Sends command code 27 with no payload; no reply is examined.
    ''' </summary>
    Protected Sub SetZeroPressure(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 27
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .DriverRequest(args)
        End With
    End Sub
    ''' <summary>
    ''' Requests the formula parameters with command code 25 and decodes the reply: byte 0 is
    ''' FormulaType, followed by five floats at offsets 1, 5, 9, 13 and 17, for 21 bytes in all.
    ''' </summary>
    Protected Sub GetFormulaParameters(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef FormParams As C118PortataVolumetrica)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 25
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .DriverRequest(args)
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Dim param As New C118PortataVolumetrica
        param.FormulaType = res(0)
        param.coeff_portata = System.BitConverter.ToSingle(res, 1)
        param.coeff_comprimibilita = System.BitConverter.ToSingle(res, 5)
        param.diametro_sezione = System.BitConverter.ToSingle(res, 9)
        param.densita_fluido = System.BitConverter.ToSingle(res, 13)
        param.fattore_K = System.BitConverter.ToSingle(res, 17)
        FormParams = param
    End Sub
    ''' <summary>
    ''' Packs the same 21-byte layout as GetFormulaParameters and sends it with command code 26.
    ''' </summary>
    Protected Sub SetFormulaParameters(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal FormParams As C118PortataVolumetrica)

        Dim args As New TaskCommandEventArgs(cmd)
        Dim outData(20) As Byte
        With FormParams
            outData(0) = .FormulaType

            Dim cPort As Byte() = System.BitConverter.GetBytes(.coeff_portata)
            Dim cCom As Byte() = System.BitConverter.GetBytes(.coeff_comprimibilita)
            Dim dS As Byte() = System.BitConverter.GetBytes(.diametro_sezione)
            Dim dF As Byte() = System.BitConverter.GetBytes(.densita_fluido)
            Dim fK As Byte() = System.BitConverter.GetBytes(.fattore_K)
            For j As Integer = 0 To 3
                outData(1 + j) = cPort(j)
                outData(5 + j) = cCom(j)
                outData(9 + j) = dS(j)
                outData(13 + j) = dF(j)
                outData(17 + j) = fK(j)
            Next

            Dim com(1) As Byte
            com(1) = 0
            com(0) = 26
            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(outData)
                .DriverRequest(args)
            End With
        End With
    End Sub
    ''' <summary>
    ''' Requests the PortataNormalizzata record with command code 28 and decodes the 28-byte reply:
    ''' two flag bytes, six floats at offsets 2 to 25, then Normalized at 26 and abilita_auto_mode
    ''' at 27.
    ''' </summary>
    Protected Sub GetPortataNormalizzata(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef FormParams As C118PortataNormalizzata)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 28
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .DriverRequest(args)
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Dim param As New C118PortataNormalizzata
        param.abilita_press_manual = res(0)
        param.abilita_temp_manual = res(1)
        param.manual_pressione = System.BitConverter.ToSingle(res, 2)
        param.manual_temperature = System.BitConverter.ToSingle(res, 6)
        param.pressure_analog_min = System.BitConverter.ToSingle(res, 10)
        param.pressure_analog_max = System.BitConverter.ToSingle(res, 14)
        param.temp_analog_min = System.BitConverter.ToSingle(res, 18)
        param.temp_analog_max = System.BitConverter.ToSingle(res, 22)
        param.Normalized = res(26)
        param.abilita_auto_mode = res(27)
        FormParams = param
    End Sub

    ''' <summary>
    ''' Mirrors GetPortataNormalizzata: the same 28-byte layout, field for field, sent with command
    ''' code 29.
    ''' </summary>
    Protected Sub SetPortataNormalizzata(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal FormParams As C118PortataNormalizzata)

        Dim args As New TaskCommandEventArgs(cmd)
        Dim outData(27) As Byte
        With FormParams

            outData(0) = .abilita_press_manual
            outData(1) = .abilita_temp_manual

            Dim mP As Byte() = System.BitConverter.GetBytes(.manual_pressione)
            Dim mT As Byte() = System.BitConverter.GetBytes(.manual_temperature)
            Dim paMIN As Byte() = System.BitConverter.GetBytes(.pressure_analog_min)
            Dim paMAX As Byte() = System.BitConverter.GetBytes(.pressure_analog_max)
            Dim taMIN As Byte() = System.BitConverter.GetBytes(.temp_analog_min)
            Dim taMAX As Byte() = System.BitConverter.GetBytes(.temp_analog_max)
            For j As Integer = 0 To 3
                outData(2 + j) = mP(j)
                outData(6 + j) = mT(j)

                outData(10 + j) = paMIN(j)
                outData(14 + j) = paMAX(j)
                outData(18 + j) = taMIN(j)
                outData(22 + j) = taMAX(j)
            Next

            outData(26) = .Normalized
            outData(27) = .abilita_auto_mode

            Dim com(1) As Byte
            com(1) = 0
            com(0) = 29
            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(outData)
                .DriverRequest(args)
            End With
        End With
    End Sub
    ''' <summary>
    ''' Requests calibration for zero-based channel NumCh with command code 14 and decodes the
    ''' reply. Byte 0 is Canale as the device reports it. It is followed by seven floats (K, M, P,
    ''' Q, rawData, uncalData and calData) at offsets 1 to 25, so the reply needs at least 29 bytes.
    ''' </summary>
    Protected Sub ReadCalibrationParameters(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Integer, ByRef CalPar As C118CalibrationParameters)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 14
        Dim nch(0) As Byte
        ' NumCh is narrowed to a byte, so a value outside 0–255, such as -1 from _calChannel = 0,
        ' raises an overflow error here.
        nch(0) = NumCh
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .Args.Add(nch)
            .DriverRequest(New TaskCommandEventArgs(cmd))
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Dim paraC As New C118CalibrationParameters
        paraC.Canale = res(0)
        paraC.K = System.BitConverter.ToSingle(res, 1)
        paraC.M = System.BitConverter.ToSingle(res, 5)
        paraC.P = System.BitConverter.ToSingle(res, 9)
        paraC.Q = System.BitConverter.ToSingle(res, 13)
        paraC.rawData = System.BitConverter.ToSingle(res, 17)
        paraC.uncalData = System.BitConverter.ToSingle(res, 21)
        paraC.calData = System.BitConverter.ToSingle(res, 25)
        CalPar = paraC
    End Sub
    ''' <summary>
    ''' Sends calibration coefficients for channel NumCh with command code 15, as a 17-byte payload:
    ''' the channel byte, then the K, M, P and Q floats at offsets 1, 5, 9 and 13.
    ''' </summary>
    Protected Sub WriteCalibrationParameters(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal NumCh As Integer, ByVal CalPar As C118CalibrationParameters)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 15
        Dim indata(16) As Byte
        With CalPar
            ' CByte rejects indices outside 0–255, so a record with Canale = 0, which arrives here
            ' as -1, fails before anything is sent.
            indata(0) = CByte(NumCh)
            Dim K1 As Byte() = System.BitConverter.GetBytes(.K)
            Dim M1 As Byte() = System.BitConverter.GetBytes(.M)
            Dim P1 As Byte() = System.BitConverter.GetBytes(.P)
            Dim Q1 As Byte() = System.BitConverter.GetBytes(.Q)
            For j As Integer = 0 To 3
                indata(1 + j) = K1(j)
                indata(5 + j) = M1(j)
                indata(9 + j) = P1(j)
                indata(13 + j) = Q1(j)
            Next

            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(indata)
                .DriverRequest(New TaskCommandEventArgs(cmd))
            End With
            ' -----------------------------------------------------------------------
            Dim res() As Byte
            ' ------------------------------------------------------------------------
            res = CType(cmd.RtnArgs(0), Byte())
        End With
    End Sub
    ''' <summary>
    ''' Requests both passwords with a command array whose second element is 3, unlike the other
    ''' requests, and decodes two ten-byte ISO-8859-1 fields: user at 0–9 and service at 10–19.
    ''' </summary>
    Protected Sub GetPasswords(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef FormParams As C118Passwords)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 3
        com(0) = 232
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .DriverRequest(args)
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        Dim param As New C118Passwords
        param.PwdUser = String.Empty
        param.PwdService = String.Empty
        Dim iso_8859_1 As Encoding = Encoding.GetEncoding(28591)
        ' GetString always decodes exactly ten bytes per field, so trailing spaces written by
        ' SetPasswords, or zero bytes, remain in the strings.
        param.PwdUser = iso_8859_1.GetString(res, 0, 10)
        param.PwdService = iso_8859_1.GetString(res, 10, 10)
        FormParams = param
    End Sub
    ''' <summary>
    ''' Packs the two passwords into a 20-byte payload, user first. Each is padded with spaces to
    ''' ten characters, or cut to ten if longer. The payload is sent with the password write
    ''' command.
    ''' </summary>
    Protected Sub SetPasswords(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal FormParams As C118Passwords)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim indata(19) As Byte
        With FormParams
            ' After padding, each string has at least ten characters, so the fixed count of 10
            ' passed to GetBytes below stays in range.
            .PwdUser = .PwdUser.PadRight(10)
            .PwdService = .PwdService.PadRight(10)

            Dim iso_8859_1 As Encoding = Encoding.GetEncoding(28591)
            If .PwdUser.Length > 0 Then iso_8859_1.GetBytes(.PwdUser, 0, 10, indata, 0)
            If .PwdService.Length > 0 Then iso_8859_1.GetBytes(.PwdService, 0, 10, indata, 10)

            Dim com(1) As Byte
            com(1) = 3
            com(0) = 233
            With cmd
                .Args.Clear()
                .Args.Add(com) ' variabile
                .Args.Add(indata)
                .DriverRequest(args)
            End With
        End With
    End Sub
    ''' <summary>
    ''' Reads the enable byte with command code 30 and returns the first reply byte through en.
    ''' </summary>
    Protected Sub GetEnOut2(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef en As Byte)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim com(1) As Byte
        com(1) = 0
        com(0) = 30
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .DriverRequest(args)
        End With
        ' -----------------------------------------------------------------------
        Dim res() As Byte
        ' ------------------------------------------------------------------------
        res = CType(cmd.RtnArgs(0), Byte())
        en = res(0)
    End Sub
    ''' <summary>
    ''' Writes the enable byte as a one-byte payload with command code 31.
    ''' </summary>
    Protected Sub SetEnOut2(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal en As Byte)
        Dim args As New TaskCommandEventArgs(cmd)
        Dim indata(0) As Byte
        indata(0) = en

        Dim com(1) As Byte
        com(1) = 0
        com(0) = 31
        With cmd
            .Args.Clear()
            .Args.Add(com) ' variabile
            .Args.Add(indata)
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' No client listener is provided for any port configuration.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(configPort As CALRAVEL.Nodes.Drivers.NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Loads the fSM1WC118 window from the UI wrapper library and initializes it with this device
    ''' in both object arguments.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            Dim win As CALRAVEL.Nodes.Devices.iDeviceWindow = Me.LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC118")
            win.Init("", Me, Me)
            Return win
        End Get
    End Property


    ''' <summary>
    ''' Answers named log queries; unknown names return Nothing. HardwareVersion comes from the
    ''' cached systemInfo, so it reflects the last firmware or system-info read.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        Select Case Name

            Case "DeviceModel"
                Return "SM1WC118"

            Case "AddressDriver" ' indirizzo loggato del linkedaddress
                Return Address

            Case "FullAddress" ' indirizzo completo in caso di linkedaddress
                ' Joins the grandparent node's address and this device's address with an
                ' underscore; node "COM1" and device "5" give "COM1_5".
                Return Me.Parent.Parent.Address & "_" & Me.Address

            Case "HardwareVersion"
                Return systemInfo.HardwareVersion

            Case Else
                Return Nothing

        End Select

    End Function
    ''' <summary>
    ''' Only "_calChannel" is accepted, and its value must convert to a byte; other names are
    ''' ignored.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        Select Case Name
            Case "_calChannel"
                _calChannel = CByte(Value)
        End Select
    End Sub

    ''' <summary>
    ''' Exposes properties of readable variables by name. Composite values are returned serialized
    ''' by ObjectToBytes and plain ones as they are. Any exception, including one from the lookup,
    ''' yields Nothing. Variables outside the list, such as VAR_PRESSURE, also yield Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Dim tempVar As CALRAVEL.Vars.Var
        Try
            tempVar = Vars.ItemFromID(VarName)
            Select Case tempVar.Address.EnumID
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION,
                    VARS_SM1W.VAR_RELE_1,
                    VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS,
                    VARS_SM1W.VAR_ADDRESS,
                    VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_SAMPLE,
                    VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_SYSTEM_INFO,
                    VARS_SM1W.VAR_FORMULA_PARAMS, VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                    Select Case PropName
                        Case "VarMon"
                            Return CShort(tempVar.VarMon)
                        Case "Value"
                            ' These eight variables hold composite objects, so they are flattened
                            ' to bytes; ExecuteVarWrite applies BytesToObject to the six of them
                            ' that are writable.
                            If _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_SYSTEM_INFO Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_SENSOR_TYPE Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_OUT_PARAMS Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_SAMPLE Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_FORMULA_PARAMS Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_PORTATA_NORMALIZZATA Or _
                            tempVar.Address.EnumID = VARS_SM1W.VAR_PASSWORD Then
                                Return ObjectToBytes(tempVar.Value)
                            Else
                                Return tempVar.Value
                            End If
                        Case "PolledValueAcquired"
                            Return tempVar.PolledValueAcquired
                        Case "Interval"
                            Return tempVar.Interval
                        Case "ValueIsValid"
                            Return tempVar.ValueIsValid
                        Case Else
                            Return Nothing
                    End Select
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            ' Errors are converted to Nothing so callers never see an exception from a property
            ' query.
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Property writes by name are ignored for this device.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
    End Sub

    ''' <summary>
    ''' Read Request sulle variabili del dispositivo
    ''' </summary>
    ''' <param name="VarName">Nome della variabile</param>
    ''' <remarks></remarks>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult

        ' No exception handling wraps this lookup, unlike GetVarProp, so errors from it reach the
        ' caller.
        Dim tempVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)

        Select Case tempVar.Address.EnumID

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
            VARS_SM1W.VAR_RELE_1, _
            VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, _
            VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_SENSOR_TYPE, _
            VARS_SM1W.VAR_SAMPLE, _
            VARS_SM1W.VAR_PASSWORD, VARS_SM1W.VAR_SYSTEM_INFO, _
            VARS_SM1W.VAR_FORMULA_PARAMS, VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                ' Reads go through the variable with an empty argument list; variables outside the
                ' list return Nothing without any request.
                Return tempVar.Read(New System.Collections.ArrayList)

            Case Else
                Return Nothing

        End Select

    End Function
    ''' <summary>
    ''' Write Request sulle variabili del dispositivo
    ''' </summary>
    ''' <param name="VarName">Nome della variabile</param>
    ''' <remarks></remarks>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult

        Dim tempVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)

        Select Case tempVar.Address.EnumID

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_RELE_1, _
            VARS_SM1W.VAR_PRESSURE, VARS_SM1W.VAR_CALIBRATION_PARAMS, _
            VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_ADDRESS, _
            VARS_SM1W.VAR_SENSOR_TYPE, VARS_SM1W.VAR_PASSWORD, _
            VARS_SM1W.VAR_FORMULA_PARAMS, VARS_SM1W.VAR_PORTATA_NORMALIZZATA
                Dim arrayOfArguments As New System.Collections.ArrayList
                ' The six composite writable variables arrive as the serialized bytes GetVarProp
                ' produces and are rebuilt with BytesToObject, while the others pass through.
                ' Either way, NetRequest finds a typed value in Args(0).
                If tempVar.Address.EnumID = VARS_SM1W.VAR_SENSOR_TYPE Or _
                   tempVar.Address.EnumID = VARS_SM1W.VAR_OUT_PARAMS Or _
                   tempVar.Address.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS Or _
                   tempVar.Address.EnumID = VARS_SM1W.VAR_FORMULA_PARAMS Or _
                   tempVar.Address.EnumID = VARS_SM1W.VAR_PORTATA_NORMALIZZATA Or _
                   tempVar.Address.EnumID = VARS_SM1W.VAR_PASSWORD Then
                    arrayOfArguments.Add(BytesToObject(Value))
                Else
                    arrayOfArguments.Add(Value)
                End If
                Return tempVar.Write(arrayOfArguments)

            Case Else
                Return Nothing

        End Select

    End Function


    ''' <summary>
    ''' Registers this device's variables from one address template. It first adjusts the
    ''' short-operation protocol settings and the port's control lines. Then, for each variable, it
    ''' sets ID and EnumID on the same TheVarAddress, adds it to _vars, copies the protocol settings
    ''' and, for all but the firmware version, sets its value behaviour. VAR_MODEL is not registered
    ''' here.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

        Dim config As VarConfig = Nothing

        Dim par As CALRAVEL.Nodes.Drivers.ProtocolConfig
        With Me.Parent.Parent.Driver
            par = .DefaultShortOperation
            ' Raises, but never lowers, the gap between requests to at least 300 ms and the read
            ' timeout to at least 3000 ms; larger configured values are kept. Every variable below
            ' copies these values from par.
            If par.Timeouts.BetweenRequestsMsecs < 300 Then par.Timeouts.BetweenRequestsMsecs = 300
            If par.Timeouts.ReadTimeoutMsecs < 3000 Then par.Timeouts.ReadTimeoutMsecs = 3000
            Dim parL As CALRAVEL.Nodes.Drivers.ProtocolConfig = .DefaultLongOperation
        End With

        Dim netCfg As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        ' DTR and RTS are switched on for this device's port, and the changed config is assigned
        ' back to the address.
        netCfg.Port.DTREnabled = True
        netCfg.Port.RTSEnabled = True
        TheVarAddress.NetConfig = netCfg

        ' Datalogger support is off in the config assigned to the address for all variables
        ' created below.
        config.DataloggerSupported = False

        TheVarAddress.VarConfig = config

        'create all vars referred to this device            

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
        ' VAR_FIRMWARE_VERSION keeps its default value behaviour; every later variable sets one
        ' explicitly.
        TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
        _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(par)

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            ' The serial number, the address and VAR_RELE_1 share ONCE_IF_POLLING_OR_ALWAYS.
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ONCE_IF_POLLING_OR_ALWAYS)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ONCE_IF_POLLING_OR_ALWAYS)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_SYSTEM_INFO.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_SYSTEM_INFO
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            ' System info and the sample use OFFLINE_IGNORE. The configuration records (sensor
            ' types, outputs, formula, PortataNormalizzata, calibration and passwords) use
            ' SAFE_CRITICAL.
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.OFFLINE_IGNORE)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_SENSOR_TYPE.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_SENSOR_TYPE
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_SAMPLE.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_SAMPLE
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.OFFLINE_IGNORE)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_PRESSURE.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_PRESSURE
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            ' VAR_PRESSURE gets DENIES_IS_POLLING_ENABLED; this class only ever writes it, which
            ' triggers SetZeroPressure.
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.DENIES_IS_POLLING_ENABLED)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_FORMULA_PARAMS.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_FORMULA_PARAMS
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_PORTATA_NORMALIZZATA.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_PORTATA_NORMALIZZATA
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_PASSWORD.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_PASSWORD
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.SAFE_CRITICAL)
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_RELE_1.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_RELE_1
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.ONCE_IF_POLLING_OR_ALWAYS)
        End With

        ' ===============================================================================================

        TheVarAddress.VarConfig = config

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            ' The five datalogger channel variables take a behaviour given by a raw numeric value
            ' rather than a named member. NetRequest fills them from sample reads.
            .SetVarValueBehaviour(CType(40, VAR_VALUE_BEHAVIOUR))
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(CType(40, VAR_VALUE_BEHAVIOUR))
        End With


        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL3.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL3
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(CType(40, VAR_VALUE_BEHAVIOUR))
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL4.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL4
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(CType(40, VAR_VALUE_BEHAVIOUR))
        End With

        ' ===============================================================================================

        TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL5.ToString
        TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL5
        With _vars.Add(Me, TheVarAddress)
            .ProtocolConfig.GetValuesFrom(par)
            .SetVarValueBehaviour(CType(40, VAR_VALUE_BEHAVIOUR))
        End With

    End Sub

    ''' <summary>
    ''' Sets the device type and model identifiers, then chooses serial line settings from the port
    ''' type, all before calling InitBase so that the base initialization sees the adjusted
    ''' NetConfig. Serial OS and RF ports run at 4800 baud, and USB serial at 9600, both with 8 data
    ''' bits, no parity and one stop bit. Other port types keep their existing settings. The display
    ''' name is set last.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

        _deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_SENSOR

        _deviceModel = DEVICE_MODEL_SM1W.DM_C118.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C118
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim op As NetConfig = TheVarAddress.NetConfig
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL_OS) _
        Or (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL_RF) Then
            op.Port.Settings = New COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
        ElseIf (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL_USB) Then
            op.Port.Settings = New COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One).ToString
        End If
        TheVarAddress.NetConfig = op

        ' Base initialization runs only after the device identifiers and port settings above are
        ' in place.
        MyBase.InitBase(TheParent, TheVarAddress)

        Name = "Smart1 Wired C118 " & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Nothing is released on termination.
    ''' </summary>
    Protected Overrides Sub Terminate()
    End Sub


End Class
