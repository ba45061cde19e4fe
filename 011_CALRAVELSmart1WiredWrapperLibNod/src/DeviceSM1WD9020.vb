' Defines three serializable field holders (setting flags, an event record and a state wrapper)
' and the SM1WD9020 device node, which exposes a fixed set of SM1W variables. ReadVar and WriteVar
' wrap an accepted variable in a TaskSM1W queued at normal priority. NetRequest handles the task
' command by dispatching on action and variable ID to helpers that issue driver requests, then
' publishes the result with SetVarValueByNetRequestEx. CreateVars builds either the real variable
' set or two simulated ones, depending on the address's Simulating flag. Init fixes the device
' identity and serial settings before calling InitBase, and LoadFirmware hands the serial port to
' an external bootloader process for the length of a load.
Imports System.IO
Imports ZabutLegacy.ChiaveUnlock
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Proprieta
Imports ZabutLegacy.Seller
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Vars
Imports CALRAVEL.VarsGroup
Imports CALRAVEL.Datalogger
Imports CALRAVEL.LogicFunctions
Imports CALRAVEL.UserAccounts
Imports CALRAVEL.Authentication
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Exceptions

''' <summary>
''' Plain serializable set of boolean flags and byte settings; the empty constructor leaves every
''' field at False or 0.
''' </summary>
<Serializable()> Public Class CRFProprities
    Public Debug As Boolean
    Public BuzzerEn As Boolean
    Public Trackmoon As Boolean
    Public DebugMasterCard As Boolean
    Public Memoeventi As Boolean
    Public reletype As Boolean
    Public joinrele1 As Boolean
    Public joinrele2 As Boolean
    Public tagstart As Byte
    Public tagend As Byte
    Public Rele_time As Byte
    Public Sub New()
    End Sub
End Class
''' <summary>
''' cardnum(6) holds seven bytes, indices 0 to 6, because a VB array bound is the upper index rather
''' than the length.
''' </summary>
<Serializable()> Public Class CRFEvents
    Public Data As DateTime
    Public RFnum As Byte
    Public cardpresent As Byte
    Public cardnum(6) As Byte
    Public Eventnum As UInt16
    Public Sub New()
    End Sub
End Class
<Serializable()> Public Class CRFState
    Public LEvent As CRFEvents
    Public numEv As UInt16
    Public ROL As Byte
    ''' <summary>
    ''' Creating LEvent here means a new state never holds a null event; numEv and ROL start at 0.
    ''' </summary>
    Public Sub New()
        LEvent = New CRFEvents
    End Sub
End Class

Partial Public Class DeviceSM1WD9020
    Inherits CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.DeviceSM1W


    ''' <summary>
    ''' No setup happens here; identity and port settings are applied later in Init.
    ''' </summary>
    Public Sub New()
    End Sub


#Region " Declarations "

#End Region

