' Polls a datalogger unit over short TCP sessions through RalravikTCPD9019 and turns its channel
' file and daily CSV files into values and sample blocks on this device's variables. ReadVar and
' WriteVar only queue TaskSM1TCP tasks; the task engine later hands each task to NetRequest, which
' runs ReadChannels, DeleteData or ReadData. ReadData carries state between calls in fields
' (LastData, LastRTC, LastSD, FileList, BrokenFile, NoDataTimes). The Load/Save helpers keep
' LastData, LastRTC, LastSD and the two SD thresholds in the parent's Settings under this device's
' Address. Init must run before polling, since it sets the model and loads LastData and the
' thresholds.
Imports ZabutLegacy.Adranon
Imports CALRAVEL.Globals
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Triggers
Imports CALRAVEL.Threads
Imports CALRAVEL.Tasks
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Drivers
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices
Imports System.Net
Imports System.Threading
Imports StruttureDati.Datalogger

Namespace Nodes.Devices
Public Class DeviceSM1TCPD9019
    Inherits DeviceSM1TCP


    ''' <summary>
    ''' When True, ReadChannels takes the channel file from a fixed local path instead of
    ''' downloading it from the unit.
    ''' </summary>
    Private DebugFromFile As Boolean = False
    ''' <summary>
    ''' Cleared by the first datalogger task that reaches NetRequest. It is separate from FirstTime
    ''' below, which ReadData uses to force its clock and SD checks.
    ''' </summary>
    Private _FirstTime As Boolean = True
    ''' <summary>
    ''' EnumID of the first datalogger variable seen by NetRequest. From then on only tasks for this
    ''' variable run ReadData, because one ReadData pass fills every channel variable at once.
    ''' </summary>
    Dim VarIDDL As VARS_SM1TCP = VARS_SM1TCP.VAR_NONE

    ''' <summary>
    ''' Filled by ReadChannels from the decoded channel file and published as the value of
    ''' VAR_SETUP_PARAMS.
    ''' </summary>
    Protected Channels() As D9019Channel   'channels presenti nel device
    ''' <summary>
    ''' Nothing until DeleteData or the SD step of ReadData fills it. ReadData's first pass always
    ''' runs that step, because FirstTime starts True, so the file loop never meets an unset list.
    ''' Values come out in key order, and the trim step treats Values(0) as the file to remove
    ''' first.
    ''' </summary>
    Protected FileList As SortedList(Of String, FileDati) 'elenco files presenti sulla sdcard
    ''' <summary>
    ''' Refreshed by the SD step of ReadData and used only in the card fill test. After a trim, the
    ''' free size is set equal to the total until the next SD read.
    ''' </summary>
    Protected SDSizeKB As UInt32           'dim totale sdcard
    Protected SDAvailSizeKB As UInt32      'dim libera sdcard

    ''' <summary>
    ''' Forces both the clock check and the SD step on ReadData's first pass. It is cleared only
    ''' when the SD step finishes, so a pass that throws earlier repeats both checks next time.
    ''' </summary>
    Protected FirstTime As Boolean = True
    ''' <summary>
    ''' Timestamp of the newest sample handed to the variables, kept in Settings. Files dated before
    ''' its day are skipped, and samples older than it are dropped.
    ''' </summary>
    Protected LastData As DateTime = DateTime.MinValue
    Protected LastSD As DateTime = DateTime.MinValue
    Protected LastRTC As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Last line held back from a last-records download that failed. It is put in front of the next
    ''' last-records text, so a line cut short can be completed.
    ''' </summary>
    Protected BrokenFile As String = ""
    ''' <summary>
    ''' Percent of the card in use above which ReadData trims the oldest day. The file count below
    ''' works the same way, and both are stored by SaveMemParams and can be changed through
    ''' SetLogVar.
    ''' </summary>
    Protected SDMemThreshold As Double = 25
    Protected SDNumFilesThreshold As Integer = 100
    ''' <summary>
    ''' Counts passes where data ran out while the unit's clock was fine. A count of 2 turns into a
    ''' reboot request and resets the counter.
    ''' </summary>
    Protected NoDataTimes As Integer = 0

#Region "Configuration"


    ''' <summary>
    ''' Two read tasks count as linked only when both are no-event reads or polls and they either
    ''' target the same variable or both target datalogger variables. For example, DL_CHANNEL3 with
    ''' DATALOGGER_7 gives True. VAR_SETUP_PARAMS is queued as DEV_READ, so it is never linked.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As Task, ByVal task2 As Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.DEV_READNOEVENTS, TASK_ACTION.DEV_POLLNOEVENTS
                Select Case task2.Command.Action
                    Case TASK_ACTION.DEV_READNOEVENTS, TASK_ACTION.DEV_POLLNOEVENTS
                        Dim ID1 As VARS_SM1TCP = CType(task1.Command.Var.Address.EnumID, VARS_SM1TCP)
                        Dim ID2 As VARS_SM1TCP = CType(task2.Command.Var.Address.EnumID, VARS_SM1TCP)
                        If ID1 = ID2 Then
                            Return True
                        ElseIf (ID1 >= VARS_SM1TCP.VAR_DL_CHANNEL1 And ID1 <= VARS_SM1TCP.VAR_DL_CHANNEL10 Or ID1 >= VARS_SM1TCP.VAR_DATALOGGER_1 And ID1 <= VARS_SM1TCP.VAR_DATALOGGER_50) AndAlso (ID2 >= VARS_SM1TCP.VAR_DL_CHANNEL1 And ID2 <= VARS_SM1TCP.VAR_DL_CHANNEL10 Or ID2 >= VARS_SM1TCP.VAR_DATALOGGER_1 And ID2 <= VARS_SM1TCP.VAR_DATALOGGER_50) Then
                            Return True
                        Else
                            Return False
                        End If
                    Case Else
                        Return False
                End Select
            Case Else
                Return False
        End Select
    End Function

#End Region

#Region "Polling"

    ''' <summary>
    ''' Interroga una variabile. Redirige l'interrogazione sulla rete
    ''' </summary>
    ''' <param name="theVar">Variabile per la quale effettuare l'interrogazione.</param>
    ''' <param name="args">Eventuali parametri aggiuntivi forniti da chi chiama.</param>
    ''' <returns>Serie di eventi legati all'asincronicitÓ dell'interrogazione</returns>
    ''' <remarks>
    ''' </remarks>
    Protected Overrides Function ReadVar(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult

        ' Picks the task action from the variable. The setup variable gets DEV_READ, and all 60
        ' sample variables get DEV_READNOEVENTS; each is queued at MEDIUM priority, and the
        ' TaskAsyncResult comes from TaskAdd. Any other variable throws at once, before anything
        ' is queued.
        Select Case CType(theVar.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SETUP_PARAMS
                Dim TaskSM1TCP As New Tasks.TaskSM1TCP(TASK_ACTION.DEV_READ, _parent.Parent.Driver, Me, theVar, args)
                ReadVar = TaskAdd(TaskSM1TCP, TASK_PRIORITY.MEDIUM)
            Case VARS_SM1TCP.VAR_DL_CHANNEL1, VARS_SM1TCP.VAR_DL_CHANNEL2, VARS_SM1TCP.VAR_DL_CHANNEL3, VARS_SM1TCP.VAR_DL_CHANNEL4, VARS_SM1TCP.VAR_DL_CHANNEL5, VARS_SM1TCP.VAR_DL_CHANNEL6, VARS_SM1TCP.VAR_DL_CHANNEL7, VARS_SM1TCP.VAR_DL_CHANNEL8, VARS_SM1TCP.VAR_DL_CHANNEL9, VARS_SM1TCP.VAR_DL_CHANNEL10
                Dim TaskSM1TCP As New Tasks.TaskSM1TCP(TASK_ACTION.DEV_READNOEVENTS, _parent.Parent.Driver, Me, theVar, args)
                ReadVar = TaskAdd(TaskSM1TCP, TASK_PRIORITY.MEDIUM)
            ' The 50 datalogger IDs are used here as one consecutive enum range, as in CreateVars
            ' and in the channel routing of ReadData.
            Case VARS_SM1TCP.VAR_DATALOGGER_1 To VARS_SM1TCP.VAR_DATALOGGER_50
                Dim TaskSM1TCP As New Tasks.TaskSM1TCP(TASK_ACTION.DEV_READNOEVENTS, _parent.Parent.Driver, Me, theVar, args)
                ReadVar = TaskAdd(TaskSM1TCP, TASK_PRIORITY.MEDIUM)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "ReadVar undefined Var")
        End Select
    End Function
    ''' <summary>
    ''' Queues a DEV_WRITE task only for the four listed IDs; every other variable throws before
    ''' queueing.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal theVar As Var, ByVal args As ArrayList) As TaskAsyncResult
        Select Case CType(theVar.Address.EnumID, VARS_SM1TCP)
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER, VARS_SM1TCP.VAR_NUM_STANDARD_CHANNELS, VARS_SM1TCP.VAR_NUM_DIGITAL_CHANNELS, VARS_SM1TCP.VAR_NUM_DL_CHANNELS
                Dim TaskSM1TCP As New Tasks.TaskSM1TCP(TASK_ACTION.DEV_WRITE, _parent.Parent.Driver, Me, theVar, args)
                WriteVar = TaskAdd(TaskSM1TCP, TASK_PRIORITY.MEDIUM)
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "WriteVar - invalid variable")
        End Select
    End Function
