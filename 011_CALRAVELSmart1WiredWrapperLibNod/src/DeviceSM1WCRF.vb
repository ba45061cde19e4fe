' Handles one device by turning each variable read or write into a TaskSM1W task through ReadVar
' or WriteVar. When the driver runs a task, NetRequest picks a helper by action and variable. The
' helper loads cmd.Args with a command code from ReadCommands or WriteCommands plus a payload,
' calls DriverRequest, and decodes cmd.RtnArgs(0) into the variable's value. Event logging takes
' its own path: ReadDataLogger reads the device's event counter, fetches flash pages of fixed-size
' samples, decodes them, and queues them as datalogger blocks on channel 1 (incremental, with
' per-field subvariables) or channel 2 (full dump). Incremental progress is kept in the
' "LastEvent" and "LastPage" settings keyed by the device address. The iDeviceService members
' reach the same variables by name and serialize structured values to bytes in both directions.
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Simulate.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports ZabutLegacy.Castiddana
Imports ZabutLegacy.Adranon

Public Class DeviceSM1WCRF
    Inherits DeviceSM1W

#Region "Class Fields"
    Dim _FirstDowload As Boolean = True
    ''' <summary>
    ''' _FirstTime and VarIDDL gate channel-1 downloads in NetRequest. The first channel-1
    ''' datalogger request only records its variable ID. Later requests read the logger only when
    ''' their variable matches that ID.
    ''' </summary>
    Dim _FirstTime As Boolean = True
    Dim VarIDDL As VARS_SM1W = VARS_SM1W.VAR_NONE
    Protected mFileName As String = ""
    Private Const WAITING_TIME As Integer = 20000
    ''' <summary>
    ''' Card slot index that ReadUsercard sends as two big-endian bytes. It is set through
    ''' SetLogVar("cardnumber") or by ScriviCodici, and it must be set before a VAR_VALUE read
    ''' because the read uses whatever value is present.
    ''' </summary>
    Protected _cardnumber As UInt16 = 0
    ''' <summary>
    ''' Flash log layout used by DecodeSamples and ReadDataLogger: each sample is 17 bytes and a
    ''' page holds 14 samples, so a full page decodes 14 * 17 = 238 bytes.
    ''' </summary>
    Protected Const SAMPLE_SIZE As Integer = 17
    Protected Const PAGE_SAMPLES As Integer = 14
    Protected Const RAM_PAGE As UInt16 = 128
    Protected Const MAX_SAMPLES As Integer = 112
    ''' <summary>
    ''' 112 \ 14 = 8 pages, numbered 0 to 7. After the event counter rolls over, ReadDataLogger
    ''' reads through page 7 before wrapping back to page 0.
    ''' </summary>
    Protected Const MAX_PAGES As Integer = MAX_SAMPLES \ PAGE_SAMPLES
#End Region

