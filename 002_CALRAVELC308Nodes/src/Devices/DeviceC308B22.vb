Imports CALRAVEL.C308.Nodes.Drivers
Imports CALRAVEL.C308.Tasks
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon.BinSerializeEx
Imports StruttureDati
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars
Imports CALRAVEL.Exceptions
Namespace Devices

   ''' <summary>
   ''' Implements the B22 variant of the C308 device. It turns variable reads and writes into queued
   ''' driver tasks, then runs each task in NetRequest by sending positional arguments to the driver
   ''' and storing the results back into the variables. A single cached status object (mStatus)
   ''' links the pieces: status reads, temperature-log downloads and start writes replace it, while
   ''' StartMission, StopMission, DisableClock and the mission queries reuse it. In simulation mode,
   ''' CreateVars fills that status, the log and the description from a serialized file, and
   ''' start/stop writes are skipped. Every command fails unless Init found the serial number
   ''' locally registered.
   ''' </summary>
   Public Class DeviceC308B22
      Inherits DeviceC308

#Region " Private Declarations"
      ''' <summary>
      ''' Last known device status, shared across methods; it is replaced by ReadStatus, ReadTempLog
      ''' and VAR_START writes, and can become Nothing after a VAR_START write whose payload is not
      ''' a Status22New.
      ''' </summary>
      Private mStatus As New Status22New
      ''' <summary>
      ''' Temperature samples from the last log download or simulation file; GetLogVar returns them
      ''' serialized.
      ''' </summary>
      Private mDataLog As New List(Of Single)
      ''' <summary>
      ''' Mirrors NetConfig.Simulating at Init, so True means the device data came from a file.
      ''' </summary>
      Private mFromFile As Boolean = False

      ''' <summary>
      ''' Description text, filled only from a simulation file in CreateVars.
      ''' </summary>
      Private mDescription As String = ""
      ''' <summary>
      ''' Set once in Init; while False, NetRequest throws for every command.
      ''' </summary>
      Private mIsRegistered As Boolean = False
#End Region

      '----------------------------------------------------------------------------------------
      Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean

         ' Two tasks are linked only if both are reads or queries and they target the same
         ' variable, or both target the serial/model/connected group, or both target the
         ' setup/mission group. For example, reading VAR_MODEL and then VAR_SERIAL_NUMBER returns
         ' True. VAR_BATTERY is linked only to itself.
         Select Case task1.Command.Action
            Case Is = CALRAVEL.Tasks.TASK_ACTION.TA_READ, CALRAVEL.Tasks.TASK_ACTION.TA_QUERY
               Select Case task2.Command.Action
                  Case Is = CALRAVEL.Tasks.TASK_ACTION.TA_READ, CALRAVEL.Tasks.TASK_ACTION.TA_QUERY
                     ' The equality case is tested first, so any variable matches itself,
                     ' including ones outside the groups below.
                     Select Case CType(task1.Command.Var.Address.EnumID, VARS_C308)
                        Case Is = CType(task2.Command.Var.Address.EnumID, VARS_C308)
                           Return True

                        ' This group matches NetRequest, where one serial-number read sets both
                        ' VAR_SERIAL_NUMBER and VAR_MODEL.
                        Case VARS_C308.VAR_SERIAL_NUMBER, _
                             VARS_C308.VAR_MODEL, _
                             VARS_C308.VAR_DEVICE_CONNECTED

                           Select Case CType(task2.Command.Var.Address.EnumID, VARS_C308)
                              Case VARS_C308.VAR_SERIAL_NUMBER, _
                                   VARS_C308.VAR_MODEL, _
                                   VARS_C308.VAR_DEVICE_CONNECTED
                                 Return True
                           End Select

                        ' One ReadStatus in NetRequest sets both of these variables, so either
                        ' request covers the other.
                        Case VARS_C308.VAR_SETUP_PARAMS, _
                             VARS_C308.VAR_MISSION_INPROGRESS

                           Select Case CType(task2.Command.Var.Address.EnumID, VARS_C308)
                              Case VARS_C308.VAR_SETUP_PARAMS, _
                                   VARS_C308.VAR_MISSION_INPROGRESS
                                 Return True
                           End Select


                     End Select
               End Select

         End Select

         ' Reached for writes, for disabled queries, and for read pairs that do not match.
         Return False
      End Function

