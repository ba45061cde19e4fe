' Implements a wired gateway device that turns variable reads and writes into queued tasks. It
' runs those tasks later in NetRequest, either as driver requests or by launching an external
' bootloader tool. It also keeps a list of field devices that announce themselves with life
' messages arriving through the driver's ServerReceivedData event. Init sets up the port, calls
' InitBase, reloads the saved device list and then subscribes to the event; Terminate
' unsubscribes. ConnectedDeviceList is shared by the event handler, the log-var accessors and the
' settings persistence, which writes the list back after every change.
Imports ZabutLegacy
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Globals
Imports CALRAVEL.Nodes
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes.Drivers
Imports ZabutLegacy.Castiddana
Imports System.IO.Ports


Partial Public Class DeviceSM1WD9040
    Inherits DeviceSM1W

#Region "Device variables"
    ''' <summary>
    ''' Keyed by the sender's one-byte bus address, so it holds at most 256 entries. Entries come
    ''' from life messages or LoadDevInfo and are removed by expiry in GetLogVar or by SetLogVar.
    ''' </summary>
    Protected ConnectedDeviceList As New Dictionary(Of Byte, ConnectedC312)
#End Region

    ''' <summary>
    ''' Returns True only when both tasks are in the same group and target the same variable EnumID.
    ''' One group is READ_VAR/SIMPLE_READ and the other is POLL_VAR/SIMPLE_WRITE_READ. For example,
    ''' a READ_VAR and a SIMPLE_READ of the serial number give True, while a READ_VAR paired with a
    ''' POLL_VAR of the same variable gives False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.TA_READ_VAR, TASK_ACTION.TA_SIMPLE_READ
                Select Case task2.Command.Action
                    Case TASK_ACTION.TA_READ_VAR, TASK_ACTION.TA_SIMPLE_READ
                        If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then Return True
                End Select
            Case TASK_ACTION.TA_POLL_VAR, TASK_ACTION.TA_SIMPLE_WRITE_READ
                Select Case task2.Command.Action
                    Case TASK_ACTION.TA_POLL_VAR, TASK_ACTION.TA_SIMPLE_WRITE_READ
                        If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then Return True
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only builds and queues a SIMPLE_READ task at normal priority; the device is accessed later,
    ''' when NetRequest runs the task. Any variable outside the listed IDs throws before anything is
    ''' queued.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal [var] As Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        'in base al Var ID chiama l'action specifica 
        Dim t As TaskSM1W
        Select Case [var].Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SCHANNEL,
                    VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_RESET_DEVICE, VARS_SM1W.VAR_BOOTLOADER
                ' VAR_AVVIO is queued like the others even though NetRequest only sets it to True
                ' without talking to the device.
                t = New TaskSM1W(TASK_ACTION.TA_SIMPLE_READ, _parent.Parent.Driver, Me, [var], args)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_ARG, "ReadVar undefined Var")
        End Select

        Return MyBase.TaskAdd(t, ZabutLegacy.Calcara.TASK_PRIORITY.TP_NORMAL)

    End Function

    ''' <summary>
    ''' Same pattern as ReadVar, but the task is SIMPLE_WRITE. The value to write travels in args
    ''' and reaches NetRequest as t.Args(0).
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal [var] As Var, args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        'in base al Var ID chiama l'action specifica 
        Dim t As TaskSM1W
        Select Case [var].Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SCHANNEL,
                    VARS_SM1W.VAR_LOAD_FIRMWARE
                t = New TaskSM1W(TASK_ACTION.TA_SIMPLE_WRITE, _parent.Parent.Driver, Me, [var], args)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_ARG, "WriteVar - invalid variable")
        End Select
        Return MyBase.TaskAdd(t, ZabutLegacy.Calcara.TASK_PRIORITY.TP_NORMAL)
    End Function

    Protected Overrides Sub VarIsChanged(ByVal [var] As Var, ByVal reason As VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs a queued task: it selects on the action first, then on the variable, does the device
    ''' I/O and publishes the result with SetVarValueByNetRequestEx. Device I/O exceptions propagate
    ''' out of the Case they occur in, so the value is not published in that case.
    ''' </summary>
    Protected Overrides Sub NetRequest(args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim t As CALRAVEL.Tasks.TaskCommand = DirectCast(args.Command, CALRAVEL.Tasks.TaskCommand)
        Select Case t.Action
            Case TASK_ACTION.TA_SIMPLE_WRITE
                'TASK DI SCRITTURA OK, faccio il ciclo degli Enum x trovare il valore da scrivere nel dispositivo
                Select Case CType(t.Var.Address.EnumID, VARS_SM1W)                                       'carico il enum della var in questione
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' In simulation the serial number write jumps to the empty label at the
                        ' end of the sub, which skips both the device write and the value update.
                        If t.Var.Address.NetConfig.Simulating = True Then GoTo VarSimulata
                        'qui devo scrivere il valore nel dispositivo
                        Dim serial As String = t.Args(0).ToString()
                        WriteSerialNumber(t, serial)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, serial)

                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim ch As Integer = CInt(t.Args(0))
                        WriteSchannel(t, ch)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SCHANNEL, ch)

                    Case VARS_SM1W.VAR_LOAD_FIRMWARE
                        ' Args(0) must be an Object array of {firmware file path, write-EEPROM
                        ' flag}, as built by the caller and wrapped by ExecuteVarWrite. For
                        ' example, {"fw.hex", True} loads fw.hex with the extra -m switch.
                        Dim fwArgs() As Object = DirectCast(t.Args(0), Object())
                        Dim fwFile As String = fwArgs(0).ToString()
                        Dim writeEE As Boolean = CBool(fwArgs(1))
                        Dim exitCode As Integer = 0
                        LoadFirmware(t, fwFile, writeEE, exitCode)
                        ' The exit code is published only when LoadFirmware returns normally; on a
                        ' timeout or a missing tool it throws, so this line is not reached.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_LOAD_FIRMWARE, exitCode)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_ARG, "Net Request undefined Var")
                End Select

            Case TASK_ACTION.TA_READ_VAR, TASK_ACTION.TA_SIMPLE_READ
                Select Case CType(t.Var.Address.EnumID, VARS_SM1W)                                        'carico il enum della var in questione
                    Case VARS_SM1W.VAR_MODEL
                        Dim model As String = String.Empty
                        ReadModel(t, model)
                        SetVarValueByNetRequestEx(t.Var, model)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim fw As String = String.Empty
                        ReadFirmware(t, fw)
                        SetVarValueByNetRequestEx(t.Var, fw)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim serial As String = String.Empty
                        ReadSerialNumber(t, serial)
                        SetVarValueByNetRequestEx(t.Var, serial)

                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim ch As Integer = 0
                        ReadSchannel(t, ch)
                        SetVarValueByNetRequestEx(t.Var, ch)

                    Case VARS_SM1W.VAR_RESET_DEVICE
                        ResetDevice(t)
                        SetVarValueByNetRequestEx(t.Var, True)

                    Case VARS_SM1W.VAR_BOOTLOADER
                        AvviaBootloader(t)
                        SetVarValueByNetRequestEx(t.Var, True)

                    ' No device access happens here; the read only marks the variable True.
                    Case VARS_SM1W.VAR_AVVIO
                        SetVarValueByNetRequestEx(t.Var, True)

                    Case Else
                        GoTo VarNonTrovata
                End Select

            Case Else
                GoTo AzioneNonTrovata
        End Select
        ' Keeps the successful path from falling into the labels below, which would otherwise
        ' throw after every completed task.
        Exit Sub

VarNonTrovata:
        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_ARG, "undefined Var")
AzioneNonTrovata:
        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_INVALID_ARG, "undefined Action")
' Target of the simulated serial-number write; execution just ends the sub.
VarSimulata:
    End Sub

    ''' <summary>
    ''' SimpleReadRequest leaves the reply in cmd.RtnArgs(0) as a byte array. Only its first byte is
    ''' used, so the channel is always 0 to 255.
    ''' </summary>
    Protected Sub ReadSchannel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Schannel As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)
        Dim Data() As Byte = DirectCast(cmd.RtnArgs(0), Byte())
        Schannel = Data(0)
    End Sub

    ''' <summary>
    ''' Args wraps the same command object before its argument list is rewritten. The driver request
    ''' therefore sees the write command code followed by a one-byte payload.
    ''' </summary>
    Protected Sub WriteSchannel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Schannel As Integer)
        Dim Args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim Data(0) As Byte
        ' CByte throws OverflowException for channels outside 0 to 255, so nothing is sent in that
        ' case.
        Data(0) = CByte(Schannel)
        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_SCHANNEL))
                .Add(Data)
            End With
            .DriverRequest(Args)
        End With
    End Sub

    ''' <summary>
    ''' Uses the read request path with the reset variable's code; NetRequest then sets the variable
    ''' to True.
    ''' </summary>
    Protected Sub ResetDevice(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        SimpleReadRequest(VARS_SM1W.VAR_RESET_DEVICE, cmd)

    End Sub

    Protected Sub AvviaBootloader(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

        SimpleReadRequest(VARS_SM1W.VAR_BOOTLOADER, cmd)

    End Sub

    ''' <summary>
    ''' ExitCode is 0 when the tool reports both success strings, -1 when either string is missing,
    ''' and -100 on timeout, which also throws. The driver's connection is always restored in
    ''' Finally before any captured error is rethrown.
    ''' </summary>
    Protected Sub LoadFirmware(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal FileName As String, ByVal WriteEEprom As Boolean, ByRef ExitCode As Integer)

        ' Drops the driver's own connection and waits 200 ms before the external tool is handed
        ' the same port address through -d.
        Parent.Parent.Driver.Disconnect()
        System.Threading.Thread.Sleep(200)

        Dim _error As System.Exception = Nothing
        Try
            ' The relative path is resolved against the process's current directory. If the
            ' tool is absent nothing runs and an error is raised.
            Dim strFwToLoad As String = "Bootloader\AN1310cl.exe"
            If System.IO.File.Exists(strFwToLoad) = True Then
                Dim psiLoadFW As New ProcessStartInfo()
                psiLoadFW.FileName = strFwToLoad
                ' Removing double quotes keeps the path from breaking out of the quoted argument,
                ' for example a"b.hex becomes ab.hex.
                Dim safeFileName As String = Replace(FileName, """", "")
                If WriteEEprom = True Then
                    ' The only difference from the other branch is the extra -m switch, which is
                    ' added when WriteEEprom is True.
                    psiLoadFW.Arguments = String.Format("-d {0} -b 115200 -p -m -v ""{1}""", cmd.Var.Address.NetConfig.Port.Address, safeFileName)
                Else
                    psiLoadFW.Arguments = String.Format("-d {0} -b 115200 -p -v ""{1}""", cmd.Var.Address.NetConfig.Port.Address, safeFileName)
                End If
                ' Standard output can only be redirected when UseShellExecute is False.
                psiLoadFW.RedirectStandardOutput = True
                psiLoadFW.UseShellExecute = False
                Using procLoadFW As New Process()
                procLoadFW.StartInfo = psiLoadFW

                procLoadFW.Start()
                ' The wait is 120 * 1000 = 120000 ms, two minutes. Standard output is read
                ' while the tool runs, so a full pipe cannot stall it.
                Dim readOutput As System.Threading.Tasks.Task(Of String) = procLoadFW.StandardOutput.ReadToEndAsync()
                If procLoadFW.WaitForExit(120 * 1000) Then
                    Dim sOutput As String = readOutput.Result
                    ' Both strings must appear; output containing only "Write complete" still
                    ' yields -1.
                    If sOutput.Contains("Verify success") And sOutput.Contains("Write complete") Then
                        ExitCode = 0

                    Else
                        ExitCode = -1
                        Try
                            ' The tool's output is saved next to the firmware file, for example
                            ' fw.hex gives fw.hex.txt. A failure to write it is ignored so that
                            ' the -1 result still stands.
                            My.Computer.FileSystem.WriteAllText(FileName & ".txt", sOutput, False)
                        Catch eFile As System.Exception
                        End Try

                    End If
                Else
                    ExitCode = -100
                    Try
                        ' The tool is killed and waited on so it no longer holds the port before
                        ' Finally reconnects the driver.
                        procLoadFW.Kill()
                        procLoadFW.WaitForExit()
                    Catch eKill As System.Exception
                    End Try
                    Throw New Exception("Timeout")
                End If
                End Using
            Else
                Throw New Exception("Bootloader not found")
            End If
        Catch eFW As System.Exception
            ' The error is held rather than thrown here so that Finally can reconnect first and
            ' then rethrow it.
            _error = eFW
        Finally
            System.Threading.Thread.Sleep(200)
            Parent.Parent.Driver.Connect()
            If _error IsNot Nothing Then Throw _error
        End Try


    End Sub

    ''' <summary>
    ''' Handles frames the driver receives while acting as a server. Only command bytes 0x00, 0x03
    ''' are processed; every other frame is left with Ack False. Any exception is swallowed by the
    ''' empty Catch. This covers a command shorter than two bytes or a one-byte payload too short
    ''' for ToUInt16, and in the payload case the entry has already been created but SaveDevInfo is
    ''' skipped.
    ''' </summary>
    Private Sub ServerReceivedData(Address As Byte, Command As Byte(), Data As Byte(), ByRef Ack As Boolean, Annidato As Boolean)
        Try
            'ack non ancora gestire l'ack da parte del dispositivo, devono rispondere ack!
            'attualmente mettere ack = true fa si che non ritorni risposte
            'ma non ci sono ack dal server
            Ack = False

            Dim str As String = ""
            'L'atto 3 è il metodo dei pro di metternsi sulle porte ocm e gestire i life message
            If Command(0) = &H0 And Command(1) = &H3 Then
                ' Ack is set only for life messages; per the note above, a True Ack means no reply
                ' is returned.
                Ack = True
                Dim con As ConnectedC312 = Nothing
                ' The first message from an address creates its entry; later messages reuse it.
                If Me.ConnectedDeviceList.ContainsKey([Address]) Then
                    con = Me.ConnectedDeviceList.Item([Address])
                Else
                    con = New ConnectedC312
                    con.Address = [Address]
                    Me.ConnectedDeviceList.Add([Address], con)
                End If

                ' An empty payload registers the device but sets neither LastLifeMessage nor
                ' LifeMessageTime. Such an entry keeps LastLifeMessage at Nothing, which GetLogVar
                ' skips, so it never expires on its own.
                If Data Is Nothing OrElse Data.Length = 0 Then
                    If Me.Log = True Then
                        str = String.Format("Ricevuto LIFE MESSAGE da indirizzo {0}", Address)
                        str &= vbCrLf
                        Me.LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    End If
                Else

                    'Global Life message su 2 byte: Bit 15 = Smart Browser; BIt 0..14 = Tempo di trasmissione in minuti (espresso in modo unsigned)
                    con.LifeMessageTime = BitConverter.ToUInt16(Data, 0)

                    ' The timestamp is refreshed only for timed messages, and it is the reference
                    ' point for expiry in GetLogVar.
                    con.LastLifeMessage = Now
                    If Me.Log = True Then
                        str = String.Format("Ricevuto LIFE MESSAGE da indirizzo {0}, TempoLifeMessage: {1}", [Address], con.LifeMessageTime.ToString())
                        str &= vbCrLf
                        Me.LogWithSizeControl(GlobalFunctions.GetAssemblyDirectory() & "\" & Me.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt", str)
                    End If
                End If

                ' Persists the list after every life message, so a restart reloads the same
                ' devices through LoadDevInfo.
                SaveDevInfo()
            End If
        Catch ex As Exception

        End Try

    End Sub

#Region "Log Vars"
    ''' <summary>
    ''' Answers named queries from the log interface; unknown names return Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WD9040"
            Case "AddressDriver"
                Return MyBase.Address
            Case "DeviceList"
                ' The values are copied into a list first, because removing entries from the
                ' dictionary while enumerating its Values would throw.
                Dim lst As New List(Of ConnectedC312)(Me.ConnectedDeviceList.Values)
                Dim rimosso As Boolean = False
                For Each dev As ConnectedC312 In lst
                    If dev.LastLifeMessage <> Nothing Then
                        ' An entry expires 5 × the minutes in bits 0 to 14 of LifeMessageTime
                        ' after its last message; bit 15 is the Smart Browser flag. For example,
                        ' a time of 10 drops it 50 minutes later, and a time of 0 drops it on the
                        ' first read after the message.
                        If dev.LastLifeMessage.AddMinutes((dev.LifeMessageTime And &H7FFF) * 5) < Now Then
                            Me.ConnectedDeviceList.Remove(dev.Address)
                            rimosso = True
                        End If
                    End If
                Next
                ' Settings are rewritten only when at least one entry expired.
                If rimosso = True Then Me.SaveDevInfo()
                ' Returns the surviving entries as a serialized ConnectedC312 array, which is why
                ' that class is marked Serializable.
                Return BinSerializeEx.ObjectToBytes(Me.ConnectedDeviceList.Values.ToArray)
            Case "IsAlsoServer"
                Return Parent.Parent.Driver.IsAlsoServer
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Supports removing one device by address, clearing the whole list, and toggling the driver's
    ''' server mode. Unknown names are ignored.
    ''' </summary>
    Public Overrides Sub SetLogVar(Name As String, Value As Object)
        Select Case Name
            Case "DeviceListCancelDevice"
                ' Value must convert to Byte. Removing an address that is not in the list changes
                ' nothing and saves nothing.
                Dim Address As Byte = CType(Value, Byte)
                If Me.ConnectedDeviceList.ContainsKey(Address) = True Then
                    Me.ConnectedDeviceList.Remove(Address)
                    SaveDevInfo()
                End If
            Case "DeviceListCancelAllDevices"
                Me.ConnectedDeviceList.Clear()
                SaveDevInfo()
            Case "IsAlsoServer"
                Parent.Parent.Driver.IsAlsoServer = CType(Value, Boolean)
        End Select
    End Sub
#End Region

#Region "Windows Vars"

    ''' <summary>
    ''' Exposes properties only for firmware version, serial number, channel and firmware load. Any
    ''' other variable, any unknown property, or any exception (such as a failed ItemFromID) returns
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
        Try
            Dim [var] As Var = Vars.ItemFromID(VarName)
            Select Case CType([var].Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LOAD_FIRMWARE
                    Select Case PropName
                        Case "VarMon"
                            ' VarMon is returned as Short rather than as its own type.
                            Return CShort([var].VarMon)
                        Case "Value"
                            Return [var].Value
                        Case "PolledValueAcquired"
                            Return [var].PolledValueAcquired
                        Case "Interval"
                            Return [var].Interval
                        Case "ValueIsValid"
                            Return [var].ValueIsValid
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

    Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
    End Sub

    ''' <summary>
    ''' Reads are allowed only for the listed variables; VAR_AVVIO and any others return Nothing
    ''' instead of throwing.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim [var] As Var = Vars.ItemFromID(VarName)
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_RESET_DEVICE, VARS_SM1W.VAR_BOOTLOADER
                Return [var].Read(New ArrayList)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim [var] As Var = Vars.ItemFromID(VarName)
        Select Case CType([var].Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LOAD_FIRMWARE
                ' Value becomes Args(0) for NetRequest. For VAR_LOAD_FIRMWARE it must therefore
                ' already be the {file, flag} Object array.
                Dim args As New ArrayList
                args.Add(Value)
                Return [var].Write(args)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

    ''' <summary>
    ''' No client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' A new window is loaded from the UI library and initialised on each Get.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance As iDeviceWindow
        Get
            Dim w As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WD9040")
            w.Init("", Me, Me)
            Return w
        End Get
    End Property

    ''' <summary>
    ''' Creates this device's variables from one VarAddress whose ID and EnumID are reassigned
    ''' before each Add. Simulation creates only the serial number and firmware version as
    ''' SimVarAnalog; real mode creates seven variables.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

        Dim conf As New VarConfig
        Dim proto As ProtocolConfig
        With Parent.Parent.Driver
            proto = .DefaultShortOperation
        End With
        Dim defLongProto As ProtocolConfig
        With Parent.Parent.Driver
            defLongProto = .DefaultLongOperation
        End With
        Dim nc As NetConfig = TheVarAddress.NetConfig
        With nc
            ' DTR and RTS are enabled on the port before any variable is created, and the changed
            ' config is assigned back to the address.
            .Port.DTREnabled = True
            .Port.RTSEnabled = True
        End With
        TheVarAddress.NetConfig = nc
        If Not TheVarAddress.NetConfig.Simulating Then
            conf.DataloggerSupported = False
            TheVarAddress.VarConfig = conf
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            Dim [var] As Var = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)
            ' Serial number, channel and firmware load take their value both on read and on write;
            ' the other variables keep the default behaviour.
            CType([var], CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_WRITE)

            TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)
            CType([var], CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_WRITE)

            TheVarAddress.ID = VARS_SM1W.VAR_RESET_DEVICE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_RESET_DEVICE
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)

            TheVarAddress.ID = VARS_SM1W.VAR_BOOTLOADER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_BOOTLOADER
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)

            TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)

            TheVarAddress.ID = VARS_SM1W.VAR_LOAD_FIRMWARE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_LOAD_FIRMWARE
            [var] = _vars.Add(Me, TheVarAddress)
            [var].ProtocolConfig.GetValuesFrom(proto)
            CType([var], CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_READ Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VV_SET_VALUE_ON_WRITE)

        Else
            ' In simulation only the two read-only identity variables exist, so all other IDs are
            ' absent from Vars.
            conf.DataloggerSupported = False
            TheVarAddress.VarConfig = conf


            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim _svar As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            _svar.ProtocolConfig.GetValuesFrom(proto)
            _vars.Add(_svar)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _svar = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            _svar.ProtocolConfig.GetValuesFrom(proto)
            _vars.Add(_svar)
        End If
    End Sub

    ''' <summary>
    ''' Port settings must be set on the NetConfig before InitBase receives the address. USB or
    ''' virtual serial ports use 4800 baud 8N1, a COM server uses 9600 baud 8N1, and other port
    ''' types keep their existing settings.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        Me._deviceType = DEVICE_TYPE.DT_GATWAY
        Me._deviceModel = DEVICE_MODEL_SM1W.DM_D9040.ToString
        Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_D9040
        Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim nc As NetConfig = TheVarAddress.NetConfig

        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COMSERIALUSB Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COMSERIALVIRTUAL Then
            nc.Port.Settings = (New COMMSettings(4800, 8, Parity.None, StopBits.One)).ToString()
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COMSERVER Then
            nc.Port.Settings = (New COMMSettings(9600, 8, Parity.None, StopBits.One)).ToString()
            ' A COM server port also switches the driver into server mode, which lets life
            ' messages arrive through ServerReceivedData.
            TheParent.Parent.Driver.IsAlsoServer = True
        End If

        TheVarAddress.NetConfig = nc

        MyBase.InitBase(TheParent, TheVarAddress)

        Me.Name = "Smart1 D9040 Gateway " & TheVarAddress.FullFriendlyAddress

        ' Runs after InitBase because it reads the settings scoped by Me.Address through _parent.
        LoadDevInfo()

        ' Terminate must remove this same handler, or the driver keeps calling into a terminated
        ' device.
        AddHandler _parent.Parent.Driver.ServerReceivedData, AddressOf ServerReceivedData

    End Sub

    Protected Overrides Sub Terminate()
        RemoveHandler _parent.Parent.Driver.ServerReceivedData, AddressOf ServerReceivedData
    End Sub

#Region "Gestione DeviceList"
    ''' <summary>
    ''' Reads back the indexed keys written by SaveDevInfo. With a saved count of 2 it reads
    ''' address0/address1, lastLifeMessage0/1 and tempoLifeMessage0/1. Missing values default to 0
    ''' and Date.MinValue.
    ''' </summary>
    Private Sub LoadDevInfo()
        If Me._parent IsNot Nothing Then
            ' DirectCast requires the stored count to be a boxed Integer. Leftover indexed keys
            ' beyond this count are ignored.
            Dim n As Integer = DirectCast(Me._parent.Parent.Settings.GetVal(Me.Address, "ConnectedDeviceListCount", 0), Integer)
            If n > 0 Then
                For i As Integer = 0 To n - 1
                    Dim con As New ConnectedC312
                    con.Address = DirectCast(Me._parent.Parent.Settings.GetVal(Me.Address, "address" & i, CByte(0)), Byte)
                    con.LastLifeMessage = DirectCast(Me._parent.Parent.Settings.GetVal(Me.Address, "lastLifeMessage" & i, Date.MinValue), Date)
                    con.LifeMessageTime = CType(Me._parent.Parent.Settings.GetVal(Me.Address, "tempoLifeMessage" & i, 0), UShort)
                    Me.ConnectedDeviceList.Add(con.Address, con)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the count and then each entry under index keys 0 to Count-1 in the dictionary's
    ''' enumeration order. Keys from a previously longer list are not deleted; the count keeps them
    ''' from being read.
    ''' </summary>
    Private Sub SaveDevInfo()
        If Me._parent IsNot Nothing Then
            Me._parent.Parent.Settings.SetVal(Me.Address, "ConnectedDeviceListCount", Me.ConnectedDeviceList.Count)
            If Me.ConnectedDeviceList.Count > 0 Then
                For i As Integer = 0 To Me.ConnectedDeviceList.Count - 1
                    Me._parent.Parent.Settings.SetVal(Me.Address, "address" & i, Me.ConnectedDeviceList.Values(i).Address)
                    Me._parent.Parent.Settings.SetVal(Me.Address, "lastLifeMessage" & i, Me.ConnectedDeviceList.Values(i).LastLifeMessage)
                    Me._parent.Parent.Settings.SetVal(Me.Address, "tempoLifeMessage" & i, Me.ConnectedDeviceList.Values(i).LifeMessageTime)
                Next
            End If
        End If
    End Sub
#End Region

End Class

''' <summary>
''' GetLogVar serializes arrays of this class with BinSerializeEx.ObjectToBytes.
''' </summary>
<Serializable()>
Public Class ConnectedC312
    Public Address As Byte
    ''' <summary>
    ''' Nothing means Date.MinValue here, which marks a device that has only sent empty life
    ''' messages and is therefore exempt from expiry.
    ''' </summary>
    Public LastLifeMessage As Date = Nothing
    Public LifeMessageTime As UInt16 = 0
End Class
