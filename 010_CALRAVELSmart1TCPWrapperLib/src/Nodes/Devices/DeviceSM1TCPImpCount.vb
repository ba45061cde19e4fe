' Drives a Smart1 TCP pulse-counter device: it turns variable reads and writes into queued tasks,
' then, in NetRequest, turns each task into protocol reads or writes whose replies are decoded
' into structures and published as variable values. Reads of the real-time or datalogger-channel
' variables fetch one real-time frame and spread it over many channel variables, and at most once
' an hour they also write the current time to the device. A write task on a datalogger channel
' drives ReadDataloggerTemp, which pulls device memory in chunks, rebuilds timestamped records and
' queues them as datalogger blocks on the channel variables. The flags _OldFw and _FwR2 are shared
' state: they are set by firmware and setup or printer reads and then pick the header offsets,
' record stride and payload sizes used by later reads and writes. CreateVars must run first,
' because every other method looks its variables up by VARS_SM1TCP id.
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports StruttureDati.Datalogger
Imports ZabutLegacy

Namespace Nodes.Devices


    ''' <summary>
    ''' Pulse-counter variant of the Ethernet probe device. It overrides the task routing, the reply
    ''' decoding and the variable set of its base, and reuses base helpers such as
    ''' SimpleReadRequest, ReadEEPROM, WriteDLTime and WriteCommands for the transport.
    ''' </summary>
    Public Class DeviceSM1TCPIMPCOUNT
        Inherits DeviceSM1TCPPROBEETH


        ''' <summary>
        ''' Set to True when the firmware string read from the device is exactly "0.0.2". Nothing in
        ''' this class sets it back to False. It makes writesetup send its shortest 21-byte setup
        ''' payload, and GetLogVar exposes it as "_oldFw".
        ''' </summary>
        Dim _OldFw As Boolean = False
        ''' <summary>
        ''' Marks the newer firmware layout. It is set by the "6.0.0" firmware check in NetRequest,
        ''' by Readsetup when the reply is longer than 28 bytes and by ReadPrinterSettings when the
        ''' reply is 79 bytes. Once True it selects the 9-byte datalogger header, the 134-byte
        ''' record stride, the 40-byte setup payload and the 79-byte printer payload.
        ''' </summary>
        Dim _FwR2 As Boolean = False
        ''' <summary>
        ''' Caches the firmware string so that the datalogger write path reads the firmware only
        ''' once. An empty string means it has not been read yet.
        ''' </summary>
        Private _FwVersion As String = ""
#Region "Per LastDumpTime"
        ''' <summary>
        ''' Time of the last automatic DL_TIME write to the device. Init restores it from settings,
        ''' and the real-time read path compares it with Now to space those writes at least one hour
        ''' apart.
        ''' </summary>
        Private LastDlTime As DateTime = Now()

#End Region

#Region "CALRAVEL Functions"
        Enum SLOT_TIME As Integer
            FASCIA_0 = 0
            FASCIA_1 = 1
            FASCIA_2 = 2
            FASCIA_3 = 3
        End Enum

#Region "Init Overrides"

        ''' <summary>
        ''' Each access calls LoadWindow and then Init again, so every read of this property gives a
        ''' window object freshly bound to this device. The device is passed as both the second and
        ''' the third Init argument.
        ''' </summary>
        Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
            Get
                Dim TmpFDevice As iDeviceWindow

                TmpFDevice = Me.LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPImpCount")
                TmpFDevice.Init("", Me, Me)

                Return TmpFDevice
            End Get
        End Property
        ''' <summary>
        ''' Sets the type, model and origin identifiers, runs the base initialisation, names the
        ''' device and restores the hourly dump timestamp.
        ''' </summary>
        Public Overrides Sub Init(TheParent As Global.CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)
            _deviceType = DEVICE_TYPE.DT_IMPCOUNT
            _deviceModel = DEVICE_MODEL_SM1TCP.DM_IMPCOUNT.ToString()
            _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_IMPCOUNT
            _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString()
            ' The type, model and origin fields are assigned before this call, so they are already
            ' in place while the base initialisation runs.
            MyBase.InitBase(TheParent, TheVarAddress)
            ' The friendly address is appended directly with no separator, so the name is the
            ' fixed text followed at once by the address text.
            MyBase.Name = "Smart1 TCP Pulse Counter" & TheVarAddress.FullFriendlyAddress

            ' Restores LastDlTime from the parent's settings under the key "LastDlTime", with Now
            ' as the default. On a device that has never saved the key, the first automatic time
            ' write therefore happens only about one hour after Init. With no parent, the field
            ' keeps the value set when it was declared.
            If Not _parent Is Nothing Then LastDlTime = DirectCast(_parent.Parent.Settings.GetVal(Me.Address, "LastDlTime", Now()), DateTime)
        End Sub

#End Region