#Region " Vars"


      '----------------------------------------------------------------------------------------
      '
      ' funzione di lettura di una variabile
      '
      Protected Overrides Function ReadVar(ByVal var As Vars.Var, ByVal args As ArrayList) As TaskAsyncResult

         Dim t As TaskC308

         ' Each readable variable becomes one TaskC308 added to the base task queue; the action
         ' chosen here decides which NetRequest branch runs it later.
         Select Case CType(var.Address.EnumID, VARS_C308)


            'indirizzi NON letti da link e non scritti-------------------
            Case VARS_C308.VAR_SERIAL_NUMBER, _
                  VARS_C308.VAR_MODEL, _
                  VARS_C308.VAR_SETUP_PARAMS, _
                  VARS_C308.VAR_START, _
                  VARS_C308.VAR_DEVICE_CONNECTED, _
                  VARS_C308.VAR_MISSION_INPROGRESS, VARS_C308.VAR_BATTERY

               ' The driver comes from the grandparent node (the device collection's parent).
               t = New TaskC308(CALRAVEL.Tasks.TASK_ACTION.TA_READ, _parent.Parent.Driver, Me, var, args)
               Return MyBase.TaskAdd(t, 1)

            Case VARS_C308.VAR_TEMPLOG

               ' The temperature log is queued as TA_QUERY_DISABLED, not TA_READ, so NetRequest
               ' handles it in its separate download branch.
               t = New TaskC308(CALRAVEL.Tasks.TASK_ACTION.TA_QUERY_DISABLED, _parent.Parent.Driver, Me, var, args)
               Return MyBase.TaskAdd(t, 1)



            ' Write-only variables such as VAR_DISABLE_CLOCK and VAR_CLEAR_MISSION end up here.
            Case Else
               Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "ReadVar undefined Var")

         End Select

      End Function

      '----------------------------------------------------------------------------------------
      '
      ' funzione di scrittura di una variabile
      '
      Protected Overrides Function WriteVar(ByVal var As Vars.Var, ByVal args As ArrayList) As TaskAsyncResult
         Dim t As TaskC308

         ' Only these three variables accept writes; each becomes a TA_WRITE task that NetRequest
         ' sends to StartMissionDev/StopMissionDev, DisableClock or ClearMission.
         Select Case CType(var.Address.EnumID, VARS_C308)
            Case VARS_C308.VAR_START, VARS_C308.VAR_DISABLE_CLOCK, VARS_C308.VAR_CLEAR_MISSION

               t = New TaskC308(CALRAVEL.Tasks.TASK_ACTION.TA_WRITE, _parent.Parent.Driver, Me, var, args)
               Return MyBase.TaskAdd(t, 1)

            Case Else
               Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "WriteVar undefined Var")
         End Select

      End Function

      '----------------------------------------------------------------------------------------
      '
      ' funzione di notifica cambiamento di valore di una variabile
      '
      Protected Overrides Sub VarIsChanged(ByVal var As Vars.Var, ByVal reason As Vars.VAR_CHANGED_REASON)

      End Sub


#End Region