#Region " Inherited members from Device "

    ''' <summary>
    ''' Tasks are linked only when both are plain reads (read or poll-read) or both are datalogger
    ''' reads, and both target the same variable EnumID; a plain read and a datalogger read of the
    ''' same variable are not linked, and any other action pair returns False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.DA_READ, TASK_ACTION.DA_POLLREAD

                Select Case task2.Command.Action
                    Case TASK_ACTION.DA_READ, TASK_ACTION.DA_POLLREAD
                        If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then
                            Return True
                        End If
                End Select

            Case TASK_ACTION.DA_READ_DATALOGGER, TASK_ACTION.DA_POLLREAD_DATALOGGER

                Select Case task2.Command.Action
                    Case TASK_ACTION.DA_READ_DATALOGGER, TASK_ACTION.DA_POLLREAD_DATALOGGER
                        If task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID Then
                            Return True
                        End If
                End Select
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only these five IDs are queued; any other ID, VAR_MODEL included, throws
    ''' NODE_NOT_IMPLEMENTED before a task is created.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult

        Select Case CType(theVar.Address.EnumID, VARS_SM1W)

            Case VARS_SM1W.VAR_SERIAL_NUMBER,
        VARS_SM1W.VAR_FIRMWARE_VERSION,
        VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_RESET_DEVICE

                ' The task carries the driver reached through the parent's parent plus the
                ' caller's args, and TaskAdd's async result goes back to the caller.
                Dim aTask As New CALRAVEL.Smart1.Wired.WrapperLib.Tasks.TaskSM1W(TASK_ACTION.DA_READ, _parent.Parent.Driver, Me, theVar, args)
                Return TaskAdd(aTask, TASK_PRIORITY.TP_NORMAL)

            Case Else
                Throw (New CALRAVELException(CALRAVEL_ERR.NODE_NOT_IMPLEMENTED, "ReadVar undefined Var"))

        End Select

    End Function

    ''' <summary>
    ''' Writable IDs are serial number, channel and firmware load; reset goes through the read path
    ''' instead.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult

        Select Case CType(theVar.Address.EnumID, VARS_SM1W)

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LOAD_FIRMWARE
                Dim aTask As New CALRAVEL.Smart1.Wired.WrapperLib.Tasks.TaskSM1W(TASK_ACTION.DA_WRITE, _parent.Parent.Driver, Me, theVar, args)
                Return TaskAdd(aTask, TASK_PRIORITY.TP_NORMAL)

            Case Else
                Throw (New CALRAVELException(CALRAVEL_ERR.NODE_NOT_IMPLEMENTED, "WriteVar - invalid variable"))

        End Select

    End Function

    ''' <summary>
    ''' Left empty, so a variable change triggers no device action here.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal theVar As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Each branch calls a helper that fills a local value through driver requests and then
    ''' publishes it; if a helper throws, the publish call is never reached and no value is set.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = args.Command
        Select Case cmd.Action

            Case TASK_ACTION.DA_READ, TASK_ACTION.DA_POLLREAD

                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        Dim dat As String = String.Empty
                        ReadModel(cmd, dat)
                        SetVarValueByNetRequestEx(cmd.Var, dat)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim dat As String = String.Empty
                        ReadFirmware(cmd, dat)
                        SetVarValueByNetRequestEx(cmd.Var, dat)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim dat As String = String.Empty
                        ReadSerialNumber(cmd, dat)
                        SetVarValueByNetRequestEx(cmd.Var, dat)

                    Case VARS_SM1W.VAR_SCHANNEL
                        Dim dat As Integer = 0
                        ReadSchannel(cmd, dat)
                        SetVarValueByNetRequestEx(cmd.Var, dat)

                    Case VARS_SM1W.VAR_ANALOG_INPUT

                        Dim dat() As Byte = Nothing
                        ReadTab(cmd, dat)
                        ' A missing reply buffer becomes a zero-length array, so the published
                        ' value is never Nothing.
                        If dat Is Nothing Then
                            Dim lisDat As New List(Of Byte)
                            dat = lisDat.ToArray
                        End If

                        SetVarValueByNetRequestEx(57, dat)

                    Case VARS_SM1W.VAR_RESET_DEVICE
                        ' Reset takes no payload; once the request returns, the var is set to True
                        ' to record that the reset was sent.
                        ResetDevice(cmd)
                        SetVarValueByNetRequestEx(cmd.Var, True)

                    Case Else
                        Throw (New CALRAVELException(CALRAVEL_ERR.NODE_NOT_IMPLEMENTED, "undefined Var"))

                End Select

            Case TASK_ACTION.DA_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' In simulation the serial write is skipped entirely, so neither the
                        ' device request nor the publish happens.
                        If cmd.Var.Address.NetConfig.Simulating Then Exit Select

                        ' The first arg is the value passed to ExecuteVarWrite; ToString lets
                        ' non-string values through.
                        Dim dat As String = cmd.Args(0).ToString
                        WriteSerialNumber(cmd, dat)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, dat)

                    Case VARS_SM1W.VAR_SCHANNEL
                        ' Implicit conversion from Object, so a non-numeric argument fails here
                        ' before any bytes are sent.
                        Dim dat As Integer = cmd.Args(0)
                        WriteSchannel(cmd, dat)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SCHANNEL, dat)

                    Case VARS_SM1W.VAR_LOAD_FIRMWARE

                        ' For a firmware load the single arg is itself an Object array: element 0
                        ' is the firmware file path, element 1 the flag that adds -m to the tool
                        ' arguments.
                        Dim argums() As Object = cmd.Args(0)

                        Dim FileName As String = argums(0).ToString
                        Dim WriteEEProm As Boolean = argums(1)

                        Dim dat As Integer = 0
                        LoadFirmware(cmd, FileName, WriteEEProm, dat)
                        ' The var takes the LoadFirmware exit code: 0 means success and -1 means
                        ' verify or write failed. A timeout or a missing tool throws instead.
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_LOAD_FIRMWARE, dat)

                    Case Else
                        'Not possible

                        Throw (New CALRAVELException(CALRAVEL_ERR.NODE_NOT_IMPLEMENTED, "Net Request undefined Var"))

                End Select
            Case Else
                'Not possible
                Throw (New CALRAVELException(CALRAVEL_ERR.NODE_NOT_IMPLEMENTED, "undefined Action"))
        End Select

    End Sub

    ''' <summary>
    ''' Only the first byte of the first reply argument is used, so the channel always comes back in
    ''' the range 0 to 255.
    ''' </summary>
    Protected Sub ReadSchannel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Schannel As Integer)

        SimpleReadRequest(VARS_SM1W.VAR_SCHANNEL, cmd)
        Dim iRetParameter As Integer = 0
        Dim bFW() As Byte = cmd.RtnArgs(iRetParameter) : iRetParameter += 1
        Schannel = bFW(0)

    End Sub


    ''' <summary>
    ''' Sends a one-byte payload; Schannel is narrowed to Byte on assignment, so a value above 255
    ''' or below 0 raises OverflowException before anything is sent.
    ''' </summary>
    Protected Sub WriteSchannel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Schannel As Integer)

        Dim CmdArgs As New TaskCommandEventArgs(cmd)

        Dim OutBuffer1(0) As Byte : Dim iOutBuffer1 As Integer = 0
        OutBuffer1(iOutBuffer1) = Schannel : iOutBuffer1 += 1

        With cmd
            With .Args
                ' Clearing first leaves the list holding exactly the write command code followed
                ' by the payload, which is what DriverRequest receives.
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_SCHANNEL))
                .Add(OutBuffer1)
            End With
            .DriverRequest(CmdArgs)
        End With

    End Sub

    ''' <summary>
    ''' Returns the first reply argument as it is; NetRequest turns Nothing into an empty array.
    ''' </summary>
    Protected Sub ReadTab(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Tab() As Byte)
        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
        Dim iRetParameter As Integer = 0
        Dim bpieni() As Byte = cmd.RtnArgs(iRetParameter) : iRetParameter += 1
        Tab = bpieni

    End Sub
    ''' <summary>
    ''' Issues the reset as a simple read request and ignores any reply.
    ''' </summary>
    Protected Sub ResetDevice(ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        SimpleReadRequest(VARS_SM1W.VAR_RESET_DEVICE, cmd)


    End Sub
    ''' <summary>
    ''' The driver is disconnected first so the bootloader tool can open the serial port itself,
    ''' and the 200 ms pause gives the port time to close. If the tool file does not exist,
    ''' nothing runs and a FileNotFoundException is raised.
    ''' </summary>
    Protected Sub LoadFirmware(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal FileName As String, ByVal WriteEEprom As Boolean, ByRef ExitCode As Integer)

        Parent.Parent.Driver.Disconnect()
        System.Threading.Thread.Sleep(200)

        ' exc keeps any failure so that Finally can reconnect the driver before rethrowing;
        ' without this the port would stay disconnected after a failed load.
        Dim exc As Exception = Nothing

        Try

            ' Relative path, so it resolves against the process's current working directory.
            Dim an1310clexe As String = "Bootloader\" & "AN1310cl.exe"

            If System.IO.File.Exists(an1310clexe) Then

                Dim psi As New ProcessStartInfo
                psi.FileName = an1310clexe

                If WriteEEprom Then

                    ' Port address and a fixed 115200 baud go to the tool; embedded quotes are
                    ' removed so the path stays one quoted argument. The other branch differs only
                    ' by the -m flag.
                    psi.Arguments = String.Format("-d {0} -b 115200 -p -m -v ""{1}""", cmd.Var.Address.NetConfig.Port.Address, FileName.Replace("""", String.Empty))


                Else

                    psi.Arguments = String.Format("-d {0} -b 115200 -p -v ""{1}""", cmd.Var.Address.NetConfig.Port.Address, FileName.Replace("""", String.Empty))


                End If

                'redireziono stdout
                psi.RedirectStandardOutput = True
                ' UseShellExecute must be False for standard output redirection to work.
                psi.UseShellExecute = False

                'inizializzo il processo con le info che gli voglio dare
                Using p As New Process()
                p.StartInfo = psi

                'standard output per cercare il messaggio di verifica
                Dim outputAn13 As String
                'avvio il programma e attendo(max 2 minuti, se non è finito, ho sbagliato a caricare l'IOD)
                p.Start()
                ' Output is drained asynchronously before waiting, so a tool that fills the pipe
                ' buffer cannot stall and make WaitForExit time out.
                Dim readOut As System.Threading.Tasks.Task(Of String) = p.StandardOutput.ReadToEndAsync()
                ' Waits at most 120000 ms, which is two minutes.
                If p.WaitForExit(120000) Then

                    ' Result blocks until the reader reaches end of stream, which comes once the
                    ' process has exited.
                    outputAn13 = readOut.Result


                    'in outputAn13 avrò tutto l'output, in base ad esso posso capire se ho programmato la memoria o meno, se ho qualche errore
                    If outputAn13.Contains("Verify success") And outputAn13.Contains("Write complete") Then

                        ' Both text markers must appear in the output; either one alone gives -1.
                        ExitCode = 0

                    Else

                        ExitCode = -1
                        'in caso di errore, salvo il file di log del programmatore su disco, per eventuali debug
                        Try
                            ' The log is written beside the firmware file, e.g. a path app.hex
                            ' gives app.hex.txt; a failed save is ignored so the exit code still
                            ' stands.
                            My.Computer.FileSystem.WriteAllText(FileName & ".txt", outputAn13, False)
                        Catch ex As Exception
                        End Try
                    End If
                Else
                    ' -100 is stored before the throw, but the exception propagates through
                    ' Finally, so NetRequest never reaches its publish call with it.
                    ExitCode = -100
                    Try
                        ' Kill raises InvalidOperationException if the process has already exited;
                        ' that case is ignored so the timeout is still reported.
                        p.Kill()
                    Catch ex As InvalidOperationException
                    End Try
                    Throw New Exception("Timeout")
                End If
                End Using
            Else
                Throw New FileNotFoundException("Bootloader tool not found", an1310clexe)
            End If

        Catch ex As Exception
            exc = ex

        Finally
            ' The same pause as before the load, giving the tool's port close time to complete
            ' before the driver reopens it.
            System.Threading.Thread.Sleep(200)
            Parent.Parent.Driver.Connect()
            If exc IsNot Nothing Then Throw exc

        End Try
    End Sub
    ''' <summary>
    ''' Answers only these two names; every other name yields Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WD9020"
            Case "AddressDriver"
                Return MyBase.Address
        End Select
        'No changes, no datalogger is used into DeviceSM1WD9020 class
        Return Nothing
    End Function
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        'No changes, no datalogger is used into DeviceSM1WD9020 class

    End Sub

    ''' <summary>
    ''' Reset is not listed, so its properties read as Nothing; VarMon is returned as a Short.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object

        Dim TheVar As Var = Vars.ItemFromID(VarName)

        ' If ItemFromID returns Nothing, the dereference below throws inside this Try and the
        ' caller gets Nothing.
        Try

            Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LOAD_FIRMWARE
                    Select Case PropName
                        Case "VarMon" : Return CShort(TheVar.VarMon)
                        Case "Value" : Return TheVar.Value
                        Case "PolledValueAcquired" : Return TheVar.PolledValueAcquired
                        Case "Interval" : Return TheVar.Interval
                        Case "ValueIsValid" : Return TheVar.ValueIsValid
                        Case Else : Return Nothing
                    End Select

                Case Else
                    Return Nothing

            End Select

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ignores every property write.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)


    End Sub
    ''' <summary>
    ''' Only the five readable IDs start a read, with an empty argument list; other IDs return
    ''' Nothing instead of throwing as ReadVar does.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim TheVar As Var = Vars.ItemFromID(VarName)
        Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, _
                VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_RESET_DEVICE

                Return TheVar.Read(New ArrayList)

            Case Else
                Return Nothing

        End Select

    End Function
    ''' <summary>
    ''' Value becomes the single element of the argument list, matching the Args(0) that the write
    ''' branches of NetRequest read.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim TheVar As Var = Vars.ItemFromID(VarName)

        Select Case CType(TheVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SCHANNEL, VARS_SM1W.VAR_LOAD_FIRMWARE
                Dim l As New ArrayList
                l.Add(Value)
                Return TheVar.Write(l)

            Case Else
                Return Nothing
        End Select

    End Function

    ''' <summary>
    ''' No client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing

    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow

        Get

            ' Loads the window by library file and type name, then initialises it with an empty
            ' first argument and this device in the other two roles.
            Dim win As iDeviceWindow = LoadWindow( _
                "CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", _
                "fSM1WD9020")
            win.Init("", Me, Me)
            Return win

        End Get

    End Property


    ''' <summary>
    ''' One VarAddress is reused for every variable, with ID and EnumID set just before each Add;
    ''' all vars share one VarConfig and the driver's short-operation protocol settings.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

        Dim varConfig As New VarConfig

        'Protocol configuration for all vars
        With Parent.Parent.Driver

            Dim SP As ProtocolConfig = .DefaultShortOperation
            Dim LP As ProtocolConfig = .DefaultLongOperation


            ' DTR and RTS are switched on in a local copy of NetConfig, which is then assigned
            ' back to the address.
            Dim nc As NetConfig = TheVarAddress.NetConfig
            'Specific for serial ports
            nc.Port.DTREnabled = True
            nc.Port.RTSEnabled = True
            TheVarAddress.NetConfig = nc

            ' Real mode registers six vars: firmware version, serial number, channel, analog
            ' input, reset and firmware load; the model is not registered.
            If Not TheVarAddress.NetConfig.Simulating Then
                varConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = varConfig

                'POLLED VARS
                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(SP)

                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                Dim varSerial As Var = _vars.Add(Me, TheVarAddress)
                varSerial.ProtocolConfig.GetValuesFrom(SP)
                ' Serial, channel and firmware-load vars get VBH_INHERIT value behaviour; firmware
                ' version, analog input and reset are not given a behaviour here.
                CType(varSerial, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBH_INHERIT)

                TheVarAddress.ID = VARS_SM1W.VAR_SCHANNEL.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SCHANNEL
                Dim varSchannel As Var = _vars.Add(Me, TheVarAddress)
                varSchannel.ProtocolConfig.GetValuesFrom(SP)
                CType(varSchannel, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBH_INHERIT)

                TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(SP)

                TheVarAddress.ID = VARS_SM1W.VAR_RESET_DEVICE.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_RESET_DEVICE
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(SP)

                TheVarAddress.ID = VARS_SM1W.VAR_LOAD_FIRMWARE.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_LOAD_FIRMWARE
                Dim varfirmware As Var = _vars.Add(Me, TheVarAddress)
                varfirmware.ProtocolConfig.GetValuesFrom(SP)
                CType(varfirmware, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBH_INHERIT)


            Else

                'Simulating
                'Only 2 vars for first module
                varConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = varConfig

                'POLLED VARS
                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                ' Simulated vars are built as SimVarAnalog and added as ready objects rather than
                ' through _vars.Add(Me, address).
                Dim SimVarSerial As New SimVarAnalog(Me, TheVarAddress)
                SimVarSerial.ProtocolConfig.GetValuesFrom(SP)
                _vars.Add(SimVarSerial)


                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
                TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                Dim SimVarFirmVersion As New SimVarAnalog(Me, TheVarAddress)
                SimVarFirmVersion.ProtocolConfig.GetValuesFrom(SP)
                _vars.Add(SimVarFirmVersion)
            End If
        End With

    End Sub
    ''' <summary>
    ''' Identity fields come first because _vars.Add needs the model, and port settings are written
    ''' before InitBase receives the address.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

        _deviceType = DEVICE_TYPE.DT_SM1_WIRED
        _deviceModel = DEVICE_MODEL_SM1W.DM_D9020.ToString ' Must be set before to call _vars.Add
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_D9020
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        'Specific for serial ports:
        'Common Inizialization
        Dim nc As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        ' Local serial and Modbus RTU ports run at 4800 baud, remote serial ports at 9600, both 8
        ' data bits, no parity and one stop bit; other port types keep their existing settings.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_LOCALSERIALPORT _
            Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_MODBUS_RTU Then

            Dim st As COMMSettings = New COMMSettings(4800, _
                                       8, _
                                       System.IO.Ports.Parity.None, _
                                       System.IO.Ports.StopBits.One)
            nc.Port.Settings = st.ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_REMOTESERIALPORT Then
            Dim st As COMMSettings = New COMMSettings(9600, _
                                       8, _
                                       System.IO.Ports.Parity.None, _
                                       System.IO.Ports.StopBits.One)
            nc.Port.Settings = st.ToString

        End If
        TheVarAddress.NetConfig = nc

        MyBase.InitBase(TheParent, TheVarAddress)
        ' The display name combines a fixed label with the address's FullFriendlyAddress.
        MyBase.Name = "Smart1 D9020 Gateway " & TheVarAddress.FullFriendlyAddress
    End Sub

    ''' <summary>
    ''' Does nothing when the device is terminated.
    ''' </summary>
    Protected Overrides Sub Terminate()

    End Sub

#End Region


End Class