#Region "New, Init, Terminate"

    ''' <summary>
    ''' Reports whether two tasks count as linked, judged only by their actions and target
    ''' variables. Reads and polls never link with datalogger tasks, and datalogger tasks never link
    ''' with plain reads or writes.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As Task, ByVal task2 As Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.TA_READ, TASK_ACTION.TA_POLL

                Select Case task2.Command.Action
                    Case TASK_ACTION.TA_READ, TASK_ACTION.TA_POLL
                        ' Two reads or polls link only when they target the same variable, e.g.
                        ' two polls of VAR_SERIAL_NUMBER. A read of VAR_ADDRESS and a poll of
                        ' VAR_DL_TIME do not link.
                        Return CType(task1.Command.Var.Address.EnumID, VARS_SM1W) = _
                            CType(task2.Command.Var.Address.EnumID, VARS_SM1W)

                    Case TASK_ACTION.TA_DLREAD, TASK_ACTION.TA_DLWRITE
                        Return False

                End Select

            Case TASK_ACTION.TA_DLREAD, TASK_ACTION.TA_DLWRITE

                Select Case task2.Command.Action
                    Case TASK_ACTION.TA_READ, TASK_ACTION.TA_WRITE
                        Return False

                    Case TASK_ACTION.TA_DLREAD, TASK_ACTION.TA_DLWRITE
                        Dim var1 As VARS_SM1W = CType(task1.Command.Var.Address.EnumID, VARS_SM1W)
                        Dim var2 As VARS_SM1W = CType(task2.Command.Var.Address.EnumID, VARS_SM1W)
                        ' Datalogger tasks link when they target the same variable. They also link
                        ' when both are channel downloads in any mix of channel 1 and channel 2,
                        ' since both channels are served by ReadDataLogger from the same flash
                        ' log.
                        If var1 = var2 Then
                            Return True
                        Else
                            Select Case var1
                                Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                    Select Case var2
                                        Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                                            Return True
                                    End Select
                            End Select
                        End If

                End Select

        End Select

        ' Every pairing not matched above ends here as unlinked. This includes a read or poll
        ' paired with a write, and any write as the first task.
        Return False
    End Function

    ''' <summary>
    ''' Queues each accepted variable as a routine-priority task for NetRequest. Only the two
    ''' datalogger channels use TA_DLREAD, which sends them to the datalogger branch. Variables
    ''' outside the list throw ERR_INVALID_PARAMETERS, including write-only ones such as VAR_ADD or
    ''' VAR_DEL.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim task As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)

            Case VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBYTE _
                , VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_EEPROM_LASTADDR
                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ADDRESS

                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case VARS_SM1W.VAR_VALUE
                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2
                task = New TaskSM1W(TASK_ACTION.TA_DLREAD, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR
                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)
            Case VARS_SM1W.VAR_CODE_TABLE
                task = New TaskSM1W(TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "ReadVar undefined Var")
        End Select
    End Function

    ''' <summary>
    ''' Queues each listed variable as a routine-priority TA_WRITE task. The new value travels in
    ''' args, and NetRequest reads it back as Args(0). Any other variable throws
    ''' ERR_INVALID_PARAMETERS before anything is queued.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal var As Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim task As TaskSM1W
        Select Case CType(var.Address.EnumID, VARS_SM1W)

            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBYTE _
                , VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_OUT_PARAMS _
                , VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_ADD, VARS_SM1W.VAR_DEL
                task = New TaskSM1W(TASK_ACTION.TA_WRITE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.TP_ROUTINE)

            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "WriteVar - invalid variable")

        End Select
    End Function

    Protected Overrides Sub VarIsChanged(ByVal var As Var, ByVal reason As VAR_CHANGED_REASON)

    End Sub

    ''' <summary>
    ''' Runs each queued task on the driver side. Reads call a helper that fills a local through a
    ''' ByRef argument, then store it with SetVarValueByNetRequestEx. Writes send Args(0) to the
    ''' device, then store that same argument as the variable's value without reading it back.
    ''' Unknown actions or variables throw ERR_INVALID_PARAMETERS.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim cmd As TaskCommand = CType(args.Command, TaskCommand)

        Select Case cmd.Action
            Case TASK_ACTION.TA_READ, TASK_ACTION.TA_POLL
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        Dim retValue As String = String.Empty
                        ReadModel(cmd, retValue)
                        SetVarValueByNetRequestEx(cmd.Var, retValue)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim retValue As String = String.Empty
                        ReadFirmware(cmd, retValue)
                        SetVarValueByNetRequestEx(cmd.Var, retValue)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim retValue As String = String.Empty
                        ReadSerialNumber(cmd, retValue)
                        SetVarValueByNetRequestEx(cmd.Var, retValue)
                    Case VARS_SM1W.VAR_INPUTBYTE
                        Dim retValue As Byte() = Nothing
                        ReadMastercard(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBYTE, retValue)
                    Case VARS_SM1W.VAR_VALUE
                        Dim retValue As Byte() = Nothing
                        ReadUsercard(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_VALUE, retValue)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim retValue As Integer = 0
                        ReadAddr(cmd, retValue)
                        SetVarValueByNetRequestEx(cmd.Var, retValue)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim retValue As Date
                        ReadDLTime(cmd, retValue)
                        SetVarValueByNetRequestEx(cmd.Var, retValue)
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        ' Reuses the current value object when it is already a CRFProprities, so
                        ' ReadCRFProprieties overwrites its fields in place. A new object is made
                        ' only when the variable holds no value of that type yet.
                        Dim retValue As CRFProprities = TryCast(cmd.Var.Value, CRFProprities)
                        If retValue Is Nothing Then
                            retValue = New CRFProprities
                        End If
                        ReadCRFProprieties(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, retValue)
                    ' Either variable triggers a single ReadEvent, and both are then updated: the
                    ' structured CRFState and a 14-character hex string of the 7 card bytes. For
                    ' example, bytes 01 02 03 04 05 06 FF give "010203040506FF".
                    Case VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR
                        Dim retValue As CRFState = TryCast(cmd.Var.Value, CRFState)
                        If retValue Is Nothing Then
                            retValue = New CRFState
                        End If
                        ReadEvent(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_EEPROM_LASTADDR, retValue)
                        Dim card(6) As Byte
                        card = retValue.LEvent.cardnum
                        Dim str As String = ""
                        For index As Integer = 0 To 6
                            str = str & card(index).ToString("X2")
                        Next
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR, str)
                    Case VARS_SM1W.VAR_CODE_TABLE
                        Dim retValue As Byte() = Nothing
                        ReadCodeTable(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CODE_TABLE, retValue)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "undefined Var")
                End Select
            Case TASK_ACTION.TA_DLREAD, TASK_ACTION.TA_DLWRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_DL_CHANNEL1
                        ' The first channel-1 download only records the variable ID and reads
                        ' nothing from the device. From the second request on, the incremental
                        ' read runs whenever the request's variable matches the recorded ID.
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                        Else
                            If VarIDDL = cmd.Var.Address.EnumID Then
                                ReadDataLogger(cmd, False)
                            End If
                        End If
                    Case VARS_SM1W.VAR_DL_CHANNEL2
                        ' Channel 2 always performs a full dump from page 0. It ignores and leaves
                        ' untouched the stored LastEvent and LastPage progress.
                        ReadDataLogger(cmd, True)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "undefined Var")
                End Select
            Case TASK_ACTION.TA_WRITE
                Select Case CType(cmd.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' While simulating, the serial-number write is skipped entirely and the
                        ' variable keeps its current value.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            'per qualche motivo il numero di serie ritornato dopo la ritornata e` sbagliato
                            Dim sn As String = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0).ToString
                            WriteSerialNumber(cmd, sn)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, sn)
                        End If
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim Addr As Integer = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), Integer)
                        WriteAddr(cmd, Addr)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, Addr)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        ' Args(0) must already be a byte array. It goes to the device as the
                        ' payload without any length or content check.
                        Dim state As Byte() = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0)
                        SetOutState(state, cmd)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, state)
                    Case VARS_SM1W.VAR_INPUTBYTE
                        Dim MC As Byte() = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0)
                        Writemastercard(MC, cmd)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_INPUTBYTE, MC)
                    Case VARS_SM1W.VAR_ADD
                        Dim AC As Byte() = CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0)
                        Writeaddcard(AC, cmd)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADD, AC)
                    Case VARS_SM1W.VAR_DEL

                        ' Slot number of the card to delete. Writedelcard sends it as two
                        ' big-endian bytes, and the same number is stored as the VAR_DEL value.
                        Dim num As UInt16 = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), UInt16)
                        Writedelcard(cmd, num)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_DEL, num)
                    Case VARS_SM1W.VAR_DL_TIME
                        Dim dt As Date = CType(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), Date)
                        WriteDLTime(dt, cmd)
                        SetVarValueByNetRequestEx(cmd.Var, dt)
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        ' ExecuteVarWrite deserializes the incoming bytes before queuing, so
                        ' Args(0) should arrive here as a CRFProprities. Any other type falls back
                        ' to a default-constructed object, and that default is what gets written
                        ' to the device.
                        Dim retValue As CRFProprities = TryCast(CType(cmd, ZabutLegacy.Calcara.TaskCommand).Args(0), CRFProprities)
                        If retValue Is Nothing Then
                            retValue = New CRFProprities
                        End If
                        WriteCRFProprieties(cmd, retValue)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, retValue)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.ERR_INVALID_PARAMETERS, "undefined Action")
        End Select
    End Sub

#End Region

#Region "Commands"

    ''' <summary>
    ''' Copies log samples from device flash into the datalogger channels. With ReadEverything True
    ''' (channel 2), it reads every page up to the current counter. With False (channel 1), it
    ''' resumes from the stored LastPage and LastEvent and saves progress after each page, so a
    ''' later call continues from the last completed page.
    ''' </summary>
    Protected Overridable Sub ReadDataLogger(ByVal cmd As TaskCommand, ByVal ReadEverything As Boolean)
        Dim State As New CRFState
        ReadEvent(cmd, State)
        Dim Last_event As Integer = -1
        If Not ReadEverything Then
            ' Defaults to 0 when nothing is stored yet. In a full dump it stays -1, which differs
            ' from any UInt16 counter, so the download below always runs.
            Last_event = DirectCast(_parent.Parent.Settings.GetVal(Me.Address, "LastEvent", 0), Integer)
        End If
        ' Equal values mean no new events since the last incremental read, so only channel 1's
        ' value is republished at the end.
        If Last_event <> State.numEv Then
            'leggere le pagine mancanti
            'vedere dove e' rimasto il conteggio
            Dim page As UInt16 = 0
            Dim LastPage As Integer
            Dim LastSamples As Integer
            ' Derives the last page and its sample count from the counter. For example, 30 events
            ' give page 2 holding 2 samples (30 \ 14 = 2, 30 mod 14 = 2). 28 events give 2 and 0,
            ' corrected to page 1 holding a full 14. With 0 events LastPage becomes -1, so the
            ' loop does not run.
            LastPage = State.numEv \ PAGE_SAMPLES
            LastSamples = State.numEv Mod PAGE_SAMPLES
            If LastSamples = 0 Then
                LastSamples = PAGE_SAMPLES
                LastPage -= 1
            End If
            If ReadEverything Then
            Else
                page = CType(_parent.Parent.Settings.GetVal(Me.Address, "LastPage", 0), UInt16)
                ' A stored event number above the device counter, with ROL = 1, is treated as a
                ' rollover. The read then runs to the final page 7, treating every page as full,
                ' and the wrap back to page 0 is handled inside the loop.
                If Last_event > State.numEv And State.ROL = 1 Then
                    LastPage = MAX_PAGES - 1
                    LastSamples = 0
                    If LastSamples = 0 Then
                        LastSamples = PAGE_SAMPLES
                    End If
                End If
                ' A stored page beyond the current last page restarts the read at page 0, and that
                ' restart point is saved immediately.
                If page > LastPage Then
                    page = 0
                    _parent.Parent.Settings.SetVal(Me.Address, "LastPage", 0)
                End If
            End If
            Do While page <= LastPage
                Dim resp() As Byte = Nothing
                Dim MaxSamples As Integer = 0
                ' A Nothing response skips decoding for this page, but the loop still advances to
                ' the next page and saves that progress.
                ReadFlashPage(cmd, page, resp)
                If Not (resp Is Nothing) Then

                    ' Only the last page can be partly filled. Earlier pages are decoded as 14
                    ' full samples.
                    If page = LastPage Then
                        MaxSamples = LastSamples
                    Else
                        MaxSamples = PAGE_SAMPLES
                    End If
                    Dim l As List(Of CRFEvents) = DecodeSamples(resp, MaxSamples)
                    If Not ReadEverything Then
                        Dim UltimoEventoScritto As Integer
                        ' Queues only samples numbered at or above the stored last event, then
                        ' saves the number of the last queued sample as LastEvent after each page.
                        ' If no sample on the page qualifies, the local stays 0 and 0 is stored.
                        EnqueueSamples(l, 0, Last_event, ReadEverything, UltimoEventoScritto)
                        _parent.Parent.Settings.SetVal(Me.Address, "LastEvent", UltimoEventoScritto)
                    Else
                        Dim UltimoEventoScritto As Integer
                        EnqueueSamples(l, 0, -1, ReadEverything, UltimoEventoScritto)
                    End If
                End If
                page += 1

                ' In incremental mode the next page to read is saved after each page. An
                ' interrupted download therefore resumes from the page that was not yet completed.
                If Not ReadEverything Then
                    _parent.Parent.Settings.SetVal(Me.Address, "LastPage", page)
                End If
                ' Runs on reaching the last page. It either wraps after a rollover or re-reads the
                ' counter, so events logged during the download are followed.
                If page >= LastPage Then
                    If Last_event > State.numEv And State.ROL = 1 And Not ReadEverything Then
                        ' Once page 7 is done in rollover mode, the read restarts at page 0 and
                        ' runs up to the current counter. LastEvent is set to -1 so every sample
                        ' on those pages is queued. Because Last_event is now -1, the rollover
                        ' test stays false for the rest of the loop.
                        If page > LastPage Then
                            page = 0
                            _parent.Parent.Settings.SetVal(Me.Address, "LastPage", page)

                            LastPage = State.numEv \ PAGE_SAMPLES
                            LastSamples = State.numEv Mod PAGE_SAMPLES
                            If LastSamples = 0 Then
                                LastSamples = PAGE_SAMPLES
                                LastPage -= 1
                            End If
                            Last_event = -1
                            _parent.Parent.Settings.SetVal(Me.Address, "LastEvent", Last_event)
                        End If
                    Else
                        ' Re-reads the counter into a fresh CRFState, so the final LastEvent saved
                        ' below reflects events logged while pages were being read.
                        Dim evento As UInt16 = State.numEv
                        State = New CRFState
                        ReadEvent(cmd, State)
                        ' The counter moved, so LastPage and LastSamples are recomputed; for
                        ' example, going from 30 to 42 events keeps page 2 but raises its sample
                        ' count from 2 to 14. If the current page is now past LastPage, it steps
                        ' back so that page is read again with its new count.
                        If evento <> State.numEv Then
                            LastPage = State.numEv \ PAGE_SAMPLES
                            LastSamples = State.numEv Mod PAGE_SAMPLES
                            If LastSamples = 0 Then
                                LastSamples = PAGE_SAMPLES
                                LastPage -= 1
                            End If
                            If page > LastPage Then
                                page = CUShort(LastPage)
                                If Not ReadEverything Then
                                    _parent.Parent.Settings.SetVal(Me.Address, "LastPage", page)
                                End If
                            End If
                        End If
                    End If
                End If
            Loop
            ' After the loop, channel 1 is republished. LastPage is saved as the final page read,
            ' so the next call starts by re-reading it, and LastEvent is saved as the last counter
            ' seen.
            SetVarValuesDL(1)

            Last_event = State.numEv
            If Not ReadEverything Then
                _parent.Parent.Settings.SetVal(Me.Address, "LastPage", page - 1)
                _parent.Parent.Settings.SetVal(Me.Address, "LastEvent", State.numEv)
            End If
        Else
            SetVarValuesDL(1)
        End If
    End Sub

    ''' <summary>
    ''' Decodes Samples consecutive 17-byte records from a flash page. Each record holds: bytes 0-1
    ''' event number, 2 day, 3 month, 4 year minus 2000, 5-7 hour, minute and second, 8 RF number, 9
    ''' card-present flag, 10-16 the 7 card bytes. The Catch drops any record with an invalid date
    ''' or one that runs past the end of b, so the list can be shorter than Samples.
    ''' </summary>
    Protected Function DecodeSamples(ByVal b() As Byte, ByVal Samples As Integer) As List(Of CRFEvents)
        Dim l As New List(Of CRFEvents)
        For index As Integer = 0 To Samples - 1
            Try
                Dim lastSample As New CRFEvents
                ' The event number is sent high byte first. For example, bytes 01 05 give 5 + 1 *
                ' 256 = 261.
                lastSample.Eventnum = CUShort(b(1 + index * SAMPLE_SIZE) + b(0 + index * SAMPLE_SIZE) * 256)
                lastSample.Data = New Date(2000 + b(4 + index * SAMPLE_SIZE), b(3 + index * SAMPLE_SIZE), b(2 + index * SAMPLE_SIZE), b(5 + index * SAMPLE_SIZE), b(6 + index * SAMPLE_SIZE), b(7 + index * SAMPLE_SIZE))
                lastSample.RFnum = b(8 + index * SAMPLE_SIZE)
                lastSample.cardpresent = b(9 + index * SAMPLE_SIZE)
                For indexx As Integer = 0 To 6
                    lastSample.cardnum(indexx) = b(10 + indexx + index * SAMPLE_SIZE)
                Next

                l.Add(lastSample)
            Catch ex As Exception
            End Try
        Next

        Return l
    End Function

    ''' <summary>
    ''' Turns decoded samples into datalogger blocks that all start at the first sample's date with
    ''' the given trigger time (callers pass 0). Only samples with Eventnum &gt;= iLastEvent are
    ''' kept, so -1 keeps all of them. An empty list does nothing and leaves UltimoEventoScritto as
    ''' the caller set it.
    ''' </summary>
    Protected Sub EnqueueSamples(ByVal s As List(Of CRFEvents), ByVal triggerTime As UInt32, ByVal iLastEvent As Integer, ByVal ReadEverything As Boolean, ByRef UltimoEventoScritto As Integer)
        If s.Count > 0 Then
            Dim startDate As Date = s(0).Data
            Dim l As New StruttureDati.Datalogger.DLBlock(startDate, CDbl(triggerTime))
            Dim s1 As New StruttureDati.Datalogger.DLBlock(startDate, CDbl(triggerTime))
            Dim s2 As New StruttureDati.Datalogger.DLBlock(startDate, CDbl(triggerTime))
            Dim s3 As New StruttureDati.Datalogger.DLBlock(startDate, CDbl(triggerTime))

            For Each ss As CRFEvents In s
                If ss.Eventnum >= iLastEvent Then
                    ' The full CRFEvents entry always goes into l. In incremental mode, three
                    ' parallel blocks also receive the card number as hex text, the RF number and
                    ' the date, each keyed by the sample's date.
                    l.Enqueue(New StruttureDati.Datalogger.DLEntry(ss.Data, ss))
                    If Not ReadEverything Then

                        s1.Enqueue(New StruttureDati.Datalogger.DLEntry(ss.Data, CardNumToString(ss.cardnum)))
                        s3.Enqueue(New StruttureDati.Datalogger.DLEntry(ss.Data, ss.RFnum))
                        s2.Enqueue(New StruttureDati.Datalogger.DLEntry(ss.Data, ss.Data))
                    End If
                    ' Holds the event number of the last kept sample in list order. The caller
                    ' saves it as LastEvent.
                    UltimoEventoScritto = ss.Eventnum
                End If
            Next

            If ReadEverything Then
                ' A full dump delivers only the combined block to channel 2. Subvariable blocks s1
                ' to s3 were left empty in that mode and are not used.
                CType(Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2), iVarToDriver).EnqueueDataLoggerBlock(l)
            Else
                Dim canale1 As Var = CType(Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), iVarToDriver)
                CType(Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1), iVarToDriver).EnqueueDataLoggerBlock(l)
                ' Each subvariable gets its block by EnumID: date, card number or RF number. Any
                ' other subvariable receives nothing.
                If canale1.HasSubVariables Then
                    For Each v As SubVariable In canale1.SubVarsList.Values
                        Select Case v.EnumID
                            Case VARS_SM1W.VAR_DL_CHANNEL1_SUBVAR_DATE
                                v.EnqueueDataLoggerBlock(s2)
                            Case VARS_SM1W.VAR_DL_CHANNEL1_SUBVAR_CARDNUMBER
                                v.EnqueueDataLoggerBlock(s1)
                            Case VARS_SM1W.VAR_DL_CHANNEL1_SUBVAR_RFNUM
                                v.EnqueueDataLoggerBlock(s3)
                        End Select
                    Next
                End If
                ' Channel 1 is republished only when this page produced at least one kept sample.
                If l.Count > 0 Then
                    SetVarValuesDL(1)

                End If


            End If
        End If
    End Sub
    ''' <summary>
    ''' Formats the first 7 bytes as 14 hex digits, two per byte with leading zeros. For example, 0A
    ''' becomes "0A". The array must hold at least 7 bytes.
    ''' </summary>
    Private Function CardNumToString(ByVal cardnum As Byte()) As String
        Dim to_ret As String = ""
        For indexx As Integer = 0 To 6
            to_ret = to_ret & cardnum(indexx).ToString("X2")
        Next
        Return to_ret
    End Function
    ''' <summary>
    ''' Sends the erase-RAM command through the shared simple-read path. The response is not
    ''' decoded.
    ''' </summary>
    Protected Sub EraseRam(ByVal cmd As TaskCommand)
        SimpleReadRequest(VARS_SM1W.VAR_ERASE_RAM, cmd)
    End Sub

    ''' <summary>
    ''' Rebuilds Args from scratch with only the erase-flash command code. The longer read timeout
    ''' is set on this command before DriverRequest runs.
    ''' </summary>
    Protected Sub EraseFlash(ByVal cmd As TaskCommand)

        cmd.Args.Clear()
        cmd.Args.Add(ReadCommands(VARS_SM1W.VAR_ERASE_FLASH))

        'Lo standard prevede fino a 150ms per flash, lasciamo 10s
        cmd.ProtocolConfig.Timeouts.ReadTimeoutMsecs = 10000

        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
    End Sub

    ''' <summary>
    ''' Requests one flash page, sending the page number as two big-endian bytes (page 3 as 00 03,
    ''' page 300 as 01 2C). Resp receives RtnArgs(0) as the raw page bytes for DecodeSamples, and it
    ''' is Nothing when RtnArgs(0) is Nothing.
    ''' </summary>
    Protected Sub ReadFlashPage(ByVal cmd As TaskCommand, ByVal Page As UInt16, ByRef Resp() As Byte)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim pagebyte(1) As Byte
        pagebyte(0) = CType(Page \ 256, Byte)
        pagebyte(1) = CType(Page Mod 256, Byte)

        With cmd
            With cmd.Args
                .Clear()
                .Add(ReadCommands(VARS_SM1W.VAR_GET_FLASH_PAGE))
                .Add(pagebyte)
            End With
            .DriverRequest(args)
        End With

        Resp = CType(cmd.RtnArgs(0), Byte())
    End Sub

    ''' <summary>
    ''' Maps the setup response onto Mp. Bytes 0-6 are flags where any non-zero byte means True,
    ''' byte 7 is the relay time, byte 8 the relay-type flag, and bytes 9 and 10 tagstart and
    ''' tagend. WriteCRFProprieties uses the same positions, so the two methods must change
    ''' together.
    ''' </summary>
    Protected Sub ReadCRFProprieties(ByVal cmd As TaskCommand, ByRef Mp As CRFProprities)
        SimpleReadRequest(VARS_SM1W.VAR_SETUP_PARAMS, cmd)

        Dim resp() As Byte = CType(cmd.RtnArgs(0), Byte())
        With Mp
            .Debug = ByteToBool(resp(0))
            .BuzzerEn = ByteToBool(resp(1))
            .Trackmoon = ByteToBool(resp(2))
            .DebugMasterCard = ByteToBool(resp(3))
            .joinrele1 = ByteToBool(resp(4))
            .joinrele2 = ByteToBool(resp(5))
            .Memoeventi = ByteToBool(resp(6))
            .reletype = ByteToBool(resp(8))
            .Rele_time = resp(7)
            .tagstart = resp(9)
            .tagend = resp(10)
        End With
    End Sub

    ''' <summary>
    ''' Packs Mp into the 11-byte layout that ReadCRFProprieties decodes, with flags as 1 or 0, and
    ''' sends it after the setup write command.
    ''' </summary>
    Protected Sub WriteCRFProprieties(ByVal cmd As TaskCommand, ByRef Mp As CRFProprities)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim pr(10) As Byte
        pr(0) = BoolToByte(Mp.Debug)
        pr(1) = BoolToByte(Mp.BuzzerEn)
        pr(2) = BoolToByte(Mp.Trackmoon)
        pr(3) = BoolToByte(Mp.DebugMasterCard)
        pr(4) = BoolToByte(Mp.joinrele1)
        pr(5) = BoolToByte(Mp.joinrele2)
        pr(6) = BoolToByte(Mp.Memoeventi)
        pr(8) = BoolToByte(Mp.reletype)
        pr(7) = Mp.Rele_time
        pr(9) = Mp.tagstart
        pr(10) = Mp.tagend
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_SETUP_PARAMS))
                .Add(pr)
            End With
            .DriverRequest(args)
        End With

    End Sub
    ''' <summary>
    ''' Any non-zero byte counts as True, so 1, 2 and FF all read as True. BoolToByte writes only 1
    ''' or 0.
    ''' </summary>
    Private Function ByteToBool(ByVal b As Byte) As Boolean
        If b = 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Function BoolToByte(ByVal b As Boolean) As Byte
        If b Then
            Return CType(1, Byte)
        Else
            Return CType(0, Byte)
        End If
    End Function
    ''' <summary>
    ''' Sends the output-state bytes after the output write command, unchanged. The caller's array
    ''' is the whole payload.
    ''' </summary>
    Protected Sub SetOutState(ByVal State As Byte(), ByVal cmd As TaskCommand)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim command() As Byte = WriteCommands(VARS_SM1W.VAR_OUT_PARAMS)

        With cmd.Args
            .Clear()
            .Add(command)
            .Add(State)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Pushes channel 1's current value back through the forced setter, so the channel gets an
    ''' update even when its value object has not changed.
    ''' </summary>
    Private Sub SetVarValuesDL(ByVal Channels As Integer)
        Dim datavar As Var = Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL1)
        SetVarValueByNetRequestExByForce(datavar, datavar.Value)
    End Sub

    ''' <summary>
    ''' Only the first response byte is read as the address, giving a value from 0 to 255.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As TaskCommand, ByRef Addr As Integer)
        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)

        Dim retValue() As Byte = CType(cmd.RtnArgs(0), Byte())
        Addr = retValue(0)
    End Sub

    ''' <summary>
    ''' Sends the address as a single byte after the address write command. ReadAddr reads it back
    ''' from that same first byte.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As TaskCommand, ByVal Addr As Integer)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

        Dim retValue(0) As Byte
        retValue(0) = CType(Addr, Byte)

        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
                .Add(retValue)
            End With
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Deletes one card slot by sending its number as two big-endian bytes. For example, slot 300
    ''' goes out as 01 2C.
    ''' </summary>
    Protected Sub Writedelcard(ByVal cmd As TaskCommand, ByVal num As UInt16)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim numbyte(1) As Byte
        numbyte(0) = CType(num \ 256, Byte)
        numbyte(1) = CType(num Mod 256, Byte)
        With cmd
            With cmd.Args
                .Clear()
                .Add(WriteCommands(VARS_SM1W.VAR_DEL))
                .Add(numbyte)
            End With
            .DriverRequest(args)
        End With
    End Sub

    ''' <summary>
    ''' Returns the response bytes exactly as received. No length is checked.
    ''' </summary>
    Protected Sub ReadMastercard(ByVal cmd As TaskCommand, ByRef MC As Byte())
        SimpleReadRequest(VARS_SM1W.VAR_INPUTBYTE, cmd)

        Dim retValue() As Byte = CType(cmd.RtnArgs(0), Byte())
        MC = retValue
    End Sub

    ''' <summary>
    ''' Sends the card bytes unchanged after the write command for VAR_INPUTBYTE.
    ''' </summary>
    Protected Sub Writemastercard(ByVal MCs As Byte(), ByVal cmd As TaskCommand)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim command() As Byte = WriteCommands(VARS_SM1W.VAR_INPUTBYTE)

        With cmd.Args
            .Clear()
            .Add(command)
            .Add(MCs)
        End With
        cmd.DriverRequest(args)

    End Sub
    ''' <summary>
    ''' Sends the card bytes unchanged after the add-card command. ScriviCodici passes 7 bytes
    ''' parsed from a 14-digit hex code.
    ''' </summary>
    Protected Sub Writeaddcard(ByVal ACs As Byte(), ByVal cmd As TaskCommand)
        Dim args As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
        Dim command() As Byte = WriteCommands(VARS_SM1W.VAR_ADD)

        With cmd.Args
            .Clear()
            .Add(command)
            .Add(ACs)
        End With
        cmd.DriverRequest(args)

    End Sub
    ''' <summary>
    ''' Reads the card in slot _cardnumber, sent as two big-endian bytes. For example, slot 5 goes
    ''' out as 00 05. Callers must set the field first, through SetLogVar or as ScriviCodici does.
    ''' </summary>
    Protected Sub ReadUsercard(ByVal cmd As TaskCommand, ByRef UC As Byte())

        cmd.Args.Clear()
        cmd.Args.Add(ReadCommands(VARS_SM1W.VAR_VALUE))
        Dim data(1) As Byte
        data(0) = CType(_cardnumber \ 256, Byte)
        data(1) = CType(_cardnumber Mod 256, Byte)
        cmd.Args.Add(data)

        cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))

        Dim cardnumber() As Byte
        cardnumber = CType(cmd.RtnArgs(0), Byte())

        UC = cardnumber

    End Sub

    ''' <summary>
    ''' Decodes the device's last-event record: bytes 0-5 day, month, year minus 2000, hour, minute
    ''' and second; 6 RF number; 7 card-present flag; 8-14 the 7 card bytes. Bytes 15-16 are the
    ''' event counter, high byte first, and byte 17 is the ROL flag that ReadDataLogger treats as
    ''' rollover. An invalid date makes New Date throw, which ends the request.
    ''' </summary>
    Protected Sub ReadEvent(ByVal cmd As TaskCommand, ByRef State As CRFState)
        SimpleReadRequest(VARS_SM1W.VAR_DL_EEPROM_LASTADDR, cmd)
        Dim retValue() As Byte = CType(cmd.RtnArgs(0), Byte())
        State.LEvent.Data = New Date(retValue(2) + 2000, retValue(1), retValue(0), retValue(3), retValue(4), retValue(5))
        State.LEvent.RFnum = retValue(6)
        State.LEvent.cardpresent = retValue(7)

        ' card(7) holds 8 bytes but only indexes 0 to 6 are filled, so the last byte stays 0.
        ' Readers of cardnum use only the first 7.
        Dim card(7) As Byte
        For index As Integer = 0 To 6
            card(index) = retValue(8 + index)
        Next
        State.LEvent.cardnum = card

        ' Counter bytes 00 1E give 30 events. ReadDataLogger turns that into page 2 holding 2
        ' samples.
        State.numEv = CUShort(retValue(15 + 0) * 256 + retValue(15 + 1))
        State.ROL = retValue(15 + 2)
    End Sub
    ''' <summary>
    ''' Reconciles card slots 0-499 with a list of 14-digit hex codes. Each flagged slot is read: a
    ''' code found in the list is kept and removed from the list, and a slot whose code is not
    ''' listed is deleted. Whatever codes remain in the list are then added as new cards.
    ''' </summary>
    Private Sub ScriviCodici(ByVal cmd As TaskCommand, ByVal codici() As String)
        Dim letti() As Boolean = New Boolean(499) {}
        Dim l As List(Of String) = codici.ToList
        For index As Integer = 0 To 499
            If letti(index) Then
                _cardnumber = CType(index, UInt16)
                Dim Us() As Byte = Nothing
                ReadUsercard(cmd, Us)
                Dim Usercard(6) As Byte
                Usercard = Us
                Dim strUcard As String = ""
                For indexx As Integer = 0 To 6
                    strUcard = strUcard & Usercard(indexx).ToString("X2")
                Next
                If l.Contains(strUcard) Then
                    l.Remove(strUcard)
                Else
                    Writedelcard(cmd, CType(index, UInt16))
                End If
            End If

        Next
        For Each cart As String In l

            Dim s(6) As Byte
            For index As Integer = 0 To 6
                ' Each pair of hex digits becomes one byte, so "0A" gives 10. A code shorter than
                ' 14 characters makes Substring throw.
                s(index) = CByte("&H" & cart.Substring(index * 2, 2))
            Next
            Writeaddcard(s, cmd)

        Next

    End Sub
    ''' <summary>
    ''' Returns the raw code-table response bytes without decoding them.
    ''' </summary>
    Private Sub ReadCodeTable(ByVal cmd As TaskCommand, ByRef b() As Byte)
        SimpleReadRequest(VARS_SM1W.VAR_CODE_TABLE, cmd)
        Dim s() As Byte = CType(cmd.RtnArgs(0), Byte())
        b = s
    End Sub
#End Region

#Region "iDeviceService Members"
    ''' <summary>
    ''' Answers named queries from outside the driver. Any name not handled here returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        Select Case Name
            Case "DeviceModel"
                Return "SM1WCRF"
            Case "Event"
                Dim v As Var = Vars.ItemFromID(VARS_SM1W.VAR_DL_CHANNEL2)
                Dim l As New List(Of StruttureDati.Datalogger.DLBlock)
                ' Dequeues channel 2's blocks while Blocks.Read reports more, then serializes them
                ' as one List of DLBlock with BinSerializeEx.
                While v.Datalogger.Blocks.Read
                    l.Add(v.Datalogger.Blocks.Dequeue)
                End While
                Return BinSerializeEx.ObjectToBytes(l)
            Case "AddressDriver"
                Return Address
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Only "cardnumber" is handled, and it selects the slot for the next VAR_VALUE read. Value
    ''' must convert to UInt16; other names are ignored.
    ''' </summary>
    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
        Select Case Name
            Case "cardnumber"
                _cardnumber = CType(Value, UInt16)
        End Select
    End Sub

    ''' <summary>
    ''' Exposes properties only for the listed variables. The structured values of setup params,
    ''' last-event state and channel 1 are serialized to bytes with BinSerializeEx; other values are
    ''' returned as they are. Any exception, whether from the lookup or a conversion, yields
    ''' Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim v As Var = Vars.ItemFromID(VarName)

            Select Case CType(v.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_DL_TIME _
                    , VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ADDRESS _
                    , VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_VALUE, VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR, VARS_SM1W.VAR_CODE_TABLE

                    Select Case PropName
                        Case "VarMon"
                            Return CShort(v.VarMon)
                        Case "Value"
                            If CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SETUP_PARAMS Or CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_DL_EEPROM_LASTADDR _
                                Or CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_DL_CHANNEL1 Then
                                Return BinSerializeEx.ObjectToBytes(v.Value)
                            Else
                                Return v.Value
                            End If
                        Case "PolledValueAcquired"
                            Return v.PolledValueAcquired
                        Case "Interval"
                            Return v.Interval
                        Case "ValueIsValid"
                            Return v.ValueIsValid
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
    ''' Only VAR_DL_TIME accepts changes, to VarMon (given as a Short) and Interval. Other variables
    ''' and property names are ignored, and any conversion error is swallowed.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
        Try
            Dim v As Var = Vars.ItemFromID(VarName)
            Select Case CType(v.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_DL_TIME
                    Select Case PropName
                        Case "VarMon"
                            v.VarMon = CType(CType(Value, Short), VAR_MON)
                        Case "Interval"
                            v.Interval = CType(Value, Double)
                    End Select
                Case Else

            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Starts a read of the named variable with an empty argument list and returns its async
    ''' result. Variables outside the list return Nothing, and no task is queued.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim v As Var = Vars.ItemFromID(VarName)

        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_DL_TIME _
                , VARS_SM1W.VAR_DL_EEPROM_LASTADDR, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ADDRESS _
                , VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_DL_CHANNEL2, VARS_SM1W.VAR_VALUE, VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR, VARS_SM1W.VAR_CODE_TABLE
                Return v.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select
    End Function

    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim v As Var = Vars.ItemFromID(VarName)

        Select Case CType(v.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_INPUTBYTE _
                , VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_OUT_PARAMS _
                , VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_ADD, VARS_SM1W.VAR_DEL
                Dim a As New ArrayList
                ' Setup params arrive as the bytes that GetVarProp produces and are deserialized
                ' into the object NetRequest expects. All other values pass through unchanged as
                ' Args(0).
                If CType(v.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_SETUP_PARAMS Then
                    a.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    a.Add(Value)
                End If
                Return v.Write(a)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

#Region "iDeviceCallBack Members"
    ''' <summary>
    ''' No client listener is created for this device.
    ''' </summary>
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Return Nothing
    End Function
#End Region

#Region "iDeviceGetWindow Members"

    ''' <summary>
    ''' Loads the fSM1WCRF window from the UI library on every access and binds it to this device as
    ''' both owner arguments.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim Window As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WCRF")
            Window.Init("", Me, Me)
            Return Window
        End Get
    End Property

#End Region

#Region "Methods"
    ''' <summary>
    ''' Registers the device variables on one VarAddress, rewriting its ID and EnumID before each
    ''' _vars.Add. On hardware, the plain variables take short-operation timing and are neither read
    ''' from nor written to the configuration; the two log channels are added last. When simulating,
    ''' only serial number and firmware version exist, as SimVarAnalog.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim config As VarConfig
        config = New VarConfig
        Dim defShortOperation As ProtocolConfig = Parent.Parent.Driver.DefaultShortOperation
        Dim defLongOperation As ProtocolConfig = Parent.Parent.Driver.DefaultLongOperation

        Dim addressNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        With addressNetConfig
            ' DTR and RTS are enabled on the address's port before any variable is added.
            .Port.DTREnabled = True
            .Port.RTSEnabled = True
        End With
        TheVarAddress.NetConfig = addressNetConfig

        If Not TheVarAddress.NetConfig.Simulating Then


            config.DataloggerSupported = False
            TheVarAddress.VarConfig = config

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(defShortOperation)

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim CS As Var = _vars.Add(Me, TheVarAddress)
            CS.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(CS, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(defShortOperation)

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim SN As Var = _vars.Add(Me, TheVarAddress)
            SN.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(SN, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
            Dim SA As Var = _vars.Add(Me, TheVarAddress)
            SA.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(SA, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            Dim SD As Var = _vars.Add(Me, TheVarAddress)
            SD.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(SD, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)


            TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
            Dim rele As Var = _vars.Add(Me, TheVarAddress)
            rele.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(rele, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
            Dim MP As Var = _vars.Add(Me, TheVarAddress)
            MP.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(MP, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_INPUTBYTE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_INPUTBYTE
            Dim MC As Var = _vars.Add(Me, TheVarAddress)
            MC.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(MC, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_VALUE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_VALUE
            Dim UC As Var = _vars.Add(Me, TheVarAddress)
            UC.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(UC, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_ADD.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_ADD
            Dim ADD As Var = _vars.Add(Me, TheVarAddress)
            ADD.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(ADD, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_DEL.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DEL
            Dim DEL As Var = _vars.Add(Me, TheVarAddress)
            DEL.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(DEL, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR
            Dim CURROM As Var = _vars.Add(Me, TheVarAddress)
            CURROM.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(CURROM, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_EEPROM_LASTADDR_STR
            Dim CURROM1 As Var = _vars.Add(Me, TheVarAddress)
            CURROM1.ProtocolConfig.GetValuesFrom(defShortOperation)
            ' Unlike the variables above, the last-event string and the code table use
            ' VVB_DONT_UPDATE_EXPLICIT.
            CType(CURROM1, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_UPDATE_EXPLICIT)

            TheVarAddress.ID = VARS_SM1W.VAR_CODE_TABLE.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_CODE_TABLE
            Dim codici As Var = _vars.Add(Me, TheVarAddress)
            codici.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(codici, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_UPDATE_EXPLICIT)


            ' config is switched to datalogger support before the two channels are added. The
            ' channels update internally instead of explicitly.
            config.DataloggerSupported = True
            TheVarAddress.VarConfig = config
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
            Dim DC1 As Var = _vars.Add(Me, TheVarAddress)
            DC1.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(DC1, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_UPDATE_INTERNAL Or VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL2.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL2
            Dim DC2 As Var = _vars.Add(Me, TheVarAddress)
            DC2.ProtocolConfig.GetValuesFrom(defShortOperation)
            CType(DC2, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_UPDATE_INTERNAL Or VAR_VALUE_BEHAVIOUR.VVB_DONT_READ_FROM_CONFIG Or VAR_VALUE_BEHAVIOUR.VVB_DONT_WRITE_TO_CONFIG)

        Else

            config.DataloggerSupported = False
            TheVarAddress.VarConfig = config

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            Dim SNSim As New SimVarAnalog(Me, TheVarAddress)
            CType(SNSim, Var).ProtocolConfig.GetValuesFrom(defShortOperation)
            _vars.Add(SNSim)

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            SNSim = New SimVarAnalog(Me, TheVarAddress)
            CType(SNSim, Var).ProtocolConfig.GetValuesFrom(defShortOperation)
            _vars.Add(SNSim)

        End If
    End Sub

    ''' <summary>
    ''' Sets the device identity, then port settings by port type: 4800 baud 8N1 for serial and
    ''' wireless, 9600 8N1 for TCP, and other types untouched. All of this happens before InitBase,
    ''' so the base receives the adjusted address. The friendly address is appended to the name
    ''' last.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        _deviceType = DEVICE_TYPE.DT_SIMPLEDEVICE
        _deviceModel = DEVICE_MODEL_SM1W.DM_CRF.ToString
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_CRF
        _deviceOrigin = CInt(DEVICE_ORIGIN_SM1W.DO_FIELD).ToString

        Dim addressNetConfig As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
        With addressNetConfig
            If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_SERIAL _
            Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_WIRELESS Then
                .Port.Settings = New COMMSettings(4800, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
            ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.PT_TCP Then
                .Port.Settings = New COMMSettings(9600, 8, IO.Ports.Parity.None, IO.Ports.StopBits.One).ToString
            End If
        End With
        TheVarAddress.NetConfig = addressNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)
        Name = "Smart1 Wired CRF-01" & TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()

    End Sub

#End Region

End Class