#Region " Net Request"

      '----------------------------------------------------------------------------------------
      ' funzione chiamata dal DRV quando esegue una richiesta di un comando
      '

      Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)

         ' The check runs before anything is sent to the driver, so an unregistered device never
         ' reaches the hardware.
         If Not mIsRegistered Then Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_C308_NET_UNREGISTERED_DEVICE, "Unregistered Device")

         Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
         Select Case cmd.Action

            Case CALRAVEL.Tasks.TASK_ACTION.TA_READ, _
                  CALRAVEL.Tasks.TASK_ACTION.TA_QUERY

               Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                  ' One read serves both variables: the serial string is stored, and the model is
                  ' derived from that same string.
                  Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL
                     Dim SerialN As String = ""
                     ReadSerialNumber(cmd, SerialN)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_SERIAL_NUMBER, SerialN)
                     ' The model is computed locally from the serial string, not read from the
                     ' device.
                     SetVarValueByNetRequestEx(VARS_C308.VAR_MODEL, Drivers.C308.ButtonModelFromAddressStr(SerialN))

                  Case VARS_C308.VAR_BATTERY

                     Dim bat As Boolean = False
                     ReadBatteryAlarm(cmd, bat)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_BATTERY, bat)

                  Case VARS_C308.VAR_DEVICE_CONNECTED
                     Dim dvc As String = ""
                     ReadDeviceConnected(cmd, dvc)
                     ' The connected-device string is pushed to every device in the parent
                     ' collection, not just this one.
                     For Each e As CALRAVEL.Nodes.Devices.Device In Parent

                        e.SetDeviceConnected(dvc)
                     Next

                  Case VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_MISSION_INPROGRESS

                     ' ReadStatus replaces mStatus, so the later StartMission, StopMission and
                     ' DisableClock calls use this newly read status.
                     ReadStatus(cmd, mStatus)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_SETUP_PARAMS, mStatus)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_MISSION_INPROGRESS, mStatus.Mission.InProgress)

                  Case Else
                     Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "undefined Var")
               End Select

            Case CALRAVEL.Tasks.TASK_ACTION.TA_QUERY_DISABLED, CALRAVEL.Tasks.TASK_ACTION.TA_QUERY_DISABLED_MON

               Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                  Case VARS_C308.VAR_TEMPLOG

                     ' The download refreshes both mStatus and mDataLog. The status returned with
                     ' the log then updates the setup and mission variables too.
                     ReadTempLog(cmd, mStatus, mDataLog)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_SETUP_PARAMS, mStatus)
                     SetVarValueByNetRequestEx(VARS_C308.VAR_MISSION_INPROGRESS, mStatus.Mission.InProgress)
                     ' The log variable only gets a placeholder 0, because the samples reach it as
                     ' a datalogger block queued inside ReadTempLog.
                     SetVarValueByNetRequestEx(VARS_C308.VAR_TEMPLOG, 0)


                  Case Else
                     Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "undefined Var")
               End Select

            Case CALRAVEL.Tasks.TASK_ACTION.TA_WRITE
               Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                  Case VARS_C308.VAR_START
                     ' When simulating, start/stop is ignored entirely: mStatus keeps its file
                     ' values and VAR_START is not updated.
                     If Not cmd.Var.Address.NetConfig.Simulating Then
                        ' Args(0) is the ArrayList [Boolean start flag, Status22New] that
                        ' StartMission/StopMission serialized and ExecuteVarWrite deserialized
                        ' back.
                        Dim arg As ArrayList = CType(cmd.Args(0), ArrayList)
                        Dim bStart As Boolean = CBool(arg(0))
                        ' The status sent with the command becomes the cached status; a payload of
                        ' another type leaves mStatus as Nothing.
                        mStatus = TryCast(arg(1), Status22New)

                        If bStart Then
                           StartMissionDev(cmd, mStatus)
                        Else
                           StopMissionDev(cmd, mStatus)
                        End If
                        ' VAR_START is set to the flag that was sent only after the driver request
                        ' returns, so a failing request leaves it unchanged.
                        SetVarValueByNetRequestEx(VARS_C308.VAR_START, bStart)

                     End If

                  Case VARS_C308.VAR_DISABLE_CLOCK

                     ' Sends the cached mStatus, so it should be filled by an earlier status read
                     ' or log download.
                     DisableClock(cmd, mStatus)


                  Case VARS_C308.VAR_CLEAR_MISSION


                     ClearMission(cmd)

                  Case Else
                     Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "Net Request undefined Var")

               End Select

            ' Any other action (for example a plain TA_QUERY on the log) is rejected here.
            Case Else

               Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNDEFINED_VAR, "undefined Action")

         End Select
      End Sub

      '----------------------------------------------------------------------------------------
      '
      ' funzioni di scrittura/lettura eseguite direttamente dal device
      '
      Protected Sub ReadStatus(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef status As Status22New)

         ' The base read is labelled VAR_SETUP_PARAMS even when the request came from
         ' VAR_MISSION_INPROGRESS; the status object comes back in RtnArgs(0).
         SimpleReadRequest(VARS_C308.VAR_SETUP_PARAMS, cmd)
         status = CType(cmd.RtnArgs(0), Status22New)

      End Sub

      Protected Sub StartMissionDev(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal status As Status22New)


         With cmd
            ' Args still holds the caller's write payload, so it is cleared and rebuilt as
            ' [VAR_START, True, status]; the first argument names the operation.
            .Args.Clear()
            .Args.Add(VARS_C308.VAR_START)
            .Args.Add(True)
            .Args.Add(status)
            ' Same layout as StopMissionDev apart from the flag, so the driver tells start from
            ' stop only by the second argument.
            cmd.DriverRequest(New TaskCommandEventArgs(cmd))
         End With
      End Sub

      Protected Sub StopMissionDev(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal status As Status22New)


         With cmd
            .Args.Clear()
            .Args.Add(VARS_C308.VAR_START)
            .Args.Add(False)
            .Args.Add(status)
            cmd.DriverRequest(New TaskCommandEventArgs(cmd))
         End With
      End Sub


      ''' <summary>
      ''' Sends [VAR_TEMPLOG, status] and expects back the updated status in RtnArgs(0) and the
      ''' sample list in RtnArgs(1); both ByRef parameters are overwritten.
      ''' </summary>
      Protected Sub ReadTempLog(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef status As Status22New, ByRef tempLog As List(Of Single))


         With cmd
            .Args.Clear()
            .Args.Add(VARS_C308.VAR_TEMPLOG)
            .Args.Add(status)
            cmd.DriverRequest(New TaskCommandEventArgs(cmd))

            status = CType(.RtnArgs(0), Status22New)
            tempLog = CType(.RtnArgs(1), List(Of Single))

            ' An empty log replaces the caller's list but queues no datalogger block.
            If tempLog.Count > 0 Then
               Dim t0 As Date = status.Mission.FirstSampleDate
               Dim rate As Integer = status.Mission.Rate
               Dim dls As New Datalogger.DLBlock(t0, rate)

               For i As Integer = 0 To tempLog.Count - 1
                  ' Samples are assumed evenly spaced from the first sample date. With Rate 600
                  ' the third sample (i = 2) is stamped t0 + 1200 s, i.e. 20 minutes after the
                  ' first.
                  dls.Enqueue(New Datalogger.DLEntry(t0.AddSeconds(i * rate), tempLog(i)))
               Next

               ' The whole download goes to the log variable as one block through its driver-side
               ' interface.
               CType(_vars.ItemFromID(VARS_C308.VAR_TEMPLOG), Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(dls)

            End If

         End With
      End Sub

      ''' <summary>
      ''' Sends [VAR_DISABLE_CLOCK, status] with no return value read back.
      ''' </summary>
      Protected Sub DisableClock(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal status As Status22New)

         With cmd
            .Args.Clear()
            .Args.Add(VARS_C308.VAR_DISABLE_CLOCK)
            .Args.Add(status)
            cmd.DriverRequest(New TaskCommandEventArgs(cmd))
         End With
      End Sub

      ''' <summary>
      ''' Sends only the operation identifier; no status is needed.
      ''' </summary>
      Protected Sub ClearMission(ByVal cmd As CALRAVEL.Tasks.TaskCommand)

         With cmd
            .Args.Clear()
            .Args.Add(VARS_C308.VAR_CLEAR_MISSION)
            cmd.DriverRequest(New TaskCommandEventArgs(cmd))
         End With
      End Sub

#End Region

#Region " Implements Device"

      '----------------------------------------------------------------------------------------
      Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
         ' This device provides no client listener.
         Return Nothing
      End Function


      '----------------------------------------------------------------------------------------
      Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
         Get
            ' Each access loads and initializes a new window instance from the UI wrapper library;
            ' this device is passed as both context arguments.
            Dim i As CALRAVEL.Nodes.Devices.iDeviceWindow = LoadWindow("CALRAVEL.C308.UI.WrapperLib.dll", "fC308B22")
            i.Init("", Me, Me)
            Return i

         End Get
      End Property

      '----------------------------------------------------------------------------------------
      Public Overrides Function GetLogVar(ByVal Name As String) As Object
         Dim o As Object = Nothing
         ' Names are matched exactly, and an unknown name returns Nothing. Object-valued entries
         ' (the log and status) are returned as serialized bytes.
         Select Case Name
            Case Is = "FromFile"
               o = mFromFile
            Case Is = "SerialNumber"
               o = Address
            Case Is = "TempLog"
               ' Serialized as the whole List(Of Single), so the reader must deserialize it with
               ' the matching routine.
               o = ObjectToBytes(mDataLog)
            Case Is = "FileStatus"
               o = ObjectToBytes(mStatus)
            Case Is = "Description"
               o = mDescription
            Case Is = "IsRegistered"
               o = mIsRegistered
         End Select

         Return o
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)

      End Sub

      '----------------------------------------------------------------------------------------
      Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
         Dim o As Object
         Try
            ' Only read-side variables expose properties; write-only variables and unknown
            ' property names give Nothing.
            Dim v As Vars.Var = Vars.ItemFromID(VarName)

            Select Case CType(v.Address.EnumID, VARS_C308)
               Case Is = VARS_C308.VAR_SERIAL_NUMBER, _
                     VARS_C308.VAR_MODEL, _
                     VARS_C308.VAR_SETUP_PARAMS, _
                     VARS_C308.VAR_TEMPLOG, _
                     VARS_C308.VAR_MISSION_INPROGRESS, _
                     VARS_C308.VAR_BATTERY
                  Select Case PropName

                     ' VarMon is narrowed to Short before it is returned.
                     Case Is = "VarMon" : o = CShort(v.VarMon)
                     Case Is = "Value"
                        ' The setup value is a status object, so it is serialized to bytes; the
                        ' other values are returned as they are.
                        If v.Address.EnumID = VARS_C308.VAR_SETUP_PARAMS Then
                           o = ObjectToBytes(v.Value)
                        Else
                           o = v.Value
                        End If
                     Case Is = "PolledValueAcquired" : o = v.PolledValueAcquired
                     Case Is = "Interval" : o = v.Interval
                     Case Is = "ValueIsValid" : o = v.ValueIsValid
                     Case Else : o = Nothing
                  End Select
               Case Else : o = Nothing
            End Select

         Catch ex As Exception
            ' Any exception from the lookup or from property access becomes Nothing rather than
            ' propagating.
            o = Nothing
         End Try

         Return o

      End Function


      '----------------------------------------------------------------------------------------
      Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)


      End Sub

      '----------------------------------------------------------------------------------------
      Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult

         ' Starts a read of the named variable with empty arguments. VAR_DEVICE_CONNECTED and the
         ' write-only variables return Nothing instead of a task.
         Dim v As Vars.Var = Vars.ItemFromID(VarName)
         Select Case CType(v.Address.EnumID, VARS_C308)
            Case Is = VARS_C308.VAR_SERIAL_NUMBER, _
                  VARS_C308.VAR_MODEL, _
                  VARS_C308.VAR_SETUP_PARAMS, _
                  VARS_C308.VAR_TEMPLOG, _
                  VARS_C308.VAR_MISSION_INPROGRESS, _
                  VARS_C308.VAR_BATTERY
               Return v.Read(New ArrayList)
            Case Else : Return Nothing
         End Select
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
         Dim v As Vars.Var = Vars.ItemFromID(VarName)
         ' VAR_START and VAR_DISABLE_CLOCK expect Value as serialized bytes and pass the
         ' deserialized object as the single write argument; VAR_CLEAR_MISSION passes Value
         ' unchanged.
         Select Case CType(v.Address.EnumID, VARS_C308)
            Case Is = VARS_C308.VAR_START, VARS_C308.VAR_CLEAR_MISSION
               Dim a As New ArrayList
               ' The cast to Byte() throws if a start value arrives in any other form.
               If v.Address.EnumID = VARS_C308.VAR_START Then
                  a.Add(BytesToObject(CType(Value, Byte())))
               Else
                  a.Add(Value)
               End If
               Return v.Write(a)

            Case VARS_C308.VAR_DISABLE_CLOCK
               Dim a As New ArrayList
               a.Add(BytesToObject(CType(Value, Byte())))
               Return v.Write(a)
            Case Else : Return Nothing
         End Select
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function StartMission(ByVal args As Object) As TaskAsyncResult
         ' The args parameter is ignored. The write carries True plus the cached mStatus, so the
         ' device is started with the last status read or downloaded.
         Dim a As New ArrayList
         a.Add(True)
         a.Add(mStatus)
         Return ExecuteVarWrite("VAR_START", ObjectToBytes(a))
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function StopMission() As TaskAsyncResult
         Dim a As New ArrayList
         a.Add(False)
         a.Add(mStatus)
         Return ExecuteVarWrite("VAR_START", ObjectToBytes(a))
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function ReadMissionStatus() As TaskAsyncResult
         Return ExecuteVarRead("VAR_SETUP_PARAMS")
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function MissionInProgress() As Boolean
         ' Nothing can follow a VAR_START write with a bad payload, so this guard reports no
         ' mission.
         If mStatus Is Nothing Then
            Return False
         Else : Return mStatus.Mission.InProgress
         End If
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function MissionToDownload() As Boolean
         ' A mission counts as downloadable as soon as its sample count is positive, whether or
         ' not it is still running.
         If mStatus Is Nothing Then
            Return False
         Else : Return mStatus.Mission.MissionSamples > 0
         End If
      End Function

      '----------------------------------------------------------------------------------------
      Public Overrides Function ClearMemory() As TaskAsyncResult
         ' VAR_CLEAR_MISSION needs no serialized payload, so an empty ArrayList is enough.
         Return ExecuteVarWrite("VAR_CLEAR_MISSION", New ArrayList)
      End Function