#End Region

#Region "Drop & Forget"
    ''' <summary>
    ''' Value changes are ignored, so nothing is sent to the unit when a variable changes locally.
    ''' </summary>
    Protected Overrides Sub VarIsChanged(ByVal theVar As Var, ByVal reason As VAR_CHANGED_REASON)
        'nothing in this case        
        Exit Sub
    End Sub
#End Region

#Region "Real Communication with Device"

    ''' <summary>
    ''' Runs one dequeued task on the task thread. Setup reads go to ReadChannels, and datalogger
    ''' reads go to ReadData, after a one-time step that can wipe the card. Every other action or
    ''' variable ends in a CALRAVELException.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As TaskCommand = args.Command
        Dim varid As VARS_SM1TCP
        Select Case CType(cmd.Action, TASK_ACTION)
            Case TASK_ACTION.DEV_POLL, TASK_ACTION.DEV_READ
                varid = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                Select Case varid
                    Case VARS_SM1TCP.VAR_SETUP_PARAMS
                        ReadChannels(cmd)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "undefined Var")
                End Select
            Case TASK_ACTION.DEV_POLLNOEVENTS, TASK_ACTION.DEV_READNOEVENTS
                varid = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                Select Case varid
                    Case VARS_SM1TCP.VAR_DATALOGGER_1 To VARS_SM1TCP.VAR_DATALOGGER_50
                        ' The first datalogger task claims polling for its variable. If
                        ' DeleteDataAtStart is set, it wipes the card once before the first read.
                        ' The flag is cleared before DeleteData runs, so a failing delete is not
                        ' tried again.
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                            If Me.DeleteDataAtStart Then
                                Me.DeleteDataAtStart = False
                                DeleteData(cmd)
                            End If
                        Else
                            ' For example, if DL_CHANNEL1 came first, a later DATALOGGER_5 task
                            ' returns here without touching the unit. DATALOGGER_5 still receives
                            ' its samples through the DL_CHANNEL1 task's ReadData.
                            If VarIDDL <> cmd.Var.Address.EnumID Then
                                Exit Sub
                            End If
                        End If
                        ReadData(cmd)
                    ' Same handling as the datalogger range. Both branches share _FirstTime and
                    ' VarIDDL, so whichever range reaches here first owns polling.
                    Case VARS_SM1TCP.VAR_DL_CHANNEL1 To VARS_SM1TCP.VAR_DL_CHANNEL10
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                            If Me.DeleteDataAtStart Then
                                Me.DeleteDataAtStart = False
                                DeleteData(cmd)
                            End If
                        Else
                            If VarIDDL <> cmd.Var.Address.EnumID Then
                                Exit Sub
                            End If
                        End If
                        ReadData(cmd)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "undefined Var")
                End Select
            Case TASK_ACTION.DEV_WRITE
                varid = CType(cmd.Var.Address.EnumID, VARS_SM1TCP)
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "Net Request undefined Var")
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_GENERIC_ERROR, "undefined Action")
        End Select
    End Sub

    'cerca di risolvere l'hostname usando DNS o cercando di riconvertire l'IP passato
    Protected Function GetIP(ByVal address As String) As IPAddress
        ' The address is "host:port" and only the host part is resolved. Nothing is returned when
        ' DNS gives an empty list, and callers turn that into CALRAVEL_NOHOST.
        Dim temp() As String = address.Split(":".ToCharArray)
        ' A literal IP is used as is, without DNS. Otherwise the first AddressList entry is taken,
        ' whatever its address family. Callers read temp(1) as the port, so Address must contain
        ' ":" followed by a number.
        Dim ip As IPAddress = Nothing
        If Not IPAddress.TryParse(temp(0), ip) Then
            Try
                Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry(temp(0))
                If ipHostInfo.AddressList.Length > 0 Then
                    ip = ipHostInfo.AddressList(0)
                End If
            Catch ex As Exception
                ' Any DNS failure is reported as CALRAVEL_NOHOST with the resolver's message.
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_NOHOST, ex.Message) 'non risvolto
            End Try
        End If
        Return ip
    End Function

    ''' <summary>
    ''' Downloads the channel definition file in its own connect/download/disconnect sequence,
    ''' decodes it, and publishes the channel array as the VAR_SETUP_PARAMS value. Any failure
    ''' throws the wrapper's MyEx, and the value is left unchanged.
    ''' </summary>
    Protected Sub ReadChannels(ByVal cmd As TaskCommand)
        Dim filedat As String = ""
        If DebugFromFile Then
            filedat = My.Computer.FileSystem.ReadAllText("D:\Projects\D9019\Smart1Sensors.ini")
        Else
            Dim netCfg As NetConfig = cmd.Var.Address.NetConfig
            Dim timeouts As ProtocolConfigTimeouts = cmd.ProtocolConfig.Timeouts
            Dim temp() As String = netCfg.Port.Address.Split(":".ToCharArray)
            Dim ip As IPAddress = GetIP(netCfg.Port.Address)

            If ip Is Nothing Then
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_NOHOST, String.Format("HostName {0} cannot be resolved", temp(0)))
            End If

            Dim SM1TCP As New RalravikTCPD9019
            SM1TCP.Address = ip
            ' CInt fails here when the part after ":" is missing or not numeric.
            SM1TCP.Port = CInt(temp(1))
            SM1TCP.Log = MyBase.Log
            ' Log file is the assembly folder plus the parent address with "à" turned into "_" and
            ' ":" into "-". For example, an address host:1001 gives host-1001.txt.
            SM1TCP.FileLog = GlobalFunctions.GetAssemblyDirectory() & "\" & MyBase.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"
            ' Connect and DownloadFile report failure through their return value and leave the
            ' error in MyEx, which is rethrown as is.
            If Not SM1TCP.Connect Then
                Throw SM1TCP.MyEx
            End If
            If Not SM1TCP.DownloadFile("FileChSMART1.dat", filedat) Then
                Throw SM1TCP.MyEx
            End If
            SM1TCP.Disconnect()
        End If

        ' Code page 28591 turns the channel file's text back into its bytes unchanged, those above
        ' 127 (sampling times, addresses) included.
        Dim ch() As D9019Channel = RalravikTCPD9019.DecodeChannles(System.Text.Encoding.GetEncoding(28591).GetBytes(filedat))

        ' Channels is replaced only after decoding succeeds, so a decoding error keeps the
        ' previous array.
        Channels = ch
        Me.SetVarValueByNetRequestEx(cmd.Var, Channels)
    End Sub

    ''' <summary>
    ''' Prefixes the text with a "dd/MM/yy HH:mm:ss:" stamp and a space, adds a line break, and
    ''' leaves file size handling to the base LogWithSizeControl.
    ''' </summary>
    Protected Sub LogWithTimeStamp(ByVal filename As String, ByVal t As String)
        Dim s As String = Now.ToString("dd/MM/yy HH:mm:ss:") & " " & t
        s &= vbNewLine
        MyBase.LogWithSizeControl(filename, s)
    End Sub

    ''' <summary>
    ''' Deletes all the data in sdcard
    ''' </summary>
    ''' <param name="cmd"></param>
    ''' <remarks></remarks>
    Protected Sub DeleteData(ByVal cmd As TaskCommand)

        ' Takes a fresh file list from the card, stores it in FileList, then deletes file by file,
        ' stopping at the first failure. Any error is logged and rethrown, and the Finally block
        ' disconnects on every exit, including a failed Connect.
        Dim netCfg As NetConfig = cmd.Var.Address.NetConfig
        Dim timeouts As ProtocolConfigTimeouts = cmd.ProtocolConfig.Timeouts
        Dim temp() As String = netCfg.Port.Address.Split(":".ToCharArray)
        Dim ip As IPAddress = GetIP(netCfg.Port.Address)

        If ip Is Nothing Then
            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_NOHOST, String.Format("HostName {0} cannot be resolved", temp(0)))
        End If

        Dim FileLog As String = GlobalFunctions.GetAssemblyDirectory() & "\" & MyBase.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"

        Dim SM1TCP As New RalravikTCPD9019

        Try
            SM1TCP.Log = MyBase.Log
            ' The wrapper gets a log file only when logging is on.
            If MyBase.Log Then
                SM1TCP.FileLog = FileLog
            End If
            SM1TCP.Address = ip
            SM1TCP.Port = CInt(temp(1))
            ' Both the connect and the response timeouts take the task's read timeout.
            SM1TCP.TimeoutConn = timeouts.ReadTimeoutMsecs
            SM1TCP.TimeoutRisp = timeouts.ReadTimeoutMsecs

            If MyBase.Log Then LogWithTimeStamp(FileLog, "Connecting to device")
            If Not SM1TCP.Connect Then
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Connecting error " & SM1TCP.MyEx.Message)
                Throw SM1TCP.MyEx
            End If
            If MyBase.Log Then LogWithTimeStamp(FileLog, "Connected successfully")

            If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading FileList")
            Dim FileList As New SortedList(Of String, FileDati)
            If Not SM1TCP.ListFileDati(FileList) Then
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading FileList error " & SM1TCP.MyEx.Message)
                Throw SM1TCP.MyEx
            End If
            ' The local list shadows the field of the same name, hence Me. ReadData keeps using
            ' this list until its next SD step.
            Me.FileList = FileList
            If MyBase.Log Then
                Dim ss As String = "FileList Read Successfully:"
                For Each f As FileDati In Me.FileList.Values
                    ss &= vbNewLine & f.Nome
                Next
                LogWithTimeStamp(FileLog, ss)
            End If

            If MyBase.Log Then LogWithTimeStamp(FileLog, "Deleting All Files")
            For Each f As FileDati In Me.FileList.Values
                ' Passing the file's date as both bounds asks for a one-day delete range.
                If Not SM1TCP.DeleteFiles(f.Data, f.Data) Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Deleting File error " & f.Nome & " " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                End If
                ' Blocks the task thread 100 ms per file; for example, 100 files add about 10
                ' seconds on top of network time.
                Thread.Sleep(100)
            Next
        Catch ex As Exception
            If MyBase.Log Then LogWithTimeStamp(FileLog, "DeleteData error " & ex.Message)
            Throw ex
        Finally
            If MyBase.Log Then LogWithTimeStamp(FileLog, "Disconnect")
            SM1TCP.Disconnect()
        End Try

    End Sub

    ''' <summary>
    ''' One polling pass: check the unit's clock hourly and the card daily, walk the files from
    ''' LastData's day onward, and push decoded samples to the variables. It then advances LastData,
    ''' rewrites the clock if needed, trims the card and may reboot the unit. Errors are logged and
    ''' rethrown, and the Finally block disconnects on every exit.
    ''' </summary>
    Protected Sub ReadData(ByVal cmd As TaskCommand)
        Dim netCfg As NetConfig = cmd.Var.Address.NetConfig
        Dim timeouts As ProtocolConfigTimeouts = cmd.ProtocolConfig.Timeouts
        Dim temp() As String = netCfg.Port.Address.Split(":".ToCharArray)
        Dim ip As IPAddress = GetIP(netCfg.Port.Address)

        If ip Is Nothing Then
            Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_NOHOST, String.Format("HostName {0} cannot be resolved", temp(0)))
        End If

        Dim FileLog As String = GlobalFunctions.GetAssemblyDirectory() & "\" & MyBase.Parent.Parent.Address.Replace("à", "_").Replace(":", "-") & ".txt"

        Dim SM1TCP As New RalravikTCPD9019

        ' Newest accepted sample time in this pass; it stays MinValue when nothing is accepted.
        Dim dataMax As DateTime = DateTime.MinValue
        ' Receives the unit's clock from ReadRTC.
        Dim TLettore As DateTime = Now
        ' Set when the unit's clock differs from the PC by more than 5 minutes or cannot be read.
        ' After the file loop it causes WriteRTC.
        Dim RTC As Boolean = False
        Dim BrokenError As Boolean
        Dim NoDataError As Boolean = False

        ' doSD is handed to DownloadLastRecords. doSD2 turns True after the first successful
        ' last-records download and stays True for the rest of the pass.
        Dim doSD As Boolean
        Dim doRTC As Boolean = False
        Dim doSD2 As Boolean = False

        Try
            SM1TCP.Log = MyBase.Log
            If MyBase.Log Then
                SM1TCP.FileLog = FileLog
            End If
            SM1TCP.Address = ip
            SM1TCP.Port = CInt(temp(1))
            SM1TCP.TimeoutConn = timeouts.ReadTimeoutMsecs
            SM1TCP.TimeoutRisp = timeouts.ReadTimeoutMsecs

            If MyBase.Log Then LogWithTimeStamp(FileLog, "Connecting to device")
            If Not SM1TCP.Connect Then
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Connecting error " & SM1TCP.MyEx.Message)
                Throw SM1TCP.MyEx
            End If
            If MyBase.Log Then LogWithTimeStamp(FileLog, "Connected successfully")

            ' Only the hour field is compared. For example, LastRTC 10:59 and now 11:00 runs the
            ' check, while LastRTC yesterday 10:15 and now today 10:40 does not.
            If FirstTime OrElse LastRTC.Hour <> Now.Hour Then
                'reading RTC
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading RTC")

                Dim DeviceError As Boolean = False
                ' For example, unit 10:00 and PC 10:06 gives 6 minutes, above 5, so RTC is set.
                If SM1TCP.ReadRTC(TLettore, DeviceError) Then
                    If Math.Abs((TLettore - Now).TotalMinutes) > 5 Then
                        RTC = True
                    End If
                Else
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading RTC error " & SM1TCP.MyEx.Message)
                    ' Errors flagged by DeviceError abort the pass. Any other read failure only
                    ' marks the clock for rewriting.
                    If DeviceError Then Throw SM1TCP.MyEx 'l'errore e' del device lo segnalo
                    RTC = True
                End If
                ' Stamped and saved even when the read failed, so the next check waits for the
                ' hour to change.
                LastRTC = Now
                SaveLastRTC()
            End If

            ' Runs on the first pass or when the day of month differs from LastSD.
            If FirstTime OrElse LastSD.Day <> Now.Day Then
                'reading sdsize
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading SD Size")
                ' The two results land in SDSizeKB and SDAvailSizeKB, which the fill test reads
                ' later.
                If Not SM1TCP.SDSize(SDSizeKB, SDAvailSizeKB) Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "SD Size error " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                Else
                    If MyBase.Log Then LogWithTimeStamp(FileLog, String.Format("SD Size Read Successfully: SDSizeKB={0} SDAvailSizeKB={1}", SDSizeKB.ToString, SDAvailSizeKB.ToString))
                End If

                'reading filelist
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading FileList")
                Dim FileList As New SortedList(Of String, FileDati)
                If Not SM1TCP.ListFileDati(FileList) Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading FileList error " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                Else
                    Me.FileList = FileList
                    If MyBase.Log Then
                        Dim ss As String = "FileList Read Successfully:"
                        For Each f As FileDati In Me.FileList.Values
                            ss &= vbNewLine & f.Nome
                        Next
                        LogWithTimeStamp(FileLog, ss)
                    End If
                End If
                ' LastSD moves forward only when the card already holds a file dated today. Until
                ' the unit creates that file, this step repeats on every pass.
                Dim newday As Boolean = False
                For Each f As FileDati In Me.FileList.Values
                    If f.Data.Date = Now.Date Then
                        newday = True
                        Exit For
                    End If
                Next
                If newday Then
                    LastSD = Now
                    SaveLastSD()
                End If
                ' Reached only when the SD step finishes; an exception above leaves FirstTime
                ' True.
                FirstTime = False
            End If

            BrokenError = False
            doSD = False
            ' Set after a previous-day file is read through last records. The next file in the
            ' same pass, if it is today's, then gets doSD True.
            Dim prevDayRead As Boolean = False
            ' Files come in list order, and any file dated before LastData's day is skipped.
            For Each f As FileDati In Me.FileList.Values
                If LastData.Date <= f.Data.Date Then
                    Dim TheLastRecords As String = ""
                    ' tm names the CSV file and is also passed to Decode as the date the records
                    ' belong to.
                    Dim tm As String = f.Data.ToString("yyyyMMdd")
                    ' Whole-file branch: an older day's file while LastData is at least an hour
                    ' behind. For example, at 09:00 with LastData yesterday 18:00, yesterday's
                    ' file is downloaded whole. Today's file, or a LastData within the last hour,
                    ' goes to the last-records branch.
                    If f.Data.Date <> Now.Date AndAlso LastData <= Now.AddHours(-1) Then 'file diverso dalla data di oggi
                        '---------------------------------------------------------------------
                        'devo scaricare un intero file perchè la lettura è indietro di ore
                        '---------------------------------------------------------------------
                        If MyBase.Log Then LogWithTimeStamp(FileLog, "Dowloading File " & f.Nome)
                        If Not SM1TCP.DownloadFile(String.Format("Data\Data_{0}.csv", tm), TheLastRecords) Then
                            If MyBase.Log Then LogWithTimeStamp(FileLog, "Dowloading File error " & SM1TCP.MyEx.Message)
                            Throw SM1TCP.MyEx
                        Else
                            doSD = True
                        End If
                    Else
                        '---------------------------------------------------------------------
                        'devo scaricare solo gli ultimi record
                        '---------------------------------------------------------------------
                        If MyBase.Log Then LogWithTimeStamp(FileLog, "Dowloading LastRecords " & f.Nome)
                        ' Today's file following a previous-day file read in this same branch gets
                        ' doSD True, and prevDayRead is consumed.
                        If f.Data.Date = Now.Date AndAlso prevDayRead Then prevDayRead = False : doSD = True
                        If SM1TCP.DownloadLastRecords(doSD, TheLastRecords) Then
                            doSD2 = True
                            If f.Data.Date <> Now.Date Then 'file diverso dalla data di oggi
                                Try
                                    ' For a previous-day file, if the first two characters of the
                                    ' download read as a number below 23, tm becomes today so
                                    ' Decode stamps the records with today's date. Empty or
                                    ' non-numeric text throws, the empty Catch swallows it, and tm
                                    ' is left unchanged.
                                    If (CInt(TheLastRecords.Substring(0, 2)) < 23) Then
                                        tm = Now.Date.ToString("yyyyMMdd") 'forzo il nome file ad oggi in locale
                                    End If
                                Catch ex As Exception

                                End Try
                            End If
                        Else
                            If MyBase.Log Then LogWithTimeStamp(FileLog, "Dowloading LastRecords error " & SM1TCP.MyEx.Message)
                            ' Whatever text came back is still decoded below, but its last line is
                            ' held back in BrokenFile.
                            BrokenError = True
                        End If

                        'probabile file precedente rotto
                        '---------------------------------------------------------------------
                        '---------------------------------------------------------------------
                        If Not doSD AndAlso BrokenFile <> "" Then
                            TheLastRecords = BrokenFile & TheLastRecords
                            BrokenFile = ""
                        End If

                        ' Marks that an older day's file went through last records in this pass.
                        If f.Data.Date <> Now.Date Then
                            prevDayRead = True
                        End If
                    End If

                    Dim LastRecords() As String = Nothing
                    ' vbNewLine holds CR and LF, so Split breaks on either one, and
                    ' RemoveEmptyEntries drops the empty piece between them. For example, "a" CR
                    ' LF "b" CR LF gives "a" and "b".
                    Dim temp2 As String = vbNewLine
                    If TheLastRecords <> "" Then
                        LastRecords = TheLastRecords.Split(temp2.ToCharArray, StringSplitOptions.RemoveEmptyEntries)
                        ' After a failed download the last line moves to BrokenFile. If it was the
                        ' only line, LastRecords becomes Nothing and nothing is decoded.
                        If BrokenError AndAlso LastRecords IsNot Nothing AndAlso LastRecords.Length > 0 Then 'probabile file rotto
                            BrokenFile = LastRecords(LastRecords.Length - 1)
                            Dim lst As List(Of String) = LastRecords.ToList
                            lst.RemoveAt(lst.Count - 1)
                            LastRecords = lst.ToArray
                            If lst.Count = 0 Then LastRecords = Nothing
                        End If
                    End If
                    ' One DLBlock per CHAN_ID, started with the first sample's time and TScan;
                    ' later samples of that channel are queued in line order.
                    Dim lastdl As New Dictionary(Of Integer, DLBlock)
                    If LastRecords IsNot Nothing Then
                        For i As Integer = 0 To LastRecords.Length - 1
                            Try
                                Dim g As D9019Data = D9019Data.Decode(LastRecords(i), tm)
                                ' Keeps samples from LastData inclusive up to 2 hours past the PC
                                ' clock. For example, with LastData 10:00 and now 10:30, 10:00 is
                                ' kept (again), 09:59 is dropped and 12:45 is dropped.
                                If g.MyDate >= LastData AndAlso g.MyDate < Now.AddHours(2) Then
                                    '#INFO#D9019Data CHAN_ID=20 DATA=1228 ORA=112500 TEMPO=0.35277777777778 MISURE=0.561rH
                                    Dim dl As DLBlock
                                    If lastdl.ContainsKey(g.CHAN_ID) Then
                                        dl = lastdl.Item(g.CHAN_ID)
                                    Else
                                        dl = New DLBlock(g.MyDate, g.TScan)
                                        lastdl.Add(g.CHAN_ID, dl)
                                    End If
                                    ' MISURE is parsed with the invariant culture, so the decimal
                                    ' separator must be "."; a parse failure lands in the Catch
                                    ' below.
                                    dl.Enqueue(New DLEntry(g.MyDate, Double.Parse(g.MISURE, Globalization.CultureInfo.InvariantCulture)))
                                    If MyBase.Log Then LogWithTimeStamp(FileLog, String.Format("Dato: CHAN_ID={0} TimeStamp={1} Value={2}", g.CHAN_ID, g.MyDate.ToString("dd/MM/yy HH:mm:ss"), g.MISURE))
                                    If g.MyDate > dataMax Then
                                        dataMax = g.MyDate
                                    End If
                                End If
                            Catch ex As Exception
                                ' A line that fails to decode or parse is logged and skipped; the
                                ' other lines still go through.
                                If MyBase.Log Then LogWithTimeStamp(FileLog, "D9019Data.Decode failed " & ex.Message)
                            End Try
                        Next
                    End If
                    ' Routing covers CHAN_ID 1 to 60. IDs 1..10 go to DL_CHANNEL1 + id - 1, and
                    ' higher IDs go to DATALOGGER_1 + id - 11; for example, CHAN_ID 3 goes to
                    ' DL_CHANNEL3 and CHAN_ID 20 to DATALOGGER_10. Keys(i) and Values(i) walk the
                    ' dictionary in the same order, so each block reaches its own channel.
                    If lastdl.Count > 0 Then
                        For i As Integer = 0 To lastdl.Count - 1
                            Dim vdl As Var
                            If lastdl.Keys(i) <= 10 Then
                                vdl = _vars.ItemFromID(CInt(VARS_SM1TCP.VAR_DL_CHANNEL1) + lastdl.Keys(i) - 1)
                            Else
                                vdl = _vars.ItemFromID(CInt(VARS_SM1TCP.VAR_DATALOGGER_1) + lastdl.Keys(i) - 10 - 1)
                            End If
                            ' The block is queued first and the value then forced, so listeners
                            ' get an update even when the value is unchanged.
                            CType(vdl, iVarToDriver).EnqueueDataLoggerBlock(lastdl.Values(i))
                            Me.SetVarValueByNetRequestExByForce(vdl, vdl.Value)
                        Next
                    Else 'se non sto leggendo nulla non ci dovrebbero essere dati sui dataloggers
                        ' When a file yields no samples, every monitored variable is forced to 0;
                        ' this runs once for each such file in the pass.
                        For Each s As Var In Me.Vars
                            If s.VarMon = VAR_MON.VAR_MON Then
                                Me.SetVarValueByNetRequestExByForce(s, 0)
                            End If
                        Next
                    End If
                    If doSD2 Then
                        ' Nothing usable came from this file, so the clock is read again. A clock
                        ' that is off or unreadable schedules a rewrite and skips the stall count.
                        ' Otherwise NoDataTimes grows, unless the clock was checked today and this
                        ' file belongs to an earlier day.
                        If TheLastRecords = "" OrElse LastRecords Is Nothing Then 'file finiti
                            Dim DeviceError As Boolean = False
                            If SM1TCP.ReadRTC(TLettore, DeviceError) Then 'questo mi riaccende il watchdog on line
                                If Math.Abs((TLettore - Now).TotalMinutes) > 5 Then
                                    RTC = True
                                End If
                            Else
                                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reading RTC error " & SM1TCP.MyEx.Message)
                                If DeviceError Then Throw SM1TCP.MyEx 'l'errore e' del device lo segnalo
                                RTC = True 'non riesco a scaricare l'RTC
                            End If
                            If RTC Then
                                doRTC = True
                            Else
                                If LastRTC.Date = Now.Date AndAlso f.Data.Date < Now.Date Then
                                    'mi segno file finito oggi ma altri indietro
                                Else
                                    NoDataTimes += 1
                                End If
                            End If
                        Else
                            ' Any data in this file resets the stall count.
                            NoDataTimes = 0
                        End If
                        ' For example, two consecutive passes that find nothing new on today's
                        ' file set NoDataError, and the unit is rebooted at the end of the second
                        ' pass.
                        If NoDataTimes > 1 Then
                            NoDataError = True
                            NoDataTimes = 0
                        End If
                    End If
                End If
            Next

            ' LastData only moves forward and is saved at once. Samples decoded before a broken
            ' download are therefore counted before the error is thrown just below.
            If dataMax > DateTime.MinValue And dataMax > LastData Then
                LastData = dataMax
                SaveLastData()
            End If
            ' Throwing here skips the clock write, card trim and reboot for this pass.
            If BrokenError Then
                Throw SM1TCP.MyEx
            End If

            ' Set by any clock check in this pass that found the clock off or unreadable.
            If RTC Then
                'writing RTC
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Writing RTC")
                If Not SM1TCP.WriteRTC() Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Writing RTC error " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                End If
            End If

            ' Used percent is (total - free) * 100 / total. For example, 1000000 KB total with
            ' 700000 free gives 30, above the default 25, so the card is trimmed. With a total of
            ' 0 the ratio is NaN and only the file-count test can trigger.
            If (CDbl(SDSizeKB - SDAvailSizeKB) * 100) / SDSizeKB > SDMemThreshold OrElse Me.FileList.Count > SDNumFilesThreshold Then
                ' Deletes the first listed file's day through the next day. For example, a file
                ' dated the 3rd gives the range 3rd..4th, and up to two entries are then dropped
                ' from the list to match.
                Dim fd As FileDati = Me.FileList.Values(0)
                Dim dt1 As DateTime = fd.Data
                Dim dt2 As DateTime = fd.Data.AddDays(1)
                'deleting half sdcard
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Deleting Files " & dt1.ToString("dd/MM/yy") & " " & dt2.ToString("dd/MM/yy"))
                If Not SM1TCP.DeleteFiles(dt1, dt2) Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Deleting Files error " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                End If
                ' Free space is set equal to total, so the percent test reads 0 until the next SD
                ' step; the file-count test can still trigger on the next pass.
                Me.SDAvailSizeKB = Me.SDSizeKB
                If Me.FileList.Count > 1 Then Me.FileList.RemoveAt(1)
                Me.FileList.RemoveAt(0)
            End If

            ' Set by the stall counter in the file loop; a failed reboot request is rethrown like
            ' any other unit error.
            If NoDataError Then
                'reboot del device
                If MyBase.Log Then LogWithTimeStamp(FileLog, "Reboot Device")
                If Not SM1TCP.Reboot Then
                    If MyBase.Log Then LogWithTimeStamp(FileLog, "Reboot Device error " & SM1TCP.MyEx.Message)
                    Throw SM1TCP.MyEx
                End If
            End If

        Catch ex As Exception
            If MyBase.Log Then LogWithTimeStamp(FileLog, "ReadData error " & ex.Message)
            Throw ex
        Finally
            If MyBase.Log Then LogWithTimeStamp(FileLog, "Disconnect")
            ' Runs on every exit, including a failed Connect or an exception from the file loop.
            SM1TCP.Disconnect()
        End Try
    End Sub

#End Region

#Region "Main"

    ''' <summary>
    ''' No client listener is created for this model.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
        Return Nothing
    End Function

    ''' <summary>
    ''' Ritorna una nuova istanza della finestra if
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
        Get
            'caricamento window
            Dim res As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.TCP.UI.WrapperLib.dll", "fSM1TCPD9019")
            'init della finestra
            res.Init("", Me, Me)
            ' The window comes by name from a separate UI assembly and is initialised with this
            ' device in both roles. Each Get builds a new instance.
            Return res
        End Get
    End Property

    ''' <summary>
    ''' Ritorna un valore di proprietà log specifica del device
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        ' Unknown names return Nothing. Timeout and Retry come from VAR_DL_CHANNEL1, whose
        ' protocol config was copied from the same short-operation defaults as every other sample
        ' variable.
        Select Case Name
            Case "DeviceModel"
                Return "SM1TCPD9019"
            Case "AddressDriver"
                Dim tmp() As String = MyBase.Parent.Parent.Address.Split("à".ToCharArray)
                ' Returns the text after the last "à" in the parent address, or the whole address
                ' when there is no "à".
                Return tmp(tmp.Count - 1)
            Case "Timeout"
                Return MyBase.Vars.ItemFromID("VAR_DL_CHANNEL1").ProtocolConfig.Timeouts.ReadTimeoutMsecs
            Case "Retry"
                Return MyBase.Vars.ItemFromID("VAR_DL_CHANNEL1").ProtocolConfig.Timeouts.Retry
            Case "SDMemThreshold"
                Return Me.SDMemThreshold
            Case "SDNumFilesThreshold"
                Return Me.SDNumFilesThreshold
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Setta un valore di proprietà log specifica del device
    ''' </summary>
    ''' <param name="Name"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        ' Each accepted change saves both thresholds. Unknown names are ignored, and CDbl or CInt
        ' throw on values that are not numeric.
        Select Case Name
            Case "SDMemThreshold"
                Me.SDMemThreshold = CDbl(Value)
                SaveMemParams()
            Case "SDNumFilesThreshold"
                Me.SDNumFilesThreshold = CInt(Value)
                SaveMemParams()
        End Select
    End Sub

    ''' <summary>
    ''' Ritorna un valore di proprietà var specifica del device
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <param name="PropName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        ' Only VAR_SETUP_PARAMS answers; its Value comes back as bytes from BinSerializeEx because
        ' it holds the channel array. Any exception, including an unknown VarName, returns
        ' Nothing.
        Try
            Dim theVar As Var = MyBase.Vars.ItemFromID(VarName)
            Dim varid As VARS_SM1TCP = CType(theVar.Address.EnumID, VARS_SM1TCP)
            Select Case varid
                Case VARS_SM1TCP.VAR_SETUP_PARAMS
                    Select Case PropName
                        Case "VarMon"
                            Return CType(theVar.VarMon, Short)
                        Case "Value"
                            If varid = VARS_SM1TCP.VAR_SETUP_PARAMS Then
                                Return BinSerializeEx.ObjectToBytes(theVar.Value)
                            Else
                                Return theVar.Value
                            End If
                        Case "PolledValueAcquired"
                            Return theVar.PolledValueAcquired
                        Case "Interval"
                            Return theVar.Interval
                        Case "ValueIsValid"
                            Return theVar.ValueIsValid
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

    ''' <summary>
    ''' Setta un valore di proprietà var specifica del device
    ''' </summary>
    ''' <param name="VarName"></param>
    ''' <param name="PropName"></param>
    ''' <param name="Value"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        'D9019 non ha modifiche ai setup
    End Sub

    ''' <summary>
    ''' Only VAR_SETUP_PARAMS can be read on demand; the read goes through the variable and ends up
    ''' in ReadVar. Other variables return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult
        Dim theVar As Var = MyBase.Vars.ItemFromID(VarName)
        Dim varid As VARS_SM1TCP = CType(theVar.Address.EnumID, VARS_SM1TCP)
        Select Case varid
            Case VARS_SM1TCP.VAR_SETUP_PARAMS
                Return theVar.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Only VAR_SERIAL_NUMBER is written, with Value wrapped as the single element of the task
    ''' arguments.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim theVar As Var = MyBase.Vars.ItemFromID(VarName)
        Dim varid As VARS_SM1TCP = CType(theVar.Address.EnumID, VARS_SM1TCP)
        Select Case varid
            Case VARS_SM1TCP.VAR_SERIAL_NUMBER
                Dim args As New ArrayList : args.Add(Value)
                Return theVar.Write(args)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Switches DTR and RTS on. Outside simulation it creates 10 channel variables and 50
    ''' datalogger variables with datalogger support and read/write behaviour, then the read-only
    ''' object VAR_SETUP_PARAMS. In simulation only two SimVarAnalog variables are added. Every
    ''' variable takes its protocol config from the driver's short-operation default.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim cfg As VarConfig = Nothing
        Dim drv As Driver = MyBase.Parent.Parent.Driver
        Dim PCShort As ProtocolConfig = drv.DefaultShortOperation
        Dim PCLong As ProtocolConfig = drv.DefaultLongOperation

        'for D9019 I need to set EnableDTR = 1; EnableRTS = 1;
        Dim netCfg As NetConfig = TheVarAddress.NetConfig
        With netCfg.Port
            .DTREnabled = True
            .RTSEnabled = True
        End With
        ' The edited config is written back into TheVarAddress before any variable is created from
        ' it.
        TheVarAddress.NetConfig = netCfg

        If TheVarAddress.NetConfig.Simulating = False Then
            'configuring Datalogger channels
            Dim vdl As Var
            ' Turned on for the 60 sample variables and turned off again before the setup variable
            ' is added.
            cfg.DataloggerSupported = True
            TheVarAddress.VarConfig = cfg

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL1
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL2
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL3.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL3
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL4.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL4
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL5.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL5
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL6.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL6
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL7.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL7
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL8.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL8
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL9.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL9
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            TheVarAddress.ID = VARS_SM1TCP.VAR_DL_CHANNEL10.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_DL_CHANNEL10
            vdl = _vars.Add(Me, TheVarAddress)
            vdl.ProtocolConfig.GetValuesFrom(PCShort)
            CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)

            ' IDs VAR_DATALOGGER_1 + 0..49, each named by its enum text.
            For i As Integer = 0 To 49
                TheVarAddress.ID = CType(VARS_SM1TCP.VAR_DATALOGGER_1 + i, VARS_SM1TCP).ToString
                TheVarAddress.EnumID = CType(VARS_SM1TCP.VAR_DATALOGGER_1 + i, VARS_SM1TCP)
                vdl = _vars.Add(Me, TheVarAddress)
                vdl.ProtocolConfig.GetValuesFrom(PCShort)
                CType(vdl, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VAR_ALLOW_READ_WRITE)
            Next

            cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = cfg

            TheVarAddress.ID = VARS_SM1TCP.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SETUP_PARAMS
            Dim varread As Var = _vars.Add(Me, TheVarAddress)
            varread.ProtocolConfig.GetValuesFrom(PCShort)
            ' The channel list is an object: its window reads it serialized.
            CType(varread, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_READ Or VAR_VALUE_BEHAVIOUR.VVB_OBJECT)
        Else
            cfg.DataloggerSupported = False
            TheVarAddress.VarConfig = cfg

            'adding reading vars used during simulation
            TheVarAddress.ID = VARS_SM1TCP.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_SERIAL_NUMBER
            Dim vsim As New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            vsim.ProtocolConfig.GetValuesFrom(PCShort)
            _vars.Add(vsim)

            'adding reading vars used during simulation
            TheVarAddress.ID = VARS_SM1TCP.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1TCP.VAR_FIRMWARE_VERSION
            vsim = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, TheVarAddress)
            vsim.ProtocolConfig.GetValuesFrom(PCShort)
            _vars.Add(vsim)

        End If
    End Sub

    ''' <summary>
    ''' Inizializzazione dell'istanza
    ''' </summary>
    ''' <param name="TheParent"></param>
    ''' <param name="TheVarAddress">parametri specifici del device per effettuare la comunicazione</param><remarks></remarks>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        ' Type, model and origin are set before InitBase runs.
        _deviceType = DEVICE_TYPE.DT_DATALOGGER
        _deviceModel = DEVICE_MODEL_SM1TCP.DM_D9019.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1TCP.DM_D9019
        _deviceOrigin = DEVICE_ORIGIN_SM1TCP.DO_FIELD.ToString
        MyBase.InitBase(TheParent, TheVarAddress)

        ' The display name ends with the address's full friendly form.
        Name = "Smart1 TCP D9019 Datalogger " & TheVarAddress.FullFriendlyAddress

        'loading location
        LoadLastData()
        ' LastRTC and LastSD are not loaded here and start at MinValue, but FirstTime forces both
        ' checks on the first ReadData pass anyway.
        LoadMemParams()
    End Sub

    ''' <summary>
    ''' Termina e libera l'intera struttura in maniera safe
    ''' - Attende il completamento del Thread associato al device
    ''' </summary>
    ''' <remarks>Blocking</remarks>
    Protected Overrides Sub Terminate()

    End Sub

    ''' <summary>
    ''' Reads the parent's Settings under this device's Address, with DateTime.MinValue as the
    ''' fallback argument. It does nothing when _parent is Nothing; the other Load/Save pairs below
    ''' follow the same pattern.
    ''' </summary>
    Protected Sub LoadLastSD()
        If _parent IsNot Nothing Then
            LastSD = DirectCast(_parent.Parent.Settings.GetVal(Address, "LastSD", DateTime.MinValue), DateTime)
        End If
    End Sub
    Private Sub SaveLastSD()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "LastSD", LastSD)
        End If
    End Sub

    Protected Sub LoadLastRTC()
        If _parent IsNot Nothing Then
            LastRTC = DirectCast(_parent.Parent.Settings.GetVal(Address, "LastRTC", DateTime.MinValue), DateTime)
        End If
    End Sub
    Private Sub SaveLastRTC()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "LastRTC", LastRTC)
        End If
    End Sub

    Protected Sub LoadLastData()
        If _parent IsNot Nothing Then
            LastData = DirectCast(_parent.Parent.Settings.GetVal(Address, "LastData", DateTime.MinValue), DateTime)
        End If
    End Sub
    ''' <summary>
    ''' Called by ReadData each time LastData moves forward.
    ''' </summary>
    Private Sub SaveLastData()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "LastData", LastData)
        End If
    End Sub

    Protected Sub LoadMemParams()
        If _parent IsNot Nothing Then
            ' The current thresholds are the fallbacks. DirectCast needs the stored values to be a
            ' boxed Double and a boxed Integer respectively.
            SDMemThreshold = DirectCast(_parent.Parent.Settings.GetVal(Address, "SDMemThreshold", SDMemThreshold), Double)
            SDNumFilesThreshold = DirectCast(_parent.Parent.Settings.GetVal(Address, "SDNumFilesThreshold", SDNumFilesThreshold), Integer)
        End If
    End Sub
    ''' <summary>
    ''' Called from SetLogVar, saving both thresholds whichever one changed.
    ''' </summary>
    Private Sub SaveMemParams()
        If _parent IsNot Nothing Then
            _parent.Parent.Settings.SetVal(Address, "SDMemThreshold", SDMemThreshold)
            _parent.Parent.Settings.SetVal(Address, "SDNumFilesThreshold", SDNumFilesThreshold)
        End If
    End Sub

#End Region

End Class

End Namespace