#Region "Device Overrides"

        ''' <summary>
        ''' Reports whether two tasks are linked. Both must be reads (plain or immediate) or both
        ''' must be writes (plain or immediate). Inside that, they must target the same variable id,
        ''' or both must target datalogger channel variables. Any mix of read and write, and any
        ''' other action such as TA_WRITE_AND_READ, gives False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(task1 As Global.CALRAVEL.Tasks.Task, task2 As Global.CALRAVEL.Tasks.Task) As Boolean
            'task1 is incoming (read or write?)
            Select Case task1.Command.Action
                Case TASK_ACTION.TA_READ, TASK_ACTION.TA_IMMEDIATE_READ
                    Select Case task2.Command.Action
                        Case TASK_ACTION.TA_READ, TASK_ACTION.TA_IMMEDIATE_READ
                            ' Same EnumID is enough. For example, two reads of VAR_SERIAL_NUMBER
                            ' are linked whatever their arguments are.
                            If (task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID) Then
                                Return True
                            Else
                                Select Case CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                                    ' These ranges compare the numeric enum values, so they depend
                                    ' on the declared order of VARS_SM1TCP. CHANNEL1..CHANNEL10
                                    ' and CHANNEL11..CHANNEL44 match only if the channel members
                                    ' are numbered in those runs. A read of CHANNEL3 and a read of
                                    ' CHANNEL40 are linked this way.
                                    Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL44
                                        Select Case CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)
                                            Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL44
                                                Return True
                                            Case Else
                                                Return False
                                        End Select
                                    Case Else
                                        Return False
                                End Select
                            End If
                        Case Else
                            Return False
                    End Select
                ' The write side applies the same rule as the read side: same id, or both ids in
                ' the channel ranges.
                Case TASK_ACTION.TA_WRITE, TASK_ACTION.TA_IMMEDIATE_WRITE
                    Select Case task2.Command.Action
                        Case TASK_ACTION.TA_IMMEDIATE_WRITE, TASK_ACTION.TA_WRITE
                            If (task1.Command.Var.Address.EnumID = task2.Command.Var.Address.EnumID) Then
                                Return True
                            Else
                                Select Case CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                                    Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL44
                                        Select Case CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)
                                            Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10, VARS_SM1TCP.VAR_DL_CHANNEL11 To VARS_SM1TCP.VAR_DL_CHANNEL44
                                                Return True
                                            Case Else
                                                Return False
                                        End Select
                                    Case Else
                                        Return False
                                End Select
                            End If
                        Case Else
                            Return False
                    End Select
                ' Covers TA_WRITE_AND_READ and any other action, so tasks created by WriteVar are
                ' never reported as linked here.
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Accepts a read only for the listed ids and queues it as a TA_READ task on the parent's
        ''' driver at normal priority. The decoding happens later in NetRequest, not here.
        ''' </summary>
        Protected Overrides Function ReadVar(var As Var, args As ArrayList) As Calcara.TaskAsyncResult
            Select Case CType(var.Address.EnumID, VARS_SM1TCP)
                Case _
                    VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                    VARS_SM1TCP.VAR_RESET_ETH, _
                    VARS_SM1TCP.VAR_DL_TIME, _
                    VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                    VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                    VARS_SM1TCP.VAR_SETUP_PARAMS, _
                    VARS_SM1TCP.VAR_DL_CHANNEL1, _
                    VARS_SM1TCP.VAR_DL_CHANNEL2, _
                    VARS_SM1TCP.VAR_DL_CHANNEL3, _
                    VARS_SM1TCP.VAR_DL_CHANNEL4, _
                    VARS_SM1TCP.VAR_DL_CHANNEL5, _
                    VARS_SM1TCP.VAR_DL_CHANNEL6, _
                    VARS_SM1TCP.VAR_DL_CHANNEL7, _
                    VARS_SM1TCP.VAR_DL_CHANNEL8, _
                    VARS_SM1TCP.VAR_DL_CHANNEL9, _
                    VARS_SM1TCP.VAR_DL_CHANNEL10, _
                    VARS_SM1TCP.VAR_VALUE, _
                    VARS_SM1TCP.VAR_RESET, _
                    VARS_SM1TCP.VAR_PRINTER_SETTINGS, _
                    VARS_SM1TCP.VAR_DIGITALTIME, _
                    VARS_SM1TCP.VAR_DL_CHANNEL11, _
                    VARS_SM1TCP.VAR_DL_CHANNEL12, _
                    VARS_SM1TCP.VAR_DL_CHANNEL13, _
                    VARS_SM1TCP.VAR_DL_CHANNEL14, _
                    VARS_SM1TCP.VAR_DL_CHANNEL15, _
                    VARS_SM1TCP.VAR_DL_CHANNEL16, _
                    VARS_SM1TCP.VAR_DL_CHANNEL17, _
                    VARS_SM1TCP.VAR_DL_CHANNEL18, _
                    VARS_SM1TCP.VAR_DL_CHANNEL19, _
                    VARS_SM1TCP.VAR_DL_CHANNEL20, _
                    VARS_SM1TCP.VAR_DL_CHANNEL21, _
                    VARS_SM1TCP.VAR_DL_CHANNEL22, _
                    VARS_SM1TCP.VAR_DL_CHANNEL23, _
                    VARS_SM1TCP.VAR_DL_CHANNEL24, _
                    VARS_SM1TCP.VAR_DL_CHANNEL25, _
                    VARS_SM1TCP.VAR_DL_CHANNEL26, _
                    VARS_SM1TCP.VAR_DL_CHANNEL27, _
                    VARS_SM1TCP.VAR_DL_CHANNEL28, _
                    VARS_SM1TCP.VAR_DL_CHANNEL29, _
                    VARS_SM1TCP.VAR_DL_CHANNEL30, _
                    VARS_SM1TCP.VAR_DL_CHANNEL31, _
                    VARS_SM1TCP.VAR_DL_CHANNEL32, _
                    VARS_SM1TCP.VAR_DL_CHANNEL33, _
                    VARS_SM1TCP.VAR_DL_CHANNEL34, _
                    VARS_SM1TCP.VAR_DL_CHANNEL35, _
                    VARS_SM1TCP.VAR_DL_CHANNEL36, _
                    VARS_SM1TCP.VAR_DL_CHANNEL37, _
                    VARS_SM1TCP.VAR_DL_CHANNEL38, _
                    VARS_SM1TCP.VAR_DL_CHANNEL39, _
                    VARS_SM1TCP.VAR_DL_CHANNEL40, _
                    VARS_SM1TCP.VAR_DL_CHANNEL41, _
                    VARS_SM1TCP.VAR_DL_CHANNEL42, _
                    VARS_SM1TCP.VAR_DL_CHANNEL43, _
                    VARS_SM1TCP.VAR_DL_CHANNEL44

                    ' The returned TaskAsyncResult lets the caller wait on or follow the queued
                    ' task. The args list is passed to the task unchanged.
                    Return MyBase.TaskAdd(New Tasks.TaskSM1TCP(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args), Calcara.TASK_PRIORITY.TP_NORMAL)

                Case Else
                    ' Ids outside the list are refused here with ERR_INVALID_ADDRESS before
                    ' anything is queued.
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "ReadVar undefined Var")
            End Select
        End Function
        ''' <summary>
        ''' Queues every accepted write as a TA_WRITE_AND_READ task, so NetRequest both writes the
        ''' value and publishes what was written. Ids outside the list raise ERR_INVALID_ADDRESS.
        ''' </summary>
        Protected Overrides Function WriteVar(var As Var, args As ArrayList) As Calcara.TaskAsyncResult
            Select Case CType(var.Address.EnumID, VARS_SM1TCP)
                Case _
                    VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_RESET_ETH, _
                    VARS_SM1TCP.VAR_FACTORY_SETTINGS, _
                    VARS_SM1TCP.VAR_DL_TIME, _
                    VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                    VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                    VARS_SM1TCP.VAR_SETUP_PARAMS, _
                    VARS_SM1TCP.VAR_RESET, _
                    VARS_SM1TCP.VAR_PRINTER_SETTINGS, _
                    VARS_SM1TCP.VAR_AVVIO

                    ' The task action is TA_WRITE_AND_READ, not TA_WRITE. This routes these writes
                    ' to the third branch of NetRequest. The TA_WRITE branch there is used only
                    ' for the datalogger download.
                    Return MyBase.TaskAdd(New Tasks.TaskSM1TCP(TASK_ACTION.TA_WRITE_AND_READ, _parent.Parent.Driver, Me, var, args), Calcara.TASK_PRIORITY.TP_NORMAL)
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "WriteVar - invalid variable")
            End Select
        End Function
        Protected Overrides Sub VarIsChanged(var As Var, reason As VAR_CHANGED_REASON)

        End Sub
        ''' <summary>
        ''' Runs one dequeued task. It branches first on the action and then on the variable id,
        ''' calls the matching device read or write helper, and publishes the result through
        ''' SetVarValueByNetRequestEx. Unknown ids or actions raise ERR_INVALID_ADDRESS, and
        ''' exceptions from the helpers pass through to the caller.
        ''' </summary>
        Protected Overrides Sub NetRequest(args As Calcara.TaskCommandEventArgs)
            Dim cmd As TaskCommand = args.Command
            Dim sValue As String = String.Empty
            Dim strFw As String = String.Empty
            Dim strSnr As String = String.Empty
            Dim lastdltimeProbe As DateTime

            ' There are three branches. Reads decode one reply into a value. TA_WRITE is the
            ' datalogger download trigger. TA_WRITE_AND_READ sends a value and then republishes
            ' it.
            Select Case cmd.Action
                Case TASK_ACTION.TA_READ, TASK_ACTION.TA_IMMEDIATE_READ
                    Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        ' ReadModel fills sValue, and sValue is published as the model variable's
                        ' value.
                        Case VARS_SM1TCP.VAR_MODEL
                            ReadModel(cmd, sValue)
                            MyBase.SetVarValueByNetRequestEx(cmd.Var, sValue)
                        ' The firmware string is published first and then checked. Only the exact
                        ' string "0.0.2" sets _OldFw. Other strings leave both flags as they were,
                        ' and this branch does not run the "6.0.0" check.
                        Case VARS_SM1TCP.VAR_FIRMWARE_VERSION
                            ReadFirmware(cmd, strFw)
                            SetVarValueByNetRequestEx(cmd.Var, strFw)
                            If strFw = "0.0.2" Then
                                _OldFw = True
                            End If
                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            ReadSerialNumber(cmd, strSnr)
                            SetVarValueByNetRequestEx(cmd.Var, strSnr)
                        ' ReadDLTime decodes the device clock bytes. An invalid date arrives here
                        ' as DateTime.MinValue, and a zero day byte arrives as 1 January 2000.
                        Case VARS_SM1TCP.VAR_DL_TIME
                            ReadDLTime(cmd, lastdltimeProbe)
                            SetVarValueByNetRequestEx(cmd.Var, lastdltimeProbe)
                        Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
                            Dim DurataBasePeriodo As Double
                            ReadDLTriggerTime(cmd, DurataBasePeriodo)
                            SetVarValueByNetRequestEx(cmd.Var, DurataBasePeriodo)
                        ' The 16-bit value is built little-endian in ReadDurata.
                        Case VARS_SM1TCP.VAR_DIGITALTIME
                            Dim time As UInt16 = 0
                            ReadDurata(cmd, time)
                            SetVarValueByNetRequestEx(cmd.Var, time)
                        ' A fresh KfactorStruct is filled by Readsetup. That read can also switch
                        ' _FwR2 on when the reply is the long form.
                        Case VARS_SM1TCP.VAR_SETUP_PARAMS
                            Dim setup As New KfactorStruct
                            Readsetup(cmd, setup)
                            SetVarValueByNetRequestEx(cmd.Var, setup)
                        ' A new PrintSettings is needed because ReadPrinterSettings appends the
                        ' header characters to the strings already in the structure.
                        Case VARS_SM1TCP.VAR_PRINTER_SETTINGS
                            Dim printsetting As New PrintSettings
                            ReadPrinterSettings(cmd, printsetting)
                            SetVarValueByNetRequestEx(cmd.Var, printsetting)
                        ' A read of the real-time variable or of any datalogger channel triggers
                        ' the same full real-time frame read. One such read refreshes all of the
                        ' channels filled below, whichever variable was asked for.
                        Case VARS_SM1TCP.VAR_REALTIME_PARAMS, VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3, VARS_SM1TCP.VAR_DL_CHANNEL4, _
                             VARS_SM1TCP.VAR_DL_CHANNEL5, VARS_SM1TCP.VAR_DL_CHANNEL6, VARS_SM1TCP.VAR_DL_CHANNEL7, VARS_SM1TCP.VAR_DL_CHANNEL8, VARS_SM1TCP.VAR_DL_CHANNEL9, VARS_SM1TCP.VAR_DL_CHANNEL10, _
                             VARS_SM1TCP.VAR_DL_CHANNEL11, VARS_SM1TCP.VAR_DL_CHANNEL12, VARS_SM1TCP.VAR_DL_CHANNEL13, VARS_SM1TCP.VAR_DL_CHANNEL14, VARS_SM1TCP.VAR_DL_CHANNEL15, VARS_SM1TCP.VAR_DL_CHANNEL16, _
                             VARS_SM1TCP.VAR_DL_CHANNEL17, VARS_SM1TCP.VAR_DL_CHANNEL18, VARS_SM1TCP.VAR_DL_CHANNEL19, VARS_SM1TCP.VAR_DL_CHANNEL20, VARS_SM1TCP.VAR_DL_CHANNEL21, VARS_SM1TCP.VAR_DL_CHANNEL22, _
                             VARS_SM1TCP.VAR_DL_CHANNEL23, VARS_SM1TCP.VAR_DL_CHANNEL24, VARS_SM1TCP.VAR_DL_CHANNEL25, VARS_SM1TCP.VAR_DL_CHANNEL26, VARS_SM1TCP.VAR_DL_CHANNEL27, VARS_SM1TCP.VAR_DL_CHANNEL28, VARS_SM1TCP.VAR_DL_CHANNEL29, VARS_SM1TCP.VAR_DL_CHANNEL30, _
                             VARS_SM1TCP.VAR_DL_CHANNEL31, VARS_SM1TCP.VAR_DL_CHANNEL32, VARS_SM1TCP.VAR_DL_CHANNEL33, VARS_SM1TCP.VAR_DL_CHANNEL34, VARS_SM1TCP.VAR_DL_CHANNEL35, VARS_SM1TCP.VAR_DL_CHANNEL36, _
                             VARS_SM1TCP.VAR_DL_CHANNEL37, VARS_SM1TCP.VAR_DL_CHANNEL38, VARS_SM1TCP.VAR_DL_CHANNEL39, VARS_SM1TCP.VAR_DL_CHANNEL40, VARS_SM1TCP.VAR_DL_CHANNEL41, VARS_SM1TCP.VAR_DL_CHANNEL42, _
                             VARS_SM1TCP.VAR_DL_CHANNEL43, VARS_SM1TCP.VAR_DL_CHANNEL44

                            ' In simulation no device exchange happens and no value is published
                            ' here. The simulated variable set also has no channel variables.
                            If Not cmd.Var.Address.NetConfig.Simulating Then
                                Dim rt As New RealTimeCountStruct
                                ReadRealTimeCount(cmd, rt)
                                ' The whole decoded structure is published on VAR_REALTIME_PARAMS
                                ' as well as being spread over the channel variables below.
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_REALTIME_PARAMS, rt)

                                ' The Medio value of counters 0 to 3 goes to CHANNEL9 to
                                ' CHANNEL12.
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL9, rt.Counters(0).Medio)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL10, rt.Counters(1).Medio)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL11, rt.Counters(2).Medio)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL12, rt.Counters(3).Medio)
                                Dim i As Int16
                                ' Adding i to an enum member assumes consecutive enum values. For
                                ' i = 2, Totale goes to CHANNEL3, MedioRT to CHANNEL33 and
                                ' TotaleRes to CHANNEL37.
                                For i = 0 To 3
                                    SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL1 + i, rt.Counters(i).Totale)
                                    SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL31 + i, rt.Counters(i).MedioRT)
                                    SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL35 + i, rt.Counters(i).TotaleRes)
                                Next

                                ' The six digital input bytes go to CHANNEL39 to CHANNEL44. They
                                ' stay at their default values when the reply had no more than 64
                                ' bytes.
                                For i = 0 To 5
                                    SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_DL_CHANNEL39 + i, rt.DigIn(i))
                                Next

                                ' With LastDlTime at 10:00, a read at 11:00:30 writes the time and
                                ' a read at 10:59 does not. The test is strictly greater than one
                                ' hour.
                                If Now() > LastDlTime.AddHours(1) Then
                                    'Eseguo il dump ogni ora
                                    Dim dtn As DateTime = Now()
                                    ' Sends the current time with the WriteDLTime overload that
                                    ' takes a time and the command. The same time is then
                                    ' published on VAR_DL_TIME.
                                    WriteDLTime(dtn, cmd)
                                    SetVarValueByNetRequestEx(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_TIME), dtn)
                                    LastDlTime = Now()
                                    ' The timestamp is saved under the same settings key that Init
                                    ' reads, so the one-hour spacing holds across restarts. It is
                                    ' not saved when there is no parent.
                                    If Not _parent Is Nothing Then _parent.Parent.Settings.SetVal(Me.Address, "LastDlTime", LastDlTime)
                                End If
                            End If
                        ' Decodes the four media floats into a MediaCount and publishes it as one
                        ' value.
                        Case VARS_SM1TCP.VAR_VALUE
                            Dim media As New MediaCount
                            ReadMedia(cmd, media)
                            SetVarValueByNetRequestEx(cmd.Var, media)
                        Case VARS_SM1TCP.VAR_RESET_ETH
                            Dim Autoresett As New AutoReset
                            ReadTimeReset(cmd, Autoresett)
                            SetVarValueByNetRequestEx(cmd.Var, Autoresett)
                        ' Publishes the choice byte and four offsets read back from the device as
                        ' an Offsets value.
                        Case VARS_SM1TCP.VAR_RESET
                            Dim resetOffsets As New Offsets
                            ReadResetCounter(cmd, resetOffsets)
                            SetVarValueByNetRequestEx(cmd.Var, resetOffsets)
                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "undefined Var")
                    End Select

                ' In this branch, a write on a datalogger channel does not send a value. It starts
                ' the memory download in ReadDataloggerTemp.
                Case TASK_ACTION.TA_WRITE, TASK_ACTION.TA_IMMEDIATE_WRITE
                    Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        Case _
                            VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3, VARS_SM1TCP.VAR_DL_CHANNEL4, VARS_SM1TCP.VAR_DL_CHANNEL5, _
                            VARS_SM1TCP.VAR_DL_CHANNEL6, VARS_SM1TCP.VAR_DL_CHANNEL7, VARS_SM1TCP.VAR_DL_CHANNEL8, VARS_SM1TCP.VAR_DL_CHANNEL9, VARS_SM1TCP.VAR_DL_CHANNEL10, _
                            VARS_SM1TCP.VAR_DL_CHANNEL11, VARS_SM1TCP.VAR_DL_CHANNEL12, VARS_SM1TCP.VAR_DL_CHANNEL13, VARS_SM1TCP.VAR_DL_CHANNEL14, VARS_SM1TCP.VAR_DL_CHANNEL15, VARS_SM1TCP.VAR_DL_CHANNEL16, _
                            VARS_SM1TCP.VAR_DL_CHANNEL17, VARS_SM1TCP.VAR_DL_CHANNEL18, VARS_SM1TCP.VAR_DL_CHANNEL19, VARS_SM1TCP.VAR_DL_CHANNEL20, VARS_SM1TCP.VAR_DL_CHANNEL21, VARS_SM1TCP.VAR_DL_CHANNEL22, _
                            VARS_SM1TCP.VAR_DL_CHANNEL23, VARS_SM1TCP.VAR_DL_CHANNEL24, VARS_SM1TCP.VAR_DL_CHANNEL25, VARS_SM1TCP.VAR_DL_CHANNEL26, VARS_SM1TCP.VAR_DL_CHANNEL27, VARS_SM1TCP.VAR_DL_CHANNEL28, VARS_SM1TCP.VAR_DL_CHANNEL29, VARS_SM1TCP.VAR_DL_CHANNEL30, _
                            VARS_SM1TCP.VAR_DL_CHANNEL31, VARS_SM1TCP.VAR_DL_CHANNEL32, VARS_SM1TCP.VAR_DL_CHANNEL33, VARS_SM1TCP.VAR_DL_CHANNEL34, VARS_SM1TCP.VAR_DL_CHANNEL35, VARS_SM1TCP.VAR_DL_CHANNEL36, _
                            VARS_SM1TCP.VAR_DL_CHANNEL37, VARS_SM1TCP.VAR_DL_CHANNEL38, VARS_SM1TCP.VAR_DL_CHANNEL39, VARS_SM1TCP.VAR_DL_CHANNEL40, VARS_SM1TCP.VAR_DL_CHANNEL41, VARS_SM1TCP.VAR_DL_CHANNEL42, _
                            VARS_SM1TCP.VAR_DL_CHANNEL43, VARS_SM1TCP.VAR_DL_CHANNEL44
                            ' The first channel write seen records its id in VarIDDL. After that,
                            ' only writes on that same channel go on. This keeps one download per
                            ' cycle even when several channel variables queue writes.
                            If _FirstTime Then
                                _FirstTime = False
                                VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                            Else
                                ' Writes on other channels leave NetRequest with no device
                                ' exchange and no value change.
                                If CInt(VarIDDL) <> cmd.Var.Address.EnumID Then Exit Sub
                            End If


                            ' The firmware is read only while _FwVersion is empty, so the flags
                            ' below are set before ReadDataloggerTemp picks its header offsets.
                            If _FwVersion = "" Then
                                Dim FWver As String = String.Empty
                                ReadFirmware(cmd, FWver)
                                _FwVersion = FWver
                                SetVarValueByNetRequestEx(_vars.ItemFromID(VARS_SM1TCP.VAR_FIRMWARE_VERSION), FWver)
                                If FWver = "0.0.2" Then
                                    _OldFw = True
                                ElseIf FirmwareVersionMajorEqualThen(_FwVersion, "6.0.0") Then
                                    _FwR2 = True
                                End If
                            End If


                            ' Runs the whole download loop inside this task. That loop can throw
                            ' ERR_CMD_CANCELLED or a polling-interrupt exception.
                            ReadDataloggerTemp(cmd)

                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "undefined Var")
                    End Select

                ' Each case takes its value from cmd.Args(0), sends it and then publishes the same
                ' value, so the variable shows what was written even if the device changes it.
                Case TASK_ACTION.TA_WRITE_AND_READ
                    Select Case CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                        Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                            ' The serial number is written only on real hardware. When simulating,
                            ' nothing is written and nothing is published.
                            If Not cmd.Var.Address.NetConfig.Simulating Then
                                Dim sn = cmd.Args(0).ToString()
                                WriteSerialNumber(cmd, sn)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SERIAL_NUMBER, sn)
                            End If
                        Case VARS_SM1TCP.VAR_DL_TIME
                            ' CType throws when Args(0) is not convertible to DateTime, and then
                            ' no write takes place.
                            Dim writeLastdltimeProbe As DateTime = CType(cmd.Args(0), DateTime)
                            WriteDLTime(writeLastdltimeProbe, cmd)
                            SetVarValueByNetRequestEx(cmd.Var, writeLastdltimeProbe)
                        Case VARS_SM1TCP.VAR_AVVIO
                            If Not cmd.Var.Address.NetConfig.Simulating Then
                                Dim avvio As Boolean = CBool(cmd.Args(0))
                                WriteAvvio(cmd, avvio)
                                SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_AVVIO, avvio)
                            End If
                        Case VARS_SM1TCP.VAR_DL_TRIGGERTIME
                            ' CDbl accepts numeric strings as well as numbers. The period value is
                            ' sent as given.
                            Dim DurataBasePeriodo As Double = CDbl(cmd.Args(0))
                            WriteDLTriggerTime(DurataBasePeriodo, cmd)
                            SetVarValueByNetRequestEx(cmd.Var, DurataBasePeriodo)
                        Case VARS_SM1TCP.VAR_SETUP_PARAMS

                            ' The setup payload size depends on _FwR2 and _OldFw as they stand at
                            ' this moment, so a setup read or a firmware read beforehand affects
                            ' what is sent.
                            Dim setup As KfactorStruct = CType(cmd.Args(0), KfactorStruct)
                            writesetup(cmd, setup)
                            SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_SETUP_PARAMS, setup)
                        Case VARS_SM1TCP.VAR_RESET

                            Dim result As Offsets = CType(cmd.Args(0), Offsets)
                            WriteResetCounter(result, cmd)
                            SetVarValueByNetRequestEx(cmd.Var, result)
                        Case VARS_SM1TCP.VAR_RESET_ETH
                            Dim TimeReset As AutoReset = CType(cmd.Args(0), AutoReset)
                            WriteTimeReset(cmd, TimeReset)
                            SetVarValueByNetRequestEx(VARS_SM1TCP.VAR_RESET_ETH, TimeReset)

                        Case VARS_SM1TCP.VAR_PRINTER_SETTINGS
                            Dim printsetting As PrintSettings = CType(cmd.Args(0), PrintSettings)
                            WritePrinterSettings(cmd, printsetting)
                            SetVarValueByNetRequestEx(cmd.Var, printsetting)

                        ' Publishes the constant 1 after the request, whatever the device replies.
                        Case VARS_SM1TCP.VAR_FACTORY_SETTINGS
                            WriteFactorySettings(cmd)
                            SetVarValueByNetRequestEx(cmd.Var, 1)
                        Case Else
                            Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "Net Request undefined Var")
                    End Select
                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_ADDRESS, "undefined Action")
            End Select
        End Sub

#End Region

        ''' <summary>
        ''' Downloads datalogger memory in chunks with ReadEEPROM. The first chunk of a group holds
        ''' the header: day, month, hour, minute, second, then the interval and a block count.
        ''' Chunks are collected into data until the count is reached, then 32 floats and the code
        ''' bytes are parsed into timestamped entries, which are queued as datalogger blocks on the
        ''' channel variables. Single-byte replies then control retries, time resync and the end of
        ''' the download.
        ''' </summary>
        Protected Overrides Sub ReadDataloggerTemp(cmd As TaskCommand)
            Dim buffer As Byte()
            Dim i As Byte

            buffer = Nothing
            ' iStartbyte is the record stride (128, or 134 with six extra code bytes).
            ' iStartReadByte is the header length skipped in the first chunk (8, or 9 with the
            ' extra interval byte).
            Dim iStartbyte As Integer = 128
            Dim iStartReadByte As Integer = 8
            If _FwR2 Then
                iStartReadByte = 9
                iStartbyte = 134
            End If
            ' Assembly buffer of 301 bytes, indices 0 to 300. The chunks of one group are written
            ' into it starting at index 0.
            Dim data(300) As Byte
            Dim DtCarico As DateTime
            Dim interval As Double
            Dim BlocksToDownload As Byte
            Dim first As Boolean = True
            Dim result As Integer

            ' One DLBlock per series. They are created only when a complete group is parsed, and
            ' they are replaced by empty blocks after they are queued on a variable.
            Dim dl_media1, dl_media2, dl_media3, dl_media4, dl_media5, dl_media6, dl_media7, dl_media8, dl_media9, dl_media10 As DLBlock
            Dim dl_totale1, dl_totale2, dl_totale3, dl_totale4, dl_totale5, dl_totale6, dl_totale7, dl_totale8, dl_totale9, dl_totale10 As DLBlock
            Dim dl_media11, dl_media12, dl_media13, dl_media14, dl_media15, dl_media16, dl_media17, dl_media18, dl_media19, dl_media20 As DLBlock
            Dim dl_totale11, dl_totale12 As DLBlock
            Dim dl_errorcode1, dl_errorcode2, dl_errorcode3, dl_errorcode4, dl_errorcode5, dl_errorcode6 As DLBlock


            cmd.ToString()


            ' fExit keeps the outer loop going. needPoll is passed to the first ReadEEPROM of a
            ' round. PollingCounter counts 0xFF replies. RepollData means the last reply was 201,
            ' so the next round reuses the buffer already present.
            Dim fExit As Boolean = True
            Dim needPoll As Boolean = True
            Dim NextVarNETError As Boolean = False
            Dim PollingCounter As Integer = 0
            Dim RepollData As Boolean = False
            ' On the first call, while the base flag is set, the current values are only
            ' republished through the two-argument SetVarValuesDL overload. The method returns
            ' without talking to the device.
            If _FirstDowload Then
                _FirstDowload = False
                SetVarValuesDL(PollingCounter, 6)
                Exit Sub
            End If
            ' Each round reads (unless RepollData is set) and consumes chunks in the inner loop.
            ' It then looks at the final short reply to decide whether to run another round.
            While fExit

                ' After a 201 reply the buffer is not read again here, so the inner loop goes
                ' straight to whatever buffer holds after WriteDLTime.
                If Not RepollData Then
                    ReadEEPROM(cmd, needPoll, buffer)
                    ' Cancellation is checked right after every device read. It raises
                    ' ERR_CMD_CANCELLED and leaves the channel blocks of the current group
                    ' unqueued.
                    If cmd.Cancel.WaitOne(0, False) Then
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_CMD_CANCELLED)
                    End If
                End If


                ' Replies longer than three bytes are data chunks. Replies of one to three bytes
                ' end the inner loop and are handled as control codes below.
                While buffer.Length > 3
                    'Prendo data e ora di partenza pilot
                    Dim dtnow As DateTime
                    Dim BlockKey As String
                    ' first is True at the start of each group. Only that chunk carries the header
                    ' that sets the start time, the interval and the expected byte count.
                    If first Then
                        result = 0
                        dtnow = Now()
                        ' The device header has no year, so the year is taken from the PC clock as
                        ' two digits.
                        BlockKey = dtnow.ToString("yy")
                        ' When the header month differs from the current month and is 12, the
                        ' previous year is used instead.
                        If buffer(1) <> Now().Month Then
                            If buffer(1) = 12 Then
                                ' For example, in January a header month of 12 moves the year back
                                ' by one. A header month of 11 in January keeps the current year.
                                dtnow = Now().AddYears(-1)
                                BlockKey = dtnow.ToString("yy")
                            End If

                        End If

                        Try
                            ' Builds the start time as year "20"+BlockKey, month buffer(1), day
                            ' buffer(0), hour buffer(2), minute buffer(3), second buffer(4). An
                            ' out-of-range field throws here.
                            DtCarico = New DateTime(CInt("20" & BlockKey), buffer(1), buffer(0), buffer(2), buffer(3), buffer(4))
                            ' NextVarNETError is True only for a valid header. A False value stops
                            ' the group from being parsed further down, while the chunks are still
                            ' collected.
                            NextVarNETError = True
                        Catch exdt As Exception
                            'Datetime non corretto skippo la rilettura e esco
                            NextVarNETError = False
                        End Try


                        ' The new layout gives the interval directly in seconds. For example,
                        ' bytes 30, 1, 0 give 30 + 60 + 0 = 90 seconds, and the block count sits
                        ' in byte 8.
                        If _FwR2 Then
                            interval = buffer(5) + buffer(6) * 60 + buffer(7) * 3600
                            BlocksToDownload = buffer(8)
                        Else
                            ' For example, bytes 10 and 2 give 130, which is at most 1440, so the
                            ' interval becomes 130 × 60 = 7800 seconds. Bytes 0 and 30 give 1800,
                            ' which is above 1440, so Math.Truncate(1800) \ 1500 = 1.
                            interval = buffer(5) + buffer(6) * 60
                            'Se l'intervallo è salvato in ore devo convertirlo in secondi
                            If interval > 24 * 60 Then
                                interval = Math.Truncate(interval) \ 1500
                            Else
                                interval = interval * 60
                            End If
                            ' In the old layout the block count is byte 7, and the payload starts
                            ' at byte 8.
                            BlocksToDownload = buffer(7)
                        End If
                        first = False
                        i = 0

                        ' Copies the part of the first chunk after the header to data(0) onward.
                        ' For example, a 40-byte chunk with an 8-byte header fills data(0) to
                        ' data(31).
                        For n As Integer = 0 To buffer.Length - iStartReadByte - 1
                            data(n) = buffer(iStartReadByte + n)
                        Next

                        ' i now holds the number of payload bytes collected for this group. It is
                        ' a Byte, as is BlocksToDownload, and the two are compared once each chunk
                        ' has been added.
                        i = i + CByte(buffer.Length - iStartReadByte)
                    Else
                        ' Later chunks of the group carry no header and are appended straight
                        ' after the bytes already collected.
                        For n As Integer = 0 To buffer.Length - 1
                            data(n + i) = buffer(n)
                        Next
                        i = i + CByte(buffer.Length)
                    End If

                    'Se è stato forzato una Polling=255 o se è stato letto un numero di blocchi pari a quelli da scaricare (EEprom completamente letta il data logger è rotondo)
                    If i >= BlocksToDownload And NextVarNETError Then

                        ' Starts a new group for the next chunk: the count goes back to zero and
                        ' the next chunk is read as a header.
                        i = 0
                        first = True
                        Dim dtnew As DateTime = DtCarico
                        ' For example, with BlocksToDownload 200 and stride 128, result is 72.
                        ' With BlocksToDownload 100, result is -28, the parse loop does not run
                        ' and nothing is queued.
                        result = BlocksToDownload - iStartbyte

                        Dim parsed As Integer
                        ' Every series starts a new block with the group's start time and
                        ' interval.
                        dl_media1 = New DLBlock(DtCarico, interval)
                        dl_media2 = New DLBlock(DtCarico, interval)
                        dl_media3 = New DLBlock(DtCarico, interval)
                        dl_media4 = New DLBlock(DtCarico, interval)
                        dl_media5 = New DLBlock(DtCarico, interval)
                        dl_media6 = New DLBlock(DtCarico, interval)
                        dl_media7 = New DLBlock(DtCarico, interval)
                        dl_media8 = New DLBlock(DtCarico, interval)
                        dl_media9 = New DLBlock(DtCarico, interval)
                        dl_media10 = New DLBlock(DtCarico, interval)
                        dl_totale1 = New DLBlock(DtCarico, interval)
                        dl_totale2 = New DLBlock(DtCarico, interval)
                        dl_totale3 = New DLBlock(DtCarico, interval)
                        dl_totale4 = New DLBlock(DtCarico, interval)
                        dl_totale5 = New DLBlock(DtCarico, interval)
                        dl_totale6 = New DLBlock(DtCarico, interval)
                        dl_totale7 = New DLBlock(DtCarico, interval)
                        dl_totale8 = New DLBlock(DtCarico, interval)
                        dl_totale9 = New DLBlock(DtCarico, interval)
                        dl_totale10 = New DLBlock(DtCarico, interval)
                        dl_media11 = New DLBlock(DtCarico, interval)
                        dl_media12 = New DLBlock(DtCarico, interval)
                        dl_media13 = New DLBlock(DtCarico, interval)
                        dl_media14 = New DLBlock(DtCarico, interval)
                        dl_media15 = New DLBlock(DtCarico, interval)
                        dl_media16 = New DLBlock(DtCarico, interval)
                        dl_media17 = New DLBlock(DtCarico, interval)
                        dl_media18 = New DLBlock(DtCarico, interval)
                        dl_media19 = New DLBlock(DtCarico, interval)
                        dl_media20 = New DLBlock(DtCarico, interval)
                        dl_totale11 = New DLBlock(DtCarico, interval)
                        dl_totale12 = New DLBlock(DtCarico, interval)

                        ' The six error-code series exist only with the 134-byte stride.
                        If iStartbyte = 134 Then
                            dl_errorcode1 = New DLBlock(DtCarico, interval)
                            dl_errorcode2 = New DLBlock(DtCarico, interval)
                            dl_errorcode3 = New DLBlock(DtCarico, interval)
                            dl_errorcode4 = New DLBlock(DtCarico, interval)
                            dl_errorcode5 = New DLBlock(DtCarico, interval)
                            dl_errorcode6 = New DLBlock(DtCarico, interval)
                        End If

                        ' BlocksToDownload is at most 255, so result is at most 127 (or 121). That
                        ' is below the step, so this loop parses at most one record per group, the
                        ' one at offset 0.
                        For parsed = 0 To result Step iStartbyte
                            Dim byf1(3) As Byte
                            Dim byf2(3) As Byte
                            Dim byf3(3) As Byte
                            Dim byf4(3) As Byte

                            Dim byf5(3) As Byte
                            Dim byf6(3) As Byte
                            Dim byf7(3) As Byte
                            Dim byf8(3) As Byte

                            Dim byf9(3) As Byte
                            Dim byf10(3) As Byte
                            Dim byf11(3) As Byte
                            Dim byf12(3) As Byte

                            Dim byf13(3) As Byte
                            Dim byf14(3) As Byte
                            Dim byf15(3) As Byte
                            Dim byf16(3) As Byte

                            Dim byf17(3) As Byte
                            Dim byf18(3) As Byte
                            Dim byf19(3) As Byte
                            Dim byf20(3) As Byte

                            Dim byf21(3) As Byte
                            Dim byf22(3) As Byte
                            Dim byf23(3) As Byte
                            Dim byf24(3) As Byte

                            Dim byf25(3) As Byte
                            Dim byf26(3) As Byte
                            Dim byf27(3) As Byte
                            Dim byf28(3) As Byte

                            Dim byf29(3) As Byte
                            Dim byf30(3) As Byte
                            Dim byf31(3) As Byte
                            Dim byf32(3) As Byte

                            Dim code(5) As Byte


                            ' Slices the record into 32 four-byte groups at offsets 0, 4, ... 124.
                            ' For example, byf9 takes data(32) to data(35).
                            For n As Integer = 0 To 3
                                byf1(n) = data(parsed + n)
                                byf2(n) = data(parsed + n + 4)
                                byf3(n) = data(parsed + n + 8)
                                byf4(n) = data(parsed + n + 12)
                                byf5(n) = data(parsed + n + 16)
                                byf6(n) = data(parsed + n + 20)
                                byf7(n) = data(parsed + n + 24)
                                byf8(n) = data(parsed + n + 28)
                                byf9(n) = data(parsed + n + 32)
                                byf10(n) = data(parsed + n + 36)
                                byf11(n) = data(parsed + n + 40)
                                byf12(n) = data(parsed + n + 44)
                                byf13(n) = data(parsed + n + 48)
                                byf14(n) = data(parsed + n + 52)
                                byf15(n) = data(parsed + n + 56)
                                byf16(n) = data(parsed + n + 60)
                                byf17(n) = data(parsed + n + 64)
                                byf18(n) = data(parsed + n + 68)
                                byf19(n) = data(parsed + n + 72)
                                byf20(n) = data(parsed + n + 76)
                                byf21(n) = data(parsed + n + 80)
                                byf22(n) = data(parsed + n + 84)
                                byf23(n) = data(parsed + n + 88)
                                byf24(n) = data(parsed + n + 92)
                                byf25(n) = data(parsed + n + 96)
                                byf26(n) = data(parsed + n + 100)
                                byf27(n) = data(parsed + n + 104)
                                byf28(n) = data(parsed + n + 108)
                                byf29(n) = data(parsed + n + 112)
                                byf30(n) = data(parsed + n + 116)
                                byf31(n) = data(parsed + n + 120)
                                byf32(n) = data(parsed + n + 124)
                                ' This loop also copies code bytes 0 and 1 from offsets 128 and
                                ' 129. Only the 134-byte layout queues code bytes.
                                If n < 2 Then code(n) = data(parsed + n + 128)

                            Next
                            ' With the 134-byte stride all six code bytes are read again from
                            ' offsets 128 to 133, replacing the first two.
                            If iStartbyte = 134 Then
                                For n As Integer = 0 To 5
                                    code(n) = data(parsed + n + 128)
                                Next
                            End If

                            Dim byp1, byp2, byp3, byp4 As Single
                            Dim byp5, byp6, byp7, byp8 As Single
                            Dim byp9, byp10, byp11, byp12 As Single
                            Dim byp13, byp14, byp15, byp16 As Single
                            Dim byp17, byp18, byp19, byp20 As Single

                            Dim byp21, byp22, byp23, byp24 As Single
                            Dim byp25, byp26, byp27, byp28 As Single
                            Dim byp29, byp30, byp31, byp32 As Single

                            ' Each four-byte group is converted from the device float format to a
                            ' Single by the shared helper.
                            byp1 = CommonSM1TCP.Value.PicFloattoPC(byf1)
                            byp2 = CommonSM1TCP.Value.PicFloattoPC(byf2)
                            byp3 = CommonSM1TCP.Value.PicFloattoPC(byf3)
                            byp4 = CommonSM1TCP.Value.PicFloattoPC(byf4)
                            byp5 = CommonSM1TCP.Value.PicFloattoPC(byf5)
                            byp6 = CommonSM1TCP.Value.PicFloattoPC(byf6)
                            byp7 = CommonSM1TCP.Value.PicFloattoPC(byf7)
                            byp8 = CommonSM1TCP.Value.PicFloattoPC(byf8)
                            byp9 = CommonSM1TCP.Value.PicFloattoPC(byf9)
                            byp10 = CommonSM1TCP.Value.PicFloattoPC(byf10)
                            byp11 = CommonSM1TCP.Value.PicFloattoPC(byf11)
                            byp12 = CommonSM1TCP.Value.PicFloattoPC(byf12)
                            byp13 = CommonSM1TCP.Value.PicFloattoPC(byf13)
                            byp14 = CommonSM1TCP.Value.PicFloattoPC(byf14)
                            byp15 = CommonSM1TCP.Value.PicFloattoPC(byf15)
                            byp16 = CommonSM1TCP.Value.PicFloattoPC(byf16)
                            byp17 = CommonSM1TCP.Value.PicFloattoPC(byf17)
                            byp18 = CommonSM1TCP.Value.PicFloattoPC(byf18)
                            byp19 = CommonSM1TCP.Value.PicFloattoPC(byf19)
                            byp20 = CommonSM1TCP.Value.PicFloattoPC(byf20)

                            byp21 = CommonSM1TCP.Value.PicFloattoPC(byf21)
                            byp22 = CommonSM1TCP.Value.PicFloattoPC(byf22)
                            byp23 = CommonSM1TCP.Value.PicFloattoPC(byf23)
                            byp24 = CommonSM1TCP.Value.PicFloattoPC(byf24)
                            byp25 = CommonSM1TCP.Value.PicFloattoPC(byf25)
                            byp26 = CommonSM1TCP.Value.PicFloattoPC(byf26)
                            byp27 = CommonSM1TCP.Value.PicFloattoPC(byf27)
                            byp28 = CommonSM1TCP.Value.PicFloattoPC(byf28)
                            byp29 = CommonSM1TCP.Value.PicFloattoPC(byf29)
                            byp30 = CommonSM1TCP.Value.PicFloattoPC(byf30)
                            byp31 = CommonSM1TCP.Value.PicFloattoPC(byf31)
                            byp32 = CommonSM1TCP.Value.PicFloattoPC(byf32)


                            ' Every value of a record gets the same timestamp dtnew, so entries at
                            ' the same index in different series line up in time.
                            dl_media1.Enqueue(New DLEntry(dtnew, byp1))
                            dl_media2.Enqueue(New DLEntry(dtnew, byp2))
                            dl_media3.Enqueue(New DLEntry(dtnew, byp3))
                            dl_media4.Enqueue(New DLEntry(dtnew, byp4))
                            dl_media5.Enqueue(New DLEntry(dtnew, byp5))
                            dl_media6.Enqueue(New DLEntry(dtnew, byp6))
                            dl_media7.Enqueue(New DLEntry(dtnew, byp7))
                            dl_media8.Enqueue(New DLEntry(dtnew, byp8))
                            dl_media9.Enqueue(New DLEntry(dtnew, byp9))
                            dl_media10.Enqueue(New DLEntry(dtnew, byp10))
                            dl_totale1.Enqueue(New DLEntry(dtnew, byp11))
                            dl_totale2.Enqueue(New DLEntry(dtnew, byp12))
                            dl_totale3.Enqueue(New DLEntry(dtnew, byp13))
                            dl_totale4.Enqueue(New DLEntry(dtnew, byp14))
                            dl_totale5.Enqueue(New DLEntry(dtnew, byp15))
                            dl_totale6.Enqueue(New DLEntry(dtnew, byp16))
                            dl_totale7.Enqueue(New DLEntry(dtnew, byp17))
                            dl_totale8.Enqueue(New DLEntry(dtnew, byp18))
                            dl_totale9.Enqueue(New DLEntry(dtnew, byp19))
                            dl_totale10.Enqueue(New DLEntry(dtnew, byp20))
                            dl_media11.Enqueue(New DLEntry(dtnew, byp21))
                            dl_media12.Enqueue(New DLEntry(dtnew, byp22))
                            dl_media13.Enqueue(New DLEntry(dtnew, byp23))
                            dl_media14.Enqueue(New DLEntry(dtnew, byp24))
                            dl_media15.Enqueue(New DLEntry(dtnew, byp25))
                            dl_media16.Enqueue(New DLEntry(dtnew, byp26))
                            dl_media17.Enqueue(New DLEntry(dtnew, byp27))
                            dl_media18.Enqueue(New DLEntry(dtnew, byp28))
                            dl_media19.Enqueue(New DLEntry(dtnew, byp29))
                            dl_media20.Enqueue(New DLEntry(dtnew, byp30))
                            dl_totale11.Enqueue(New DLEntry(dtnew, byp31))
                            dl_totale12.Enqueue(New DLEntry(dtnew, byp32))
                            ' Each code byte is queued as a number on its own series.
                            If iStartbyte = 134 Then
                                dl_errorcode1.Enqueue(New DLEntry(dtnew, code(0)))
                                dl_errorcode2.Enqueue(New DLEntry(dtnew, code(1)))
                                dl_errorcode3.Enqueue(New DLEntry(dtnew, code(2)))
                                dl_errorcode4.Enqueue(New DLEntry(dtnew, code(3)))
                                dl_errorcode5.Enqueue(New DLEntry(dtnew, code(4)))
                                dl_errorcode6.Enqueue(New DLEntry(dtnew, code(5)))
                            End If

                            ' Moves the timestamp on by one interval for the next record. For
                            ' example, a start at 12:00:00 with 90 seconds gives 12:01:30.
                            dtnew = dtnew.AddSeconds(interval)
                        Next

                        ' Blocks are queued only when result is not negative, that is when the
                        ' collected count reaches at least one stride.
                        If result >= 0 Then
                            ' Floats 1 to 10 go to CHANNEL13 to CHANNEL22. Each block is replaced
                            ' by an empty one after being queued, so the same block object is
                            ' never queued twice.
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL13), iVarToDriver).EnqueueDataLoggerBlock(dl_media1)
                            dl_media1 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL14), iVarToDriver).EnqueueDataLoggerBlock(dl_media2)
                            dl_media2 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL15), iVarToDriver).EnqueueDataLoggerBlock(dl_media3)
                            dl_media3 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL16), iVarToDriver).EnqueueDataLoggerBlock(dl_media4)
                            dl_media4 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL17), iVarToDriver).EnqueueDataLoggerBlock(dl_media5)
                            dl_media5 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL18), iVarToDriver).EnqueueDataLoggerBlock(dl_media6)
                            dl_media6 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL19), iVarToDriver).EnqueueDataLoggerBlock(dl_media7)
                            dl_media7 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL20), iVarToDriver).EnqueueDataLoggerBlock(dl_media8)
                            dl_media8 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL21), iVarToDriver).EnqueueDataLoggerBlock(dl_media9)
                            dl_media9 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL22), iVarToDriver).EnqueueDataLoggerBlock(dl_media10)
                            dl_media10 = New DLBlock(DtCarico, interval)


                            ' Floats 11 to 16 go to CHANNEL23 to CHANNEL28.
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL23), iVarToDriver).EnqueueDataLoggerBlock(dl_totale1)
                            dl_totale1 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL24), iVarToDriver).EnqueueDataLoggerBlock(dl_totale2)
                            dl_totale2 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL25), iVarToDriver).EnqueueDataLoggerBlock(dl_totale3)
                            dl_totale3 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL26), iVarToDriver).EnqueueDataLoggerBlock(dl_totale4)
                            dl_totale4 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL27), iVarToDriver).EnqueueDataLoggerBlock(dl_totale5)
                            dl_totale5 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL28), iVarToDriver).EnqueueDataLoggerBlock(dl_totale6)
                            dl_totale6 = New DLBlock(DtCarico, interval)
                            ' Floats 17 to 20 go to CHANNEL9 to CHANNEL12. These are the same
                            ' variables that the real-time read fills with the Medio values.
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL9), iVarToDriver).EnqueueDataLoggerBlock(dl_totale7)
                            dl_totale7 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL10), iVarToDriver).EnqueueDataLoggerBlock(dl_totale8)
                            dl_totale8 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL11), iVarToDriver).EnqueueDataLoggerBlock(dl_totale9)
                            dl_totale9 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL12), iVarToDriver).EnqueueDataLoggerBlock(dl_totale10)
                            dl_totale10 = New DLBlock(DtCarico, interval)

                            ' Floats 21 to 24 go to CHANNEL1 to CHANNEL4, and floats 25 to 30 go
                            ' to CHANNEL31 to CHANNEL36.
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(dl_media11)
                            dl_media11 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL2), iVarToDriver).EnqueueDataLoggerBlock(dl_media12)
                            dl_media12 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL3), iVarToDriver).EnqueueDataLoggerBlock(dl_media13)
                            dl_media13 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL4), iVarToDriver).EnqueueDataLoggerBlock(dl_media14)
                            dl_media14 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL31), iVarToDriver).EnqueueDataLoggerBlock(dl_media15)
                            dl_media15 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL32), iVarToDriver).EnqueueDataLoggerBlock(dl_media16)
                            dl_media16 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL33), iVarToDriver).EnqueueDataLoggerBlock(dl_media17)
                            dl_media17 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL34), iVarToDriver).EnqueueDataLoggerBlock(dl_media18)
                            dl_media18 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL35), iVarToDriver).EnqueueDataLoggerBlock(dl_media19)
                            dl_media19 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL36), iVarToDriver).EnqueueDataLoggerBlock(dl_media20)
                            dl_media20 = New DLBlock(DtCarico, interval)

                            ' Floats 31 and 32 go to CHANNEL37 and CHANNEL38.
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL37), iVarToDriver).EnqueueDataLoggerBlock(dl_totale11)
                            dl_totale11 = New DLBlock(DtCarico, interval)
                            CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL38), iVarToDriver).EnqueueDataLoggerBlock(dl_totale12)
                            dl_totale12 = New DLBlock(DtCarico, interval)

                            ' Code bytes 0 to 5 go to CHANNEL39 to CHANNEL44. These are the same
                            ' variables that the real-time read fills with the digital inputs.
                            If iStartbyte = 134 Then
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL39), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode1)
                                dl_errorcode1 = New DLBlock(DtCarico, interval)
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL40), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode2)
                                dl_errorcode2 = New DLBlock(DtCarico, interval)
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL41), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode3)
                                dl_errorcode3 = New DLBlock(DtCarico, interval)
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL42), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode4)
                                dl_errorcode4 = New DLBlock(DtCarico, interval)
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL43), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode5)
                                dl_errorcode5 = New DLBlock(DtCarico, interval)
                                CType(_vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL44), iVarToDriver).EnqueueDataLoggerBlock(dl_errorcode6)
                                dl_errorcode6 = New DLBlock(DtCarico, interval)
                            End If

                        End If

                    End If
                    ' The follow-up reads pass False, so only the first read of a round carries
                    ' the needPoll request. Cancellation is checked again before the next chunk is
                    ' handled.
                    ReadEEPROM(cmd, False, buffer)
                    If cmd.Cancel.WaitOne(0, False) Then
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_CMD_CANCELLED)
                    End If
                End While

                ' By default the download ends after the inner loop. Only the single-byte codes
                ' below can start another round.
                fExit = False
                ' Only a one-byte reply is read as a control code. Zero, two or three bytes, or
                ' any other one-byte value, end the download without republishing.
                If buffer.Length = 1 Then
                    Select Case buffer(0)
                        ' Sends the PC time with the buffer overload of WriteDLTime and sets
                        ' RepollData. The next round then goes straight to the inner loop instead
                        ' of calling ReadEEPROM.
                        Case 201
                            WriteDLTime(DateTime.Now, cmd, buffer)
                            fExit = True
                            RepollData = True
                            Continue While

                        ' Ends the download and republishes the channel values. SetVarValuesDL
                        ' uses the delayed form only when exactly one 0xFF reply came before.
                        Case 202
                            fExit = False
                            SetVarValuesDL(PollingCounter)
                            Exit While
                        ' Each 0xFF reply adds one to PollingCounter. The 31st one throws, so at
                        ' most 30 are tolerated in one download.
                        Case &HFF
                            'forzatura polling
                            PollingCounter += 1
                            If PollingCounter > 30 Then
                                Throw New Exception("Too Many Polling Interrupts")
                            End If
                            ' After a resync (RepollData), a 0xFF reply ends the download instead
                            ' of retrying.
                            If RepollData Then
                                Dim temp = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL13)
                                fExit = False
                                Exit While
                            Else
                                ' Otherwise the method waits WAITING_TIME, treats the next chunk
                                ' as a new header and runs another round that starts with
                                ' ReadEEPROM(needPoll = True).
                                needPoll = True
                                fExit = True
                                first = True
                                System.Threading.Thread.Sleep(WAITING_TIME)
                                Continue While
                            End If
                    End Select
                End If

            End While
            ' A final cancellation check after the loops. It raises ERR_CMD_CANCELLED even when
            ' the last round completed.
            If cmd.Cancel.WaitOne(0, False) Then
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_CMD_CANCELLED)
            End If
            Exit Sub

        End Sub

        ''' <summary>
        ''' Reads the device clock. Its bytes are 0 second, 1 minute, 2 hour, 4 day, 5 month and 6
        ''' year minus 2000. Byte 3 is not used.
        ''' </summary>
        Protected Overrides Sub ReadDLTime(cmd As TaskCommand, ByRef theDateTime As Date)

            SimpleReadRequest(VARS_SM1TCP.VAR_DL_TIME, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            ' The test is on data(4), which the constructor below takes as the day. A zero there
            ' gives 1 January 2000 directly. Since day and month are both 1, the culture-dependent
            ' CDate parse gives the same date either way.
            If data(4) = 0 Then 'month is 0
                'jan 1 assumption
                theDateTime = CDate("1/1/2000")
            Else
                Try
                    ' For example, bytes 5, 30, 14, x, 12, 3, 24 give 12 March 2024 at 14:30:05.
                    theDateTime = New DateTime(data(6) + 2000, CInt(data(5)), CInt(data(4)), _
                        CInt(data(2)), CInt(data(1)), CInt(data(0)))
                Catch fe As Exception
                    ' Any out-of-range field gives DateTime.MinValue instead of an exception, so
                    ' callers get a value that can be recognised.
                    theDateTime = DateTime.MinValue
                End Try
            End If


        End Sub
        ''' <summary>
        ''' Republishes the current values of the channel variables. This makes subscribers see them
        ''' again after a download ends. When exactly one 0xFF reply occurred, every value goes
        ''' through the delayed setter with argument 7; otherwise each is set at once.
        ''' </summary>
        Protected Overloads Sub SetVarValuesDL(iPollingCounter As Integer)
            Dim i As Integer
            Dim tmpvar As Var
            ' CHANNEL11 to CHANNEL28 are covered as 18 consecutive enum values starting at
            ' CHANNEL11.
            For i = 0 To 17
                tmpvar = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL11 + i)
                If iPollingCounter = 1 Then
                    Me.SetVarValueWithDelayByNetRequestEx(tmpvar, tmpvar.Value, 7)

                Else
                    Me.SetVarValueByNetRequestEx(tmpvar, tmpvar.Value)
                End If
            Next
            ' Then CHANNEL1 to CHANNEL4, CHANNEL9 and CHANNEL10, CHANNEL31 to CHANNEL38, and
            ' CHANNEL39 to CHANNEL44. Each range relies on consecutive enum numbering.
            For i = 0 To 3
                tmpvar = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL1 + i)
                If iPollingCounter = 1 Then
                    Me.SetVarValueWithDelayByNetRequestEx(tmpvar, tmpvar.Value, 7)

                Else
                    Me.SetVarValueByNetRequestEx(tmpvar, tmpvar.Value)
                End If
            Next
            For i = 0 To 1
                tmpvar = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL9 + i)
                If iPollingCounter = 1 Then
                    Me.SetVarValueWithDelayByNetRequestEx(tmpvar, tmpvar.Value, 7)

                Else
                    Me.SetVarValueByNetRequestEx(tmpvar, tmpvar.Value)
                End If
            Next
            For i = 0 To 7
                tmpvar = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL31 + i)
                If iPollingCounter = 1 Then
                    Me.SetVarValueWithDelayByNetRequestEx(tmpvar, tmpvar.Value, 7)

                Else
                    Me.SetVarValueByNetRequestEx(tmpvar, tmpvar.Value)
                End If
            Next
            For i = 0 To 5
                tmpvar = _vars.ItemFromID(VARS_SM1TCP.VAR_DL_CHANNEL39 + i)
                If iPollingCounter = 1 Then
                    Me.SetVarValueWithDelayByNetRequestEx(tmpvar, tmpvar.Value, 7)

                Else
                    Me.SetVarValueByNetRequestEx(tmpvar, tmpvar.Value)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Reads the real-time frame. Bytes 0 to 63 hold four counters of four device floats each,
        ''' in the order Medio, Totale, MedioRT, TotaleRes. Bytes 64 to 69 hold six digital input
        ''' bytes when present.
        ''' </summary>
        Protected Sub ReadRealTimeCount(cmd As TaskCommand, ByRef rt As RealTimeCountStruct)
            SimpleReadRequest(VARS_SM1TCP.VAR_REALTIME_PARAMS, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            Dim www As Integer
            Dim bytf1(3) As Byte
            Dim bytf2(3) As Byte
            Dim bytf3(3) As Byte
            Dim bytf4(3) As Byte

            Dim bytf5(3) As Byte
            Dim bytf6(3) As Byte
            Dim bytf7(3) As Byte
            Dim bytf8(3) As Byte

            Dim bytf9(3) As Byte
            Dim bytf10(3) As Byte
            Dim bytf11(3) As Byte
            Dim bytf12(3) As Byte

            Dim bytf13(3) As Byte
            Dim bytf14(3) As Byte
            Dim bytf15(3) As Byte
            Dim bytf16(3) As Byte

            ' Counter c takes its floats from offsets 16c, 16c+4, 16c+8 and 16c+12. For example,
            ' counter 2 reads Medio from bytes 32 to 35.
            For www = 0 To 3
                bytf1(www) = data(www)
                bytf2(www) = data(4 + www)
                bytf3(www) = data(8 + www)
                bytf4(www) = data(12 + www)

                bytf5(www) = data(16 + www)
                bytf6(www) = data(20 + www)
                bytf7(www) = data(24 + www)
                bytf8(www) = data(28 + www)

                bytf9(www) = data(32 + www)
                bytf10(www) = data(36 + www)
                bytf11(www) = data(40 + www)
                bytf12(www) = data(44 + www)

                bytf13(www) = data(48 + www)
                bytf14(www) = data(52 + www)
                bytf15(www) = data(56 + www)
                bytf16(www) = data(60 + www)


            Next
            ' rt is passed ByRef from NetRequest, which publishes it after this returns.
            With rt
                .Counters(0).Medio = CommonSM1TCP.Value.PicFloattoPC(bytf1)
                .Counters(0).Totale = CommonSM1TCP.Value.PicFloattoPC(bytf2)
                .Counters(0).MedioRT = CommonSM1TCP.Value.PicFloattoPC(bytf3)
                .Counters(0).TotaleRes = CommonSM1TCP.Value.PicFloattoPC(bytf4)

                .Counters(1).Medio = CommonSM1TCP.Value.PicFloattoPC(bytf5)
                .Counters(1).Totale = CommonSM1TCP.Value.PicFloattoPC(bytf6)
                .Counters(1).MedioRT = CommonSM1TCP.Value.PicFloattoPC(bytf7)
                .Counters(1).TotaleRes = CommonSM1TCP.Value.PicFloattoPC(bytf8)

                .Counters(2).Medio = CommonSM1TCP.Value.PicFloattoPC(bytf9)
                .Counters(2).Totale = CommonSM1TCP.Value.PicFloattoPC(bytf10)
                .Counters(2).MedioRT = CommonSM1TCP.Value.PicFloattoPC(bytf11)
                .Counters(2).TotaleRes = CommonSM1TCP.Value.PicFloattoPC(bytf12)

                .Counters(3).Medio = CommonSM1TCP.Value.PicFloattoPC(bytf13)
                .Counters(3).Totale = CommonSM1TCP.Value.PicFloattoPC(bytf14)
                .Counters(3).MedioRT = CommonSM1TCP.Value.PicFloattoPC(bytf15)
                .Counters(3).TotaleRes = CommonSM1TCP.Value.PicFloattoPC(bytf16)

                ' The digital inputs are filled only when the reply is longer than 64 bytes.
                ' Shorter frames leave DigIn as it was.
                If data.Length > 64 Then
                    For www = 0 To 5
                        .DigIn(www) = data(64 + www)
                    Next
                End If


            End With
        End Sub
        ''' <summary>
        ''' Reads four device floats from bytes 0 to 15 into media1 to media4, in order.
        ''' </summary>
        Protected Sub ReadMedia(cmd As TaskCommand, ByRef media As MediaCount)
            Dim www As Integer

            SimpleReadRequest(VARS_SM1TCP.VAR_VALUE, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            Dim bytf1(3) As Byte
            Dim bytf2(3) As Byte
            Dim bytf3(3) As Byte
            Dim bytf4(3) As Byte

            For www = 0 To 3
                bytf1(www) = data(www)
                bytf2(www) = data(4 + www)
                bytf3(www) = data(8 + www)
                bytf4(www) = data(12 + www)
            Next
            With media
                .media1 = CommonSM1TCP.Value.PicFloattoPC(bytf1)
                .media2 = CommonSM1TCP.Value.PicFloattoPC(bytf2)
                .media3 = CommonSM1TCP.Value.PicFloattoPC(bytf3)
                .media4 = CommonSM1TCP.Value.PicFloattoPC(bytf4)
            End With
        End Sub

        ''' <summary>
        ''' Decodes the setup reply. Bytes 0 to 15 hold four K floats, bytes 16 to 19 the Type of
        ''' each counter, and bytes 20 to 27 the (TimeM, TimeH) pairs. The longer form adds
        ''' reset-time pairs in bytes 28 to 35 and counter flags in bytes 36 to 39.
        ''' </summary>
        Protected Sub Readsetup(cmd As TaskCommand, ByRef Sp As KfactorStruct)
            SimpleReadRequest(VARS_SM1TCP.VAR_SETUP_PARAMS, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            Dim bytf1(3) As Byte
            Dim bytf2(3) As Byte
            Dim bytf3(3) As Byte
            Dim bytf4(3) As Byte
            Dim www As Integer
            For www = 0 To 3
                bytf1(www) = data(www)
                bytf2(www) = data(4 + www)
                bytf3(www) = data(8 + www)
                bytf4(www) = data(12 + www)
            Next
            Sp.K(0).K = CommonSM1TCP.Value.PicFloattoPC(bytf1)
            Sp.K(1).K = CommonSM1TCP.Value.PicFloattoPC(bytf2)
            Sp.K(2).K = CommonSM1TCP.Value.PicFloattoPC(bytf3)
            Sp.K(3).K = CommonSM1TCP.Value.PicFloattoPC(bytf4)


            ' Counter w takes TimeM from 20+2w and TimeH from 21+2w. For example, counter 3 uses
            ' bytes 26 and 27.
            For www = 0 To 3
                Sp.K(www).Type = data(16 + www)
                Sp.K(www).TimeM = data(20 + www * 2)
                Sp.K(www).TimeH = data(21 + www * 2)
            Next


            ' A reply longer than 28 bytes also switches _FwR2 on. That flag changes how the
            ' datalogger, setup and printer payloads are built afterwards.
            If data.Length > 28 Then
                _FwR2 = True

                For www = 0 To 3
                    Sp.K(www).ResetTimeM = data(28 + www * 2)
                    Sp.K(www).ResetTimeH = data(29 + www * 2)
                Next

                For www = 0 To 3
                    ' The flag is inverted: a zero byte means Counter = True, and any other value
                    ' means False. writesetup writes it the same inverted way.
                    If data(36 + www) = 0 Then
                        Sp.K(www).Counter = True
                    Else
                        Sp.K(www).Counter = False
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' Builds the setup payload with the same layout Readsetup decodes. It then replaces
        ''' cmd.Args with the command bytes and the payload, copies the variable's protocol settings
        ''' and sends the request through DriverRequest.
        ''' </summary>
        Protected Sub writesetup(cmd As TaskCommand, ByRef Sp As KfactorStruct)
            Dim varId As VARS_SM1TCP = VARS_SM1TCP.VAR_SETUP_PARAMS
            Dim wcmd As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)

            Dim WriteData As Byte()
            ' The size comes from the current flags: 40 bytes with _FwR2, 28 normally, and 21 with
            ' _OldFw. Before any read has set a flag, the 28-byte form is sent.
            If _FwR2 Then
                ReDim WriteData(39) '36+4
            Else
                If Not _OldFw Then
                    ReDim WriteData(27) '24 + 3counter e reset 
                Else
                    ReDim WriteData(20) ' per firmware 0002 scritta con il setup delle 8 fascie e non dei media preimpostati
                End If
            End If
            Dim bytf1(3), bytf2(3), bytf3(3), bytf4(3) As Byte
            ' Each K Single is converted back to the four-byte device float format before being
            ' placed at offsets 0, 4, 8 and 12.
            CommonSM1TCP.Value.SinglePCtoPicFloat(Sp.K(0).K, bytf1)
            CommonSM1TCP.Value.SinglePCtoPicFloat(Sp.K(1).K, bytf2)
            CommonSM1TCP.Value.SinglePCtoPicFloat(Sp.K(2).K, bytf3)
            CommonSM1TCP.Value.SinglePCtoPicFloat(Sp.K(3).K, bytf4)
            Dim www As Integer
            For www = 0 To 3
                WriteData(0 + www) = bytf1(www)
                WriteData(4 + www) = bytf2(www)
                WriteData(8 + www) = bytf3(www)
                WriteData(12 + www) = bytf4(www)

                WriteData(16 + www) = Sp.K(www).Type
                ' The old firmware's 21-byte buffer holds no counter times.
                If WriteData.Length > 27 Then
                    WriteData(20 + www * 2) = Sp.K(www).TimeM
                    WriteData(21 + www * 2) = Sp.K(www).TimeH
                End If
            Next
            ' Only the 40-byte form carries the reset-time pairs (bytes 28 to 35) and the counter
            ' flags (bytes 36 to 39).
            If (_FwR2) Then
                For www = 0 To 3
                    WriteData(28 + www * 2) = Sp.K(www).ResetTimeM
                    WriteData(29 + www * 2) = Sp.K(www).ResetTimeH
                Next

                For www = 0 To 3
                    ' The inverse of Readsetup: Counter = True is written as 0, so a read-back
                    ' after a write gives the same flag.
                    If Sp.K(www).Counter Then
                        WriteData(36 + www) = 0
                    Else
                        WriteData(36 + www) = 1
                    End If
                Next
            End If
            ' WriteCommands supplies the command bytes for this id. Args must be cleared first so
            ' that the driver sees exactly two entries: the command bytes, then the payload.
            Dim by As Byte() = WriteCommands(varId) 'INSERICE RAX SULL'ARRAY
            With cmd
                With .Args
                    .Clear()
                    .Add(by)
                    .Add(WriteData)
                End With
                ' The request uses the protocol settings of the setup variable, which CreateVars
                ' set from the short-operation defaults.
                .ProtocolConfig = _vars.ItemFromID(varId).ProtocolConfig
                .DriverRequest(wcmd)
            End With
        End Sub

        ''' <summary>
        ''' Decodes the printer reply. Each of four counters has 9 bytes: five enable flags and a
        ''' 4-character UM. Two 21-character headers follow at bytes 36 and 57. A 79-byte reply adds
        ''' the printer enable flag at byte 78.
        ''' </summary>
        Protected Sub ReadPrinterSettings(cmd As TaskCommand, ByRef Sp As PrintSettings)
            Dim www As Integer
            SimpleReadRequest(VARS_SM1TCP.VAR_PRINTER_SETTINGS, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            For www = 0 To 3
                ' Counter w starts at byte 9w. For example, counter 2's flags are at bytes 18 to
                ' 22 and its UM at bytes 23 to 26.
                Sp.Counters(www).Enable = ByteToBool(data(0 + www * 9))
                Sp.Counters(www).EnMedia = ByteToBool(data(1 + www * 9))
                Sp.Counters(www).EnTotale = ByteToBool(data(2 + www * 9))
                Sp.Counters(www).EnMediaRT = ByteToBool(data(3 + www * 9))
                Sp.Counters(www).EnTotaleRes = ByteToBool(data(4 + www * 9))
                Sp.Counters(www).UM = ""
                Dim i As Integer
                For i = 0 To 3
                    ' UM is reset to an empty string first, then rebuilt from its four bytes, with
                    ' padding spaces kept.
                    Sp.Counters(www).UM += Chr(data(5 + www * 9 + i))
                Next
            Next
            ' The header strings are not reset before appending, so Sp must arrive with empty
            ' headers or the new text is added after the old.
            For www = 0 To 20
                Sp.Intestazione_1 += Chr(data(36 + www))
            Next
            For www = 0 To 20
                Sp.Intestazione_2 += Chr(data(57 + www))
            Next

            ' The exact length 79 switches _FwR2 on and reads EnablePrinter. Any other length
            ' leaves EnablePrinter as it was.
            If data.Length = 79 Then
                _FwR2 = True
                Sp.EnablePrinter = ByteToBool(data(78))
            End If

        End Sub
        ''' <summary>
        ''' Pads s on the right with spaces up to num characters. For example, "kg" with 4 gives "kg
        ''' ". Longer strings come back unchanged, and WritePrinterSettings then uses only their
        ''' first characters.
        ''' </summary>
        Protected Function FillText(s As String, num As Integer) As String
            Dim strrit As String = s

            If (strrit.Length < num) Then
                While strrit.Length < num
                    strrit += " "
                End While

            End If

            Return strrit
        End Function

        ''' <summary>
        ''' Any non-zero byte reads as True, so values such as 2 or 255 also count as enabled.
        ''' </summary>
        Private Function ByteToBool(b As Byte) As Boolean
            If b = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Function BoolToByte(b As Boolean) As Byte
            If b Then
                Return 1
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Encodes printer settings in the layout that ReadPrinterSettings decodes, then sends them
        ''' with the command bytes and the variable's protocol settings.
        ''' </summary>
        Protected Sub WritePrinterSettings(cmd As TaskCommand, ByRef Sp As PrintSettings)
            Dim varId As VARS_SM1TCP = VARS_SM1TCP.VAR_PRINTER_SETTINGS
            Dim wcmd As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)

            Dim WriteData As Byte()
            ' 78 bytes by default. With _FwR2 set, ReDim makes a new 79-byte array before anything
            ' is written to it.
            ReDim WriteData(77)
            If _FwR2 Then ReDim WriteData(78)
            Dim sT1 As String
            Dim sT2 As String
            Dim www, i As Integer
            For www = 0 To 3

                WriteData(0 + www * 9) = BoolToByte(Sp.Counters(www).Enable)
                WriteData(1 + www * 9) = BoolToByte(Sp.Counters(www).EnMedia)
                WriteData(2 + www * 9) = BoolToByte(Sp.Counters(www).EnTotale)
                WriteData(3 + www * 9) = BoolToByte(Sp.Counters(www).EnMediaRT)
                WriteData(4 + www * 9) = BoolToByte(Sp.Counters(www).EnTotaleRes)
                ' UM is padded to four characters, and only indices 0 to 3 are written. For
                ' example, "litre" becomes "litr".
                Dim sum As String = FillText(Sp.Counters(www).UM, 4)
                For i = 0 To 3
                    WriteData(5 + www * 9 + i) = Asc(sum(i))
                Next
            Next
            ' Both headers are padded to 21 characters and written at bytes 36 to 56 and 57 to 77.
            ' Any characters past index 20 are dropped.
            sT1 = FillText(Sp.Intestazione_1, 21)
            sT2 = FillText(Sp.Intestazione_2, 21)
            For www = 0 To 20
                WriteData(36 + www) = Asc(sT1(www))
            Next
            For www = 0 To 20
                WriteData(57 + www) = Asc(sT2(www))
            Next

            ' The printer enable flag goes in the last byte only in the 79-byte form.
            If _FwR2 Then
                WriteData(78) = BoolToByte(Sp.EnablePrinter)
            End If

            Dim by As Byte() = WriteCommands(varId) 'INSERICE RAX SULL'ARRAY
            With cmd
                With .Args
                    .Clear()
                    .Add(by)
                    .Add(WriteData)
                End With
                .ProtocolConfig = _vars.ItemFromID(varId).ProtocolConfig
                .DriverRequest(wcmd)
            End With
        End Sub

        ''' <summary>
        ''' Sends the factory-settings command with a one-byte payload of 1. NetRequest then
        ''' publishes 1 on the variable.
        ''' </summary>
        Protected Sub WriteFactorySettings(cmd As TaskCommand)
            Dim varId As VARS_SM1TCP = VARS_SM1TCP.VAR_FACTORY_SETTINGS
            Dim wcmd As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)

            Dim WriteData As Byte()
            ReDim WriteData(0)
            WriteData(0) = 1
            Dim by As Byte() = WriteCommands(varId) 'INSERICE RAX SULL'ARRAY
            With cmd
                With .Args
                    .Clear()
                    .Add(by)
                    .Add(WriteData)
                End With
                .ProtocolConfig = _vars.ItemFromID(varId).ProtocolConfig
                .DriverRequest(wcmd)
            End With
        End Sub

        ''' <summary>
        ''' Decodes the reset reply: byte 0 is the choice, and bytes 1 to 16 are four device floats
        ''' for Offset(0) to Offset(3).
        ''' </summary>
        Protected Sub ReadResetCounter(cmd As TaskCommand, ByRef _offsets As Offsets)
            Dim www As Integer

            SimpleReadRequest(VARS_SM1TCP.VAR_RESET, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            _offsets.choice = data(0)
            Dim bytf1(3) As Byte
            Dim bytf2(3) As Byte
            Dim bytf3(3) As Byte
            Dim bytf4(3) As Byte

            For www = 0 To 3
                bytf1(www) = data(1 + www)
                bytf2(www) = data(5 + www)
                bytf3(www) = data(9 + www)
                bytf4(www) = data(13 + www)
            Next
            _offsets.Offset(0) = CommonSM1TCP.Value.PicFloattoPC(bytf1)
            _offsets.Offset(1) = CommonSM1TCP.Value.PicFloattoPC(bytf2)
            _offsets.Offset(2) = CommonSM1TCP.Value.PicFloattoPC(bytf3)
            _offsets.Offset(3) = CommonSM1TCP.Value.PicFloattoPC(bytf4)
        End Sub
        ''' <summary>
        ''' Builds a 17-byte payload that mirrors ReadResetCounter: the choice byte first, then four
        ''' floats at offsets 1, 5, 9 and 13.
        ''' </summary>
        Protected Sub WriteResetCounter(_offsets As Offsets, cmd As TaskCommand)
            Dim wcmd As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)

            Dim WriteData As Byte()
            ReDim WriteData(16)
            WriteData(0) = _offsets.choice
            Dim bytf1(3), bytf2(3), bytf3(3), bytf4(3) As Byte
            CommonSM1TCP.Value.SinglePCtoPicFloat(_offsets.Offset(0), bytf1)
            CommonSM1TCP.Value.SinglePCtoPicFloat(_offsets.Offset(1), bytf2)
            CommonSM1TCP.Value.SinglePCtoPicFloat(_offsets.Offset(2), bytf3)
            CommonSM1TCP.Value.SinglePCtoPicFloat(_offsets.Offset(3), bytf4)
            Dim www As Integer
            For www = 0 To 3
                WriteData(1 + www) = bytf1(www)
                WriteData(5 + www) = bytf2(www)
                WriteData(9 + www) = bytf3(www)
                WriteData(13 + www) = bytf4(www)
            Next
            ' Unlike the other write helpers, this one does not set cmd.ProtocolConfig, so the
            ' request keeps the configuration the command already has.
            With cmd
                With .Args
                    .Clear()
                    .Add(WriteCommands(VARS_SM1TCP.VAR_RESET))
                    .Add(WriteData)
                End With
                .DriverRequest(wcmd)
            End With
        End Sub

        ''' <summary>
        ''' Reads a 16-bit unsigned value, low byte first.
        ''' </summary>
        Protected Sub ReadDurata(cmd As TaskCommand, ByRef time As UInt16)

            SimpleReadRequest(VARS_SM1TCP.VAR_DIGITALTIME, cmd)
            Dim theData As Byte() = cmd.RtnArgs(0)
            ' For example, bytes 16 and 2 give 16 + 2 × 256 = 528.
            time = CUShort(theData(0) + theData(1) * 256)

        End Sub

        ''' <summary>
        ''' Decodes three bytes: minutes, hours and an enable byte.
        ''' </summary>
        Protected Sub ReadTimeReset(cmd As TaskCommand, ByRef Ar As AutoReset)
            SimpleReadRequest(VARS_SM1TCP.VAR_RESET_ETH, cmd)
            Dim data() As Byte = cmd.RtnArgs(0)
            With Ar
                .Minutes = data(0)    'MINUTES
                .Hours = data(1)      'HOURS
                ' Any enable byte of 1 or more means enabled. WriteTimeReset writes only 1 or 0.
                If data(2) >= 1 Then  'ENABLED
                    .Enable = True
                Else                  'DISABLE
                    .Enable = False
                End If
            End With
        End Sub
        ''' <summary>
        ''' Sends minutes, hours and enable (1 or 0) as a three-byte payload, using the reset
        ''' variable's protocol settings.
        ''' </summary>
        Protected Sub WriteTimeReset(cmd As TaskCommand, ByRef Ar As AutoReset)
            Dim varId As VARS_SM1TCP = VARS_SM1TCP.VAR_RESET_ETH
            Dim wcmd As Calcara.TaskCommandEventArgs = New Calcara.TaskCommandEventArgs(cmd)
            Dim WriteData As Byte()
            ReDim WriteData(2)
            WriteData(0) = Ar.Minutes
            WriteData(1) = Ar.Hours
            If Ar.Enable Then
                WriteData(2) = 1
            Else
                WriteData(2) = 0
            End If
            Dim by As Byte() = WriteCommands(varId) 'INSERICE RAX SULL'ARRAY
            With cmd
                With .Args
                    .Clear()
                    .Add(by)
                    .Add(WriteData)
                End With
                .ProtocolConfig = _vars.ItemFromID(varId).ProtocolConfig
                .DriverRequest(wcmd)
            End With
        End Sub


#End Region

#Region "Device Property suite"

        ''' <summary>
        ''' Answers a few named queries. Unknown names return Nothing. "DeviceModel" always returns
        ''' the same fixed string, whatever the model field holds.
        ''' </summary>
        Public Overrides Function GetLogVar(Name As String) As Object
            Select Case Name
                Case "_oldFw"
                    Return _OldFw
                Case "DeviceModel"
                    Return "SM1TCPC840"
                Case "AddressDriver"
                    ' For the device address "0", the driver address is taken from the
                    ' serial-number variable's port address, keeping the part before the first
                    ' colon. For example, "host:port" gives "host".
                    If Me.Address = "0" Then
                        Return _vars.ItemFromID(VARS_SM1TCP.VAR_SERIAL_NUMBER).Address.NetConfig.Port.Address.Split(":".ToCharArray())(0)
                    Else
                        Return Me.Address
                    End If
                Case Else
                    Return Nothing
            End Select

        End Function

        ''' <summary>
        ''' Returns one property of a configuration variable by name. Unknown properties, variables
        ''' outside the list (including every datalogger channel) and any exception raised while
        ''' looking up the variable all give Nothing, because the catch block swallows the error.
        ''' </summary>
        Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
            Try

                Dim vl As Var = Me.Vars.ItemFromID(VarName)

                Select Case CType(vl.Address.EnumID, VARS_SM1TCP)
                    Case _
                        VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                        VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                        VARS_SM1TCP.VAR_RESET_ETH, _
                        VARS_SM1TCP.VAR_FACTORY_SETTINGS, _
                        VARS_SM1TCP.VAR_DL_TIME, _
                        VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                        VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                        VARS_SM1TCP.VAR_SETUP_PARAMS, _
                        VARS_SM1TCP.VAR_RESET, _
                        VARS_SM1TCP.VAR_PRINTER_SETTINGS, _
                        VARS_SM1TCP.VAR_AVVIO, _
                        VARS_SM1TCP.VAR_DIGITALTIME
                        Select Case PropName
                            Case "VarMon"
                                Return CType(vl.VarMon, Short)
                            Case "Value"
                                ' Structure-valued variables are returned as bytes serialized by
                                ' BinSerializeEx.ObjectToBytes. ExecuteVarWrite deserializes the
                                ' same set back with BytesToObject.
                                If _
                                    CType(vl.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_REALTIME_PARAMS _
                                    Or CType(vl.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_SETUP_PARAMS _
                                    Or CType(vl.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_RESET_ETH _
                                    Or CType(vl.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_PRINTER_SETTINGS _
                                    Or CType(vl.Address.EnumID, VARS_SM1TCP) = VARS_SM1TCP.VAR_RESET _
                                    Then
                                    Return ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(vl.Value)
                                Else
                                    Return vl.Value
                                End If
                            Case "PolledValueAcquired"
                                Return vl.PolledValueAcquired
                            Case "Interval"
                                Return vl.Interval
                            Case "ValueIsValid"
                                Return vl.ValueIsValid
                            Case Else
                                Return Nothing
                        End Select
                    Case Else
                        Return Nothing
                End Select

            Catch ex As Exception

            End Try
        End Function

        ''' <summary>
        ''' Only VAR_DL_TIME accepts changes, and only to VarMon (converted through Short) and
        ''' Interval. Every other variable or property is ignored, and conversion errors are
        ''' swallowed.
        ''' </summary>
        Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)
            Try

                Dim v As Var = Me.Vars.ItemFromID(VarName)

                Select Case CType(v.Address.EnumID, VARS_SM1TCP)
                    Case VARS_SM1TCP.VAR_DL_TIME
                        Select Case PropName
                            Case "VarMon"
                                v.VarMon = CType(CShort(Value), VAR_MON)
                            Case "Interval"
                                v.Interval = CDbl(Value)
                        End Select
                End Select
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Starts an asynchronous read through the variable's own Read, which calls back into
        ''' ReadVar here. Variables outside the list, such as CHANNEL31 to CHANNEL44, return Nothing
        ''' instead of a task.
        ''' </summary>
        Public Overrides Function ExecuteVarRead(VarName As String) As Calcara.TaskAsyncResult
            Dim v As Var = Me.Vars.ItemFromID(VarName)

            Select Case CType(v.Address.EnumID, VARS_SM1TCP)
                Case _
                    VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_FIRMWARE_VERSION, _
                    VARS_SM1TCP.VAR_RESET_ETH, _
                    VARS_SM1TCP.VAR_DL_TIME, _
                    VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                    VARS_SM1TCP.VAR_REALTIME_PARAMS, _
                    VARS_SM1TCP.VAR_SETUP_PARAMS, _
                    VARS_SM1TCP.VAR_RESET, _
                    VARS_SM1TCP.VAR_PRINTER_SETTINGS, _
                    VARS_SM1TCP.VAR_DL_CHANNEL1, _
                    VARS_SM1TCP.VAR_DL_CHANNEL2, _
                    VARS_SM1TCP.VAR_DL_CHANNEL3, _
                    VARS_SM1TCP.VAR_DL_CHANNEL4, _
                    VARS_SM1TCP.VAR_DL_CHANNEL5, _
                    VARS_SM1TCP.VAR_DL_CHANNEL6, _
                    VARS_SM1TCP.VAR_DL_CHANNEL7, _
                    VARS_SM1TCP.VAR_DL_CHANNEL8, _
                    VARS_SM1TCP.VAR_DL_CHANNEL9, _
                    VARS_SM1TCP.VAR_DL_CHANNEL10, _
                    VARS_SM1TCP.VAR_DL_CHANNEL11, _
                    VARS_SM1TCP.VAR_DL_CHANNEL12, _
                    VARS_SM1TCP.VAR_DL_CHANNEL13, _
                    VARS_SM1TCP.VAR_DL_CHANNEL14, _
                    VARS_SM1TCP.VAR_DL_CHANNEL15, _
                    VARS_SM1TCP.VAR_DL_CHANNEL16, _
                    VARS_SM1TCP.VAR_DL_CHANNEL17, _
                    VARS_SM1TCP.VAR_DL_CHANNEL18, _
                    VARS_SM1TCP.VAR_DL_CHANNEL19, _
                    VARS_SM1TCP.VAR_DL_CHANNEL20, _
                    VARS_SM1TCP.VAR_DL_CHANNEL21, _
                    VARS_SM1TCP.VAR_DL_CHANNEL22, _
                    VARS_SM1TCP.VAR_DL_CHANNEL23, _
                    VARS_SM1TCP.VAR_DL_CHANNEL24, _
                    VARS_SM1TCP.VAR_DL_CHANNEL25, _
                    VARS_SM1TCP.VAR_DL_CHANNEL26, _
                    VARS_SM1TCP.VAR_DL_CHANNEL27, _
                    VARS_SM1TCP.VAR_DL_CHANNEL28, _
                    VARS_SM1TCP.VAR_DL_CHANNEL29, _
                    VARS_SM1TCP.VAR_DL_CHANNEL30
                    Return v.Read(New ArrayList)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Starts an asynchronous write through the variable's own Write, which reaches WriteVar
        ''' and then the write-and-read branch of NetRequest. Variables outside the list return
        ''' Nothing.
        ''' </summary>
        Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As Calcara.TaskAsyncResult
            Dim v As Var = Me.Vars.ItemFromID(VarName)
            Dim vid As VARS_SM1TCP = CType(v.Address.EnumID, VARS_SM1TCP)

            Select Case vid

                Case _
                    VARS_SM1TCP.VAR_SERIAL_NUMBER, _
                    VARS_SM1TCP.VAR_RESET_ETH, _
                    VARS_SM1TCP.VAR_FACTORY_SETTINGS, _
                    VARS_SM1TCP.VAR_DL_TIME, _
                    VARS_SM1TCP.VAR_DL_TRIGGERTIME, _
                    VARS_SM1TCP.VAR_SETUP_PARAMS, _
                    VARS_SM1TCP.VAR_RESET, _
                    VARS_SM1TCP.VAR_PRINTER_SETTINGS, _
                    VARS_SM1TCP.VAR_AVVIO
                    Dim aa As New ArrayList
                    ' These four structure variables arrive as serialized bytes and are
                    ' deserialized before being queued. Value must then be a Byte array, or CType
                    ' throws. Other values are passed through as given.
                    If vid = VARS_SM1TCP.VAR_SETUP_PARAMS _
                        Or vid = VARS_SM1TCP.VAR_RESET_ETH _
                        Or vid = VARS_SM1TCP.VAR_PRINTER_SETTINGS _
                        Or vid = VARS_SM1TCP.VAR_RESET _
                        Then
                        aa.Add(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(CType(Value, Byte())))
                    Else
                        aa.Add(Value)
                    End If
                    Return v.Write(aa)
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Creates the variable set on one reused VarAddress: ID and EnumID are rewritten before
        ''' each _vars.Add. Real hardware gets the configuration variables followed by all 44
        ''' datalogger channels. Simulation gets only the serial and firmware variables.
        ''' </summary>
        Protected Overrides Sub CreateVars(TheVarAddress As VarAddress)
            Dim varConf As VarConfig = New VarConfig
            ' The short-operation defaults are raised to at least 300 ms between requests and 3000
            ' ms read timeout. Larger values are left as they are. Every variable below copies
            ' these settings.
            Dim prot As ProtocolConfig = Parent.Parent.Driver.DefaultShortOperation
            With prot.Timeouts
                If .BetweenRequestsMsecs < 300 Then .BetweenRequestsMsecs = 300
                If .ReadTimeoutMsecs < 3000 Then .ReadTimeoutMsecs = 3000
            End With
            Dim protL As ProtocolConfig = Parent.Parent.Driver.DefaultLongOperation

            ' DTR and RTS are enabled on the port configuration, and the changed NetConfig is
            ' written back to the address before any variable is created.
            Dim netCfg As NetConfig = TheVarAddress.NetConfig
            With netCfg
                .Port.DTREnabled = True
                .Port.RTSEnabled = True
            End With
            TheVarAddress.NetConfig = netCfg

            ' The configuration variables are created with DataloggerSupported False. The same
            ' VarConfig object is then switched to True for the channel variables.
            If Not TheVarAddress.NetConfig.Simulating Then
                varConf.DataloggerSupported = False
                TheVarAddress.VarConfig = varConf

                'vars
                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                ' The firmware variable keeps its default value behaviour, unlike most of the
                ' variables that follow.
                Dim tmpVar As Var = _vars.Add(Me, TheVarAddress)
                tmpVar.ProtocolConfig.GetValuesFrom(prot)
                Dim clk As Var

                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                tmpVar = _vars.Add(Me, TheVarAddress)
                tmpVar.ProtocolConfig.GetValuesFrom(prot)
                ' Most configuration variables set their value at once and check it after a write.
                CType(tmpVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_AVVIO.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_AVVIO
                clk = _vars.Add(Me, TheVarAddress)
                clk.ProtocolConfig.GetValuesFrom(prot)
                CType(clk, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)


                TheVarAddress.ID = VARS_SM1TCP.VAR_FACTORY_SETTINGS.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FACTORY_SETTINGS
                Dim tmpVarmono As Var = _vars.Add(Me, TheVarAddress)
                tmpVarmono.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarmono, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TIME.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TIME
                Dim tmpVardl As Var = _vars.Add(Me, TheVarAddress)
                tmpVardl.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVardl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_TRIGGERTIME.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_TRIGGERTIME
                Dim tmpVardura As Var = _vars.Add(Me, TheVarAddress)
                tmpVardura.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVardura, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_REALTIME_PARAMS.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_REALTIME_PARAMS
                Dim tmpVarrt As Var = _vars.Add(Me, TheVarAddress)
                tmpVarrt.ProtocolConfig.GetValuesFrom(prot)
                ' The real-time variable uses manual value setting. NetRequest publishes its value
                ' explicitly after each frame read.
                CType(tmpVarrt, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_MANUAL_SETVALUE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_SETUP_PARAMS.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SETUP_PARAMS
                Dim tmpVarsp As Var = _vars.Add(Me, TheVarAddress)
                tmpVarsp.ProtocolConfig.GetValuesFrom(prot)
                ' VVB_OBJECT is added for the structure-valued variables. These are the ones
                ' GetVarProp and ExecuteVarWrite pass as serialized bytes.
                CType(tmpVarsp, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE Or VAR_VALUE_BEHAVIOUR.VVB_OBJECT)


                TheVarAddress.ID = VARS_SM1TCP.VAR_VALUE.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_VALUE
                Dim tmpVarv As Var = _vars.Add(Me, TheVarAddress)
                tmpVarv.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarv, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_RESET.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_RESET
                Dim tmpVart As Var = _vars.Add(Me, TheVarAddress)
                tmpVart.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVart, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE Or VAR_VALUE_BEHAVIOUR.VVB_OBJECT)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DIGITALTIME.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DIGITALTIME
                Dim tmpVartu As Var = _vars.Add(Me, TheVarAddress)
                tmpVartu.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVartu, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE)

                TheVarAddress.ID = VARS_SM1TCP.VAR_RESET_ETH.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_RESET_ETH
                Dim tmpVare As Var = _vars.Add(Me, TheVarAddress)
                tmpVare.ProtocolConfig.GetValuesFrom(prot)
                ' The reset-time variable additionally writes only when connected.
                CType(tmpVare, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE Or VAR_VALUE_BEHAVIOUR.VBA_WRITE_IF_CONNECTED Or VAR_VALUE_BEHAVIOUR.VVB_OBJECT)

                TheVarAddress.ID = VARS_SM1TCP.VAR_PRINTER_SETTINGS.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_PRINTER_SETTINGS
                Dim tmpVarPs As Var = _vars.Add(Me, TheVarAddress)
                tmpVarPs.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarPs, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_IMMEDIATE_SETVALUE Or VAR_VALUE_BEHAVIOUR.VBA_CHECK_AFTER_WRITE Or VAR_VALUE_BEHAVIOUR.VVB_OBJECT)


                ' From here on, every channel variable is created with DataloggerSupported True
                ' and the VBA_DATALOGGER behaviour, so it can receive the blocks queued by
                ' ReadDataloggerTemp.
                varConf.DataloggerSupported = True
                TheVarAddress.VarConfig = varConf
                'variabili misura dal datalogger

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL1.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL1
                Dim tmpVarD11 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD11.ProtocolConfig.GetValuesFrom(prot)
                ' Every channel, CHANNEL1 to CHANNEL44, is created in the same way. NetRequest and
                ' ReadDataloggerTemp look each one up by id.
                CType(tmpVarD11, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL2.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL2
                Dim tmpVarD12 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD12.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD12, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL3.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL3
                Dim tmpVarD13 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD13.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD13, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL4.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL4
                Dim tmpVarD14 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD14.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD14, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL5.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL5
                Dim tmpVarD15 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD15.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD15, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL6.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL6
                Dim tmpVarD16 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD16.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD16, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL7.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL7
                Dim tmpVarD17 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD17.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD17, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL8.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL8
                Dim tmpVarD18 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD18.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD18, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL9.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL9
                Dim tmpVarD19 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD19.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD19, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL10.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL10
                Dim tmpVarD01 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD01.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD01, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL11.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL11
                Dim tmpVarD21 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD21.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD21, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL12.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL12
                Dim tmpVarD22 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD22.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD22, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL13.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL13
                Dim tmpVarD23 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD23.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD23, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL14.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL14
                Dim tmpVarD24 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD24.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD24, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL15.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL15
                Dim tmpVarD25 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD25.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD25, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL16.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL16
                Dim tmpVarD26 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD26.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD26, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL17.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL17
                Dim tmpVarD27 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD27.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD27, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL18.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL18
                Dim tmpVarD28 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD28.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD28, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL19.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL19
                Dim tmpVarD29 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD29.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD29, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL20.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL20
                Dim tmpVarD20 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD20.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD20, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL21.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL21
                Dim tmpVarD31 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD31.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD31, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL22.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL22
                Dim tmpVarD32 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD32.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD32, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL23.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL23
                Dim tmpVarD33 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD33.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD33, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL24.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL24
                Dim tmpVarD34 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD34.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD34, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL25.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL25
                Dim tmpVarD35 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD35.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD35, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL26.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL26
                Dim tmpVarD36 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD36.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD36, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL27.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL27
                Dim tmpVarD37 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD37.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD37, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL28.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL28
                Dim tmpVarD38 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD38.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD38, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL29.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL29
                Dim tmpVarD39 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD39.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD39, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL30.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL30
                Dim tmpVarD30 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD30.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD30, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL31.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL31
                Dim tmpVarD41 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD41.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD41, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL32.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL32
                Dim tmpVarD42 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD42.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD42, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL33.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL33
                Dim tmpVarD43 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD43.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD43, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL34.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL34
                Dim tmpVarD44 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD44.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD44, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL35.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL35
                Dim tmpVarD45 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD45.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD45, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL36.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL36
                Dim tmpVarD46 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD46.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD46, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL37.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL37
                Dim tmpVarD47 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD47.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD47, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL38.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL38
                Dim tmpVarD48 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD48.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD48, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL39.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL39
                Dim tmpVarD49 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD49.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD49, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL40.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL40
                Dim tmpVarD40 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD40.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD40, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)
                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL41.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL41
                Dim tmpVarD51 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD51.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD51, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL42.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL42
                Dim tmpVarD52 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD52.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD52, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL43.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL43
                Dim tmpVarD53 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD53.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD53, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

                TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL44.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL44
                Dim tmpVarD54 As Var = _vars.Add(Me, TheVarAddress)
                tmpVarD54.ProtocolConfig.GetValuesFrom(prot)
                CType(tmpVarD54, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VBA_DATALOGGER)

            Else
                ' In simulation there are no datalogger channels, so channel reads throw inside
                ' ReadVar's task, and ItemFromID lookups on channel ids find no variable.
                varConf.DataloggerSupported = False
                TheVarAddress.VarConfig = varConf

                'vars
                TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
                ' Simulated variables are built directly as SimVarAnalog and added to the
                ' collection, with the same protocol settings as the real ones.
                Dim tmpVar As New Global.CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                tmpVar.ProtocolConfig.GetValuesFrom(prot)
                _vars.Add(tmpVar)

                TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString()
                TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
                tmpVar = New Global.CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
                tmpVar.ProtocolConfig.GetValuesFrom(prot)
                _vars.Add(tmpVar)

            End If

        End Sub

#End Region
    End Class
End Namespace