#End Region

#Region " Implements Device Entry Point"
      '----------------------------------------------------------------------------------------
      Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)

         ' Creates every variable this device supports, each with the driver's short-operation
         ' protocol settings. It uses the one address object, setting its ID and EnumID again
         ' before each Add.
         Dim varcfg As New VarConfig

         With Parent.Parent.Driver
            Dim PC_shortOp As ProtocolConfig = .DefaultShortOperation
            Dim PC_longOp As ProtocolConfig = .DefaultLongOperation


            varcfg.DataloggerSupported = False
            TheVarAddress.VarConfig = varcfg

            ' The enum name doubles as the string ID, which is what ExecuteVarRead/ExecuteVarWrite
            ' look up (for example "VAR_START").
            TheVarAddress.ID = VARS_C308.VAR_SERIAL_NUMBER.ToString : TheVarAddress.EnumID = VARS_C308.VAR_SERIAL_NUMBER
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(PC_shortOp)

            TheVarAddress.ID = VARS_C308.VAR_MODEL.ToString : TheVarAddress.EnumID = VARS_C308.VAR_MODEL
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(PC_shortOp)

            TheVarAddress.ID = VARS_C308.VAR_BATTERY.ToString : TheVarAddress.EnumID = VARS_C308.VAR_BATTERY
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(PC_shortOp)


            TheVarAddress.ID = VARS_C308.VAR_SETUP_PARAMS.ToString : TheVarAddress.EnumID = VARS_C308.VAR_SETUP_PARAMS
            Dim vSetup As Vars.Var = _vars.Add(Me, TheVarAddress)
            vSetup.ProtocolConfig.GetValuesFrom(PC_shortOp)
            ' The setup value is marked as an object value, which is why GetVarProp serializes it
            ' to bytes.
            CType(vSetup, Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_OBJECT Or VAR_VALUE_BEHAVIOUR.VVB_READ)

            TheVarAddress.ID = VARS_C308.VAR_START.ToString : TheVarAddress.EnumID = VARS_C308.VAR_START
            Dim vStart As Vars.Var = _vars.Add(Me, TheVarAddress)
            vStart.ProtocolConfig.GetValuesFrom(PC_shortOp)
            ' VAR_START and VAR_CLEAR_MISSION share the read-after-write and write-to-cache
            ' behaviour flags.
            CType(vStart, Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.READPOSTWRITE_ALWAYS Or VAR_VALUE_BEHAVIOUR.WRITEINCACHE)

            ' The flag stays True from here on, so it is set while VAR_TEMPLOG and every variable
            ' added after it are created.
            varcfg.DataloggerSupported = True

            TheVarAddress.VarConfig = varcfg
            TheVarAddress.ID = VARS_C308.VAR_TEMPLOG.ToString : TheVarAddress.EnumID = VARS_C308.VAR_TEMPLOG
            Dim vTempLog As Vars.Var = _vars.Add(Me, TheVarAddress)
            vTempLog.ProtocolConfig.GetValuesFrom(PC_shortOp)
            CType(vTempLog, Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.READWHATEVER Or VAR_VALUE_BEHAVIOUR.WRITEINCACHE)

            TheVarAddress.ID = VARS_C308.VAR_DISABLE_CLOCK.ToString : TheVarAddress.EnumID = VARS_C308.VAR_DISABLE_CLOCK
            Dim vDisableClock As Vars.Var = _vars.Add(Me, TheVarAddress)
            vDisableClock.ProtocolConfig.GetValuesFrom(PC_shortOp)
            CType(vDisableClock, Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_READ Or VAR_VALUE_BEHAVIOUR.VVB_WRITE)


            TheVarAddress.ID = VARS_C308.VAR_DEVICE_CONNECTED.ToString : TheVarAddress.EnumID = VARS_C308.VAR_DEVICE_CONNECTED
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(PC_shortOp)

            TheVarAddress.ID = VARS_C308.VAR_MISSION_INPROGRESS.ToString : TheVarAddress.EnumID = VARS_C308.VAR_MISSION_INPROGRESS
            _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(PC_shortOp)


            TheVarAddress.ID = VARS_C308.VAR_CLEAR_MISSION.ToString : TheVarAddress.EnumID = VARS_C308.VAR_CLEAR_MISSION
            Dim vClearMission As Vars.Var = _vars.Add(Me, TheVarAddress)
            vClearMission.ProtocolConfig.GetValuesFrom(PC_shortOp)
            CType(vClearMission, Vars.Internal.iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.READPOSTWRITE_ALWAYS Or VAR_VALUE_BEHAVIOUR.WRITEINCACHE)

            If TheVarAddress.NetConfig.Simulating Then
               ' Simulation loads the settings file in the newer container format first and falls
               ' back to the older one. If both fail, the outer Catch leaves mStatus, mDataLog and
               ' mDescription at their defaults.
               Try
                  Try
                     Dim containerNew As New ButtonContainer22New
                     ' The container created on the line above is replaced at once by the
                     ' deserialized one.
                     containerNew = CType(BytesToObject(My.Computer.FileSystem.ReadAllBytes(TheVarAddress.NetConfig.SimulatingSettings)), ButtonContainer22New)

                     mDataLog = containerNew.LogData
                     mStatus.Config = containerNew.s22.Config
                     mStatus.Mission = containerNew.s22.Mission
                     mStatus.RTCDate = DateAndTime.Now
                     mDescription = containerNew.Description
                  Catch ex As Exception
                     ' The older container is copied field by field into the newer status type;
                     ' only the config high/low temperatures are carried over from its config.
                     Dim container As New ButtonContainer22

                     container = CType(BytesToObject(My.Computer.FileSystem.ReadAllBytes(TheVarAddress.NetConfig.SimulatingSettings)), ButtonContainer22)
                     mDataLog = container.LogData
                     mStatus.Config.HighTemp = container.s22.Config.HighTemp
                     mStatus.Config.LowTemp = container.s22.Config.LowTemp
                     mStatus.Mission.Delay = container.s22.Mission.Delay
                     mStatus.Mission.FirstSampleDate = container.s22.Mission.FirstSampleDate
                     mStatus.Mission.HighTemp = container.s22.Mission.HighTemp
                     mStatus.Mission.LowTemp = container.s22.Mission.LowTemp
                     mStatus.Mission.HighTempResolution = container.s22.Mission.HighTempResolution
                     mStatus.Mission.InProgress = container.s22.Mission.InProgress
                     mStatus.Mission.MissionSamples = container.s22.Mission.MissionSamples
                     mStatus.Mission.Rate = container.s22.Mission.Rate
                     mStatus.Mission.Rollover = container.s22.Mission.Rollover
                     mStatus.Mission.RolloverOccurred = container.s22.Mission.RolloverOccurred
                     ' In both formats the device clock is set to the current time, not a saved
                     ' value.
                     mStatus.RTCDate = DateAndTime.Now
                     mDescription = container.Description

                  End Try
               Catch ex As Exception

               End Try
            End If

         End With

      End Sub

      '----------------------------------------------------------------------------------------
      Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As Vars.VarAddress)
         ' Type, model and origin are set before InitBase runs.
         _deviceType = DEVICE_TYPE.DT_C308
         _deviceModel = DEVICE_MODEL_C308.DM_C308_B22.ToString
         _enumDeviceModel = DEVICE_MODEL_C308.DM_C308_B22
         _deviceOrigin = DEVICE_ORIGIN_C308.DO_FIELD.ToString

         TheVarAddress.NetConfig = TheVarAddress.NetConfig

         ' Captured before InitBase, from the NetConfig of the address passed in.
         mFromFile = TheVarAddress.NetConfig.Simulating


         MyBase.InitBase(TheParent, TheVarAddress)

         ' The friendly address is appended to the fixed name.
         Name = "C308 Temp 1F device " & TheVarAddress.FullFriendlyAddress

         ' Registration is looked up once, after base initialization; NetRequest relies on it for
         ' every later command.
         mIsRegistered = IsSerialNumberLocallyRegistered(Address)

      End Sub


      '----------------------------------------------------------------------------------------
      Protected Overrides Sub Terminate()


      End Sub

#End Region

   End Class

   ''' <summary>
   ''' Serializable status shape with config, mission data and clock date; this device caches
   ''' Status22New, not this class.
   ''' </summary>
   <Serializable()>
   Public Class Status22
      Public Config As New Config22
      Public Mission As New MissionData22
      Public RTCDate As Date

   End Class

   <Serializable()>
   Public Class Config22

#Region "Type00 Subheader"


      ''' <summary>
      ''' Configuration values kept as plain public fields; the class is marked Serializable, so
      ''' instances can go through binary serialization.
      ''' </summary>
      Public HighTemp, LowTemp As Integer
      Public configByte As Byte
      Public hasHumidity As Integer
      Public useUmidityCalibration As Integer
      Public useTemperatureCalibration As Integer
      Public useTempCalforHumidity As Integer
      Public adDeviceBits As Integer
      Public adReferenceVoltage As Double
      Public humCoeffA As Double
      Public humCoeffB As Double
      Public humCoeffC As Double
      Public tempCoeffA As Double
      Public tempCoeffB As Double
      Public tempCoeffC As Double

#End Region
   End Class


End Namespace
