Imports CALRAVEL.Nodes.Drivers

Namespace Devices
	''' <summary>
	''' Temperature-logger device of the C308 family, model B21: it turns variable reads and writes
	''' into queued driver tasks, runs each task in NetRequest, and keeps the last mission status
	''' and downloaded samples in fields, so the mission queries and GetLogVar can answer without
	''' talking to the device. When the net config is simulating, CreateVars fills those fields from
	''' a serialized file instead.
	''' </summary>
	Public Class DeviceC308B21
		Inherits CALRAVEL.C308.Nodes.Devices.DeviceC308

        ''' <summary>
        ''' Last mission status known to this device. ReadStatus, ReadTempLog and a start/stop write
        ''' replace it, and CreateVars seeds it when simulating. It stays Nothing until one of these
        ''' runs, which is why MissionInProgress and MissionToDownload test for Nothing.
        ''' </summary>
        Private mStatus As CALRAVEL.C308.Nodes.Drivers.Status21New
        ''' <summary>
        ''' Samples from the last download, or from the simulation file. GetLogVar returns them
        ''' serialized to bytes under "TempLog".
        ''' </summary>
        Private mDataLog As New List(Of Single)
        ''' <summary>
        ''' Copied from NetConfig.Simulating in Init; GetLogVar reports it as "FromFile".
        ''' </summary>
        Private mFromFile As Boolean = False

		#Region " Private Methods "

        ''' <summary>
        ''' Filled only from the Description of the simulation container in CreateVars; it stays
        ''' empty for a real device.
        ''' </summary>
        Private mDescription As String = ""
        ''' <summary>
        ''' Set once in Init from the local serial-number registry. NetRequest refuses every command
        ''' while it is False.
        ''' </summary>
        Private mIsRegistered As Boolean = False

#End Region

#Region " Protected overridden methods "

#Region " Device Initialization and Termination "

        ''' <summary>
        ''' Says whether two read tasks can share one device exchange. Both must be READ or
        ''' NET_REQUEST actions, and their variables must either be equal or fall in the same group.
        ''' One group is serial number, model and connected; the other is setup params and mission
        ''' in progress. For example, SERIAL_NUMBER with MODEL returns True, while SERIAL_NUMBER
        ''' with SETUP_PARAMS falls through every Select and ends at the final Return False.
        ''' </summary>
        Protected Overrides Function ReadTasksAreLinked(task1 As CALRAVEL.Tasks.Task, task2 As CALRAVEL.Tasks.Task) As Boolean
            Select Case task1.Command.Action
                Case CALRAVEL.Tasks.TASK_ACTION.ACTION_READ, CALRAVEL.Tasks.TASK_ACTION.ACTION_NET_REQUEST
                    Select Case task2.Command.Action
                        Case CALRAVEL.Tasks.TASK_ACTION.ACTION_READ, CALRAVEL.Tasks.TASK_ACTION.ACTION_NET_REQUEST
                            ' The variable's EnumID is cast to VARS_C308; CreateVars set each
                            ' EnumID from that enum.
                            Dim var1 As VARS_C308 = CType(task1.Command.Var.Address.EnumID, VARS_C308)
                            Dim var2 As VARS_C308 = CType(task2.Command.Var.Address.EnumID, VARS_C308)
                            If var1 = var2 Then
                                Return True
                            End If
                            Select Case var1
                                ' These groups match what NetRequest does: a single read of the
                                ' serial number sets both serial and model, and a single status
                                ' read sets both setup params and mission in progress.
                                Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL, VARS_C308.VAR_DEVICE_CONNECTED
                                    Select Case var2
                                        Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL, VARS_C308.VAR_DEVICE_CONNECTED
                                            Return True
                                    End Select
                                Case VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_MISSION_INPROGRESS
                                    Select Case var2
                                        Case VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_MISSION_INPROGRESS
                                            Return True
                                    End Select
                            End Select
                        Case Else
                            Return False
                    End Select
            End Select
            Return False

        End Function

        ''' <summary>
        ''' Queues a normal-priority task on the parent's parent driver for every readable variable.
        ''' The temperature log is queued as a DOWNLOAD action rather than a READ, so NetRequest
        ''' takes it down the ReadTempLog path. Any other variable throws an undefined-variable
        ''' exception.
        ''' </summary>
        Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim task As CALRAVEL.C308.Tasks.TaskC308

            Select Case CType(var.Address.EnumID, VARS_C308)
                Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL, VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_START, VARS_C308.VAR_DEVICE_CONNECTED, VARS_C308.VAR_MISSION_INPROGRESS
                    task = New CALRAVEL.C308.Tasks.TaskC308(CALRAVEL.Tasks.TASK_ACTION.ACTION_READ, _parent.Parent.Driver, Me, var, args)
                    Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.PRIORITY_NORMAL)
                Case VARS_C308.VAR_TEMPLOG
                    task = New CALRAVEL.C308.Tasks.TaskC308(CALRAVEL.Tasks.TASK_ACTION.ACTION_DOWNLOAD, _parent.Parent.Driver, Me, var, args)
                    Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.PRIORITY_NORMAL)
                Case Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "ReadVar undefined Var")
            End Select

        End Function

        ''' <summary>
        ''' Only start, disable-clock and clear-mission can be written. Each becomes a WRITE task;
        ''' the payload stays in args and NetRequest unpacks it.
        ''' </summary>
        Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim task As CALRAVEL.C308.Tasks.TaskC308

            Select Case CType(var.Address.EnumID, VARS_C308)
                Case VARS_C308.VAR_START, VARS_C308.VAR_DISABLE_CLOCK, VARS_C308.VAR_CLEAR_MISSION
                    task = New CALRAVEL.C308.Tasks.TaskC308(CALRAVEL.Tasks.TASK_ACTION.ACTION_WRITE, _parent.Parent.Driver, Me, var, args)
                    Return TaskAdd(task, ZabutLegacy.Calcara.TASK_PRIORITY.PRIORITY_NORMAL)
                Case Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "WriteVar undefined Var")
            End Select
        End Function

        Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
        End Sub

        ''' <summary>
        ''' Carries out one queued task on the driver and pushes the results into the variables
        ''' through SetVarValueByNetRequestEx. The action picks the branch, then the variable's enum
        ''' picks the driver call. Any combination not listed here throws an undefined-variable or
        ''' undefined-action exception.
        ''' </summary>
        Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
            Dim cmd As CALRAVEL.Tasks.TaskCommand
            Dim aSerial As String
            Dim aConnected As String

            ' The registration check comes before any action, so an unregistered device can't even
            ' read its serial number.
            If Not mIsRegistered Then
                Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_UNREGISTERED_DEVICE, "Unregistered Device")
            End If

            cmd = CType(args.Command, CALRAVEL.Tasks.TaskCommand)
            Select Case cmd.Action
                Case CALRAVEL.Tasks.TASK_ACTION.ACTION_READ, CALRAVEL.Tasks.TASK_ACTION.ACTION_NET_REQUEST
                    Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                        Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL
                            aSerial = ""
                            ' Reading either serial or model does one serial read and sets both
                            ' values. The model is derived from the serial string, which is why
                            ' ReadTasksAreLinked lets these two share a task.
                            Me.ReadSerialNumber(cmd, aSerial)
                            SetVarValueByNetRequestEx(VARS_C308.VAR_SERIAL_NUMBER, aSerial)
                            SetVarValueByNetRequestEx(VARS_C308.VAR_MODEL, CALRAVEL.C308.Nodes.Drivers.C308.ButtonModelFromAddressStr(aSerial))
                        Case VARS_C308.VAR_DEVICE_CONNECTED
                            aConnected = ""

                            Me.ReadDeviceConnected(cmd, aConnected)
                            ' The connection state read by this device is pushed to every device
                            ' in the parent collection, not only to this one.
                            For Each aDev As CALRAVEL.Nodes.Devices.Device In Parent
                                aDev.SetDeviceConnected(aConnected)
                            Next
                        Case VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_MISSION_INPROGRESS
                            ' mStatus is replaced by the status just read, so MissionInProgress
                            ' and the start/stop payloads built later see the current mission.
                            Me.ReadStatus(cmd, mStatus)
                            Me.SetVarValueByNetRequestEx(VARS_C308.VAR_SETUP_PARAMS, mStatus)
                            Me.SetVarValueByNetRequestEx(VARS_C308.VAR_MISSION_INPROGRESS, mStatus.Mission.InProgress)
                        Case Else
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "undefined Var")
                    End Select
                Case CALRAVEL.Tasks.TASK_ACTION.ACTION_DOWNLOAD, CALRAVEL.Tasks.TASK_ACTION.ACTION_RESET
                    Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                        Case VARS_C308.VAR_TEMPLOG
                            ' ReadTempLog must run first because it replaces mStatus and mDataLog.
                            ' The status variables are then set from the refreshed status, and the
                            ' log variable only gets 0, since its samples were already queued as a
                            ' datalogger block.
                            Me.ReadTempLog(cmd, mStatus, mDataLog)
                            Me.SetVarValueByNetRequestEx(VARS_C308.VAR_SETUP_PARAMS, mStatus)
                            Me.SetVarValueByNetRequestEx(VARS_C308.VAR_MISSION_INPROGRESS, mStatus.Mission.InProgress)
                            Me.SetVarValueByNetRequestEx(VARS_C308.VAR_TEMPLOG, 0)
                        Case Else
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "undefined Var")
                    End Select
                Case CALRAVEL.Tasks.TASK_ACTION.ACTION_WRITE
                    Select Case CType(cmd.Var.Address.EnumID, VARS_C308)
                        Case VARS_C308.VAR_START
                            ' While simulating, a start/stop write does nothing: no driver call is
                            ' made, and neither mStatus nor VAR_START changes.
                            If Not cmd.Var.Address.NetConfig.Simulating Then
                                ' Args(0) is the object that ExecuteVarWrite deserialized from the
                                ' caller's bytes. For StartMission and StopMission that is a
                                ' two-item ArrayList: item 0 is the Boolean start flag and item 1
                                ' is the status to send, which also becomes the new mStatus.
                                Dim a = CType(cmd.Args(0), ArrayList)
                                Dim start = CBool(a(0))
                                mStatus = TryCast(a(1), CALRAVEL.C308.Nodes.Drivers.Status21New)
                                If start Then
                                    StartMissionDev(cmd, mStatus)
                                Else
                                    StopMissionDev(cmd, mStatus)
                                End If
                                Me.SetVarValueByNetRequestEx(VARS_C308.VAR_START, start)
                            End If
                        Case VARS_C308.VAR_DISABLE_CLOCK
                            ' Passes the cached mStatus to the driver; the written value itself
                            ' isn't read here.
                            DisableClock(cmd, mStatus)
                        Case VARS_C308.VAR_CLEAR_MISSION
                            ClearMission(cmd)
                        Case Else
                            Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "Net Request undefined Var")
                    End Select
                Case Else
                    Throw New CALRAVEL.Exceptions.CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.CALRAVEL_EC_SYS_UNDEFINED_VAR, "undefined Action")
            End Select

        End Sub

        ''' <summary>
        ''' Reads the device status through the setup-params request. The result is taken from the
        ''' first return argument of the same command, so the caller gets it through the ByRef
        ''' parameter.
        ''' </summary>
        Protected Sub ReadStatus(cmd As CALRAVEL.Tasks.TaskCommand, ByRef status As CALRAVEL.C308.Nodes.Drivers.Status21New)
            SimpleReadRequest(VARS_C308.VAR_SETUP_PARAMS, cmd)
            status = CType(cmd.RtnArgs(0), CALRAVEL.C308.Nodes.Drivers.Status21New)
        End Sub

        ''' <summary>
        ''' Replaces the command's arguments with VAR_START, True and the status, then makes the
        ''' driver call on that same command. StopMissionDev builds the same list with False.
        ''' </summary>
        Protected Sub StartMissionDev(cmd As CALRAVEL.Tasks.TaskCommand, status As CALRAVEL.C308.Nodes.Drivers.Status21New)
            cmd.Args.Clear()
            cmd.Args.Add(VARS_C308.VAR_START)
            cmd.Args.Add(True)
            cmd.Args.Add(status)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        End Sub

        Protected Sub StopMissionDev(cmd As CALRAVEL.Tasks.TaskCommand, status As CALRAVEL.C308.Nodes.Drivers.Status21New)
            cmd.Args.Clear()
            cmd.Args.Add(VARS_C308.VAR_START)
            cmd.Args.Add(False)
            cmd.Args.Add(status)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        End Sub

        ''' <summary>
        ''' Downloads the log. The driver gets the current status and returns the new status in
        ''' RtnArgs(0) and the samples in RtnArgs(1), both handed back through ByRef. When there is
        ''' at least one sample, they are timestamped and queued on the log variable as one
        ''' datalogger block. An empty list queues nothing.
        ''' </summary>
        Protected Sub ReadTempLog(cmd As CALRAVEL.Tasks.TaskCommand, ByRef status As CALRAVEL.C308.Nodes.Drivers.Status21New, ByRef tempLog As List(Of Single))
            cmd.Args.Clear()
            cmd.Args.Add(VARS_C308.VAR_TEMPLOG)
            cmd.Args.Add(status)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
            status = CType(cmd.RtnArgs(0), CALRAVEL.C308.Nodes.Drivers.Status21New)
            tempLog = CType(cmd.RtnArgs(1), List(Of Single))

            If tempLog.Count > 0 Then
                Dim block As StruttureDati.Datalogger.DLBlock
                Dim theTime, theFirstSampleTime As Date
                Dim deltaT As Integer

                theFirstSampleTime = status.Mission.FirstSampleDate
                ' Rate is multiplied by 60 and then added as seconds, so it is treated as minutes
                ' between samples. For example, with Rate 10, deltaT is 600, and sample i = 3 is
                ' stamped FirstSampleDate plus 1800 seconds.
                deltaT = status.Mission.Rate * 60
                block = New StruttureDati.Datalogger.DLBlock(theFirstSampleTime, deltaT)
                For i As Integer = 0 To tempLog.Count - 1
                    theTime = theFirstSampleTime.AddSeconds(i * deltaT)
                    block.Enqueue(New StruttureDati.Datalogger.DLEntry(theTime, tempLog(i)))
                Next
                ' The block goes through the internal iVarToDriver interface of the variable,
                ' which CreateVars registered with DataloggerSupported on.
                CType(_vars.ItemFromID(VARS_C308.VAR_TEMPLOG), CALRAVEL.Vars.Internal.iVarToDriver).EnqueueDataLoggerBlock(block)
            End If

        End Sub

        ''' <summary>
        ''' Sends VAR_DISABLE_CLOCK and the given status as the command's only arguments.
        ''' </summary>
        Protected Sub DisableClock(cmd As CALRAVEL.Tasks.TaskCommand, status As CALRAVEL.C308.Nodes.Drivers.Status21New)
            cmd.Args.Clear()
            cmd.Args.Add(VARS_C308.VAR_DISABLE_CLOCK)
            cmd.Args.Add(status)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        End Sub

        ''' <summary>
        ''' Sends only the VAR_CLEAR_MISSION marker. Whatever value the caller wrote (an empty
        ''' ArrayList from ClearMemory) is cleared away first.
        ''' </summary>
        Protected Sub ClearMission(cmd As CALRAVEL.Tasks.TaskCommand)
            cmd.Args.Clear()
            cmd.Args.Add(VARS_C308.VAR_CLEAR_MISSION)
            cmd.DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
        End Sub

        ''' <summary>
        ''' Returns Nothing, so no client listener is created for this device whatever port config
        ''' is passed.
        ''' </summary>
        Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As CALRAVEL.Nodes.Devices.DeviceClientListener
            Return Nothing
        End Function

        Protected Overrides ReadOnly Property DeviceWindowInstance() As CALRAVEL.Nodes.Devices.iDeviceWindow
            Get
                Dim fDev As CALRAVEL.Nodes.Devices.iDeviceWindow
                ' Loads the B21 window by type name from the UI wrapper library and initializes it
                ' with this device in both device roles and an empty string.
                fDev = LoadWindow("CALRAVEL.C308.UI.WrapperLib.dll", "fC308B21")
                fDev.Init("", Me, Me)
                Return fDev
            End Get
        End Property

#End Region

#End Region

#Region " Public Methods "

#Region " Direct access to the properties of the Nodes.Devices but not available in the iDeviceService interface"

        ''' <summary>
        ''' Gives direct access to device state by name. The log and status are turned into byte
        ''' arrays with BinSerializeEx, and the serial number is the device Address. An unknown name
        ''' returns Nothing.
        ''' </summary>
        Public Overrides Function GetLogVar(Name As String) As Object
            Dim res As Object = Nothing

            Select Case Name
                Case "FromFile"
                    res = mFromFile
                    Exit Select
                Case "SerialNumber"
                    res = Address
                    Exit Select
                Case "TempLog"
                    res = ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(mDataLog)
                    Exit Select
                Case "FileStatus"
                    res = ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(mStatus)
                    Exit Select
                Case "Description"
                    res = mDescription
                    Exit Select
                Case "IsRegistered"
                    res = mIsRegistered
                    Exit Select
            End Select
            Return res
        End Function

        Public Overrides Sub SetLogVar(Name As String, Value As Object)

        End Sub

#End Region

#Region " iDeviceService "

#Region " Direct access to the Vars "

        ''' <summary>
        ''' Reads one property of a readable variable, looking it up by the enum-name ID that
        ''' CreateVars gave it. The setup-params value is serialized to bytes; every other value is
        ''' returned as is. Writable-only variables, unknown property names and any exception (such
        ''' as a missing variable name) all yield Nothing.
        ''' </summary>
        Public Overrides Function GetVarProp(VarName As String, PropName As String) As Object
            Dim theVar As CALRAVEL.Vars.Var
            Dim res As Object

            Try
                theVar = Vars.ItemFromID(VarName)
                Select Case CType(theVar.Address.EnumID, VARS_C308)
                    Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL, VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_TEMPLOG, VARS_C308.VAR_MISSION_INPROGRESS
                        Select Case PropName
                            Case "VarMon"
                                ' VarMon is converted with CShort, so callers receive a Short.
                                res = CShort(theVar.VarMon)
                            Case "Value"
                                Select Case CType(theVar.Address.EnumID, VARS_C308)
                                    Case VARS_C308.VAR_SETUP_PARAMS
                                        res = ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(theVar.Value)
                                    Case Else
                                        res = theVar.Value
                                End Select
                            Case "PolledValueAcquired"
                                res = theVar.PolledValueAcquired
                            Case "Interval"
                                res = theVar.Interval
                            Case "ValueIsValid"
                                res = theVar.ValueIsValid
                            Case Else
                                res = Nothing
                        End Select
                    Case Else
                        res = Nothing
                End Select
            Catch ex As Exception
                res = Nothing
            End Try

            Return res
        End Function

        Public Overrides Sub SetVarProp(VarName As String, PropName As String, Value As Object)

        End Sub

        ''' <summary>
        ''' Starts an asynchronous read through the variable, which comes back to ReadVar. A name
        ''' outside the readable set returns Nothing without reading. A name that doesn't exist
        ''' fails in ItemFromID, since there is no Try here.
        ''' </summary>
        Public Overrides Function ExecuteVarRead(VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim theVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
            Select Case CType(theVar.Address.EnumID, VARS_C308)
                Case VARS_C308.VAR_SERIAL_NUMBER, VARS_C308.VAR_MODEL, VARS_C308.VAR_SETUP_PARAMS, VARS_C308.VAR_TEMPLOG, VARS_C308.VAR_MISSION_INPROGRESS
                    Return theVar.Read(New System.Collections.ArrayList)
                Case Else
                    Return Nothing
            End Select

        End Function

        ''' <summary>
        ''' Starts an asynchronous write, wrapping the value in the single-item args list that
        ''' NetRequest expects. VAR_START and VAR_DISABLE_CLOCK must be given serialized byte
        ''' arrays, which are deserialized here. VAR_CLEAR_MISSION passes its value through
        ''' unchanged. Other names return Nothing.
        ''' </summary>
        Public Overrides Function ExecuteVarWrite(VarName As String, Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim theVar As CALRAVEL.Vars.Var = Vars.ItemFromID(VarName)
            Select Case CType(theVar.Address.EnumID, VARS_C308)
                Case VARS_C308.VAR_START, VARS_C308.VAR_CLEAR_MISSION
                    Dim args As New ArrayList()
                    Select Case CType(theVar.Address.EnumID, VARS_C308)
                        Case VARS_C308.VAR_START
                            args.Add(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(CType(Value, Byte())))
                        Case Else
                            args.Add(Value)
                    End Select
                    Return theVar.Write(args)
                Case VARS_C308.VAR_DISABLE_CLOCK
                    Dim args As New ArrayList()
                    args.Add(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(CType(Value, Byte())))
                    Return theVar.Write(args)
                Case Else
                    Return Nothing
            End Select
        End Function

#End Region

#Region " Direct access to the Drivers of the Nodes.Devices "

        ''' <summary>
        ''' The args parameter is ignored. The payload is always True plus the cached mStatus,
        ''' serialized so that ExecuteVarWrite can deserialize it back into the ArrayList that
        ''' NetRequest reads.
        ''' </summary>
        Public Overrides Function StartMission(args As Object) As ZabutLegacy.Calcara.TaskAsyncResult
            Dim argsArray As New ArrayList()
            argsArray.Add(True)
            argsArray.Add(mStatus)
            Return Me.ExecuteVarWrite("VAR_START", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(argsArray))
        End Function

        ''' <summary>
        ''' Same payload as StartMission with the flag set to False. The cached mStatus is sent as
        ''' well and, after the write, stored again.
        ''' </summary>
        Public Overrides Function StopMission() As ZabutLegacy.Calcara.TaskAsyncResult
            Dim argsArray As New ArrayList
            argsArray.Add(False)
            argsArray.Add(mStatus)
            Return Me.ExecuteVarWrite("VAR_START", ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(argsArray))
        End Function

        ''' <summary>
        ''' Returns the pending read of VAR_SETUP_PARAMS. In NetRequest that read also refreshes
        ''' mStatus and the mission-in-progress variable.
        ''' </summary>
        Public Overrides Function ReadMissionStatus() As ZabutLegacy.Calcara.TaskAsyncResult
            Return ExecuteVarRead("VAR_SETUP_PARAMS")
        End Function

        ''' <summary>
        ''' Answered from the cached status only, without asking the device; with no status yet it
        ''' returns False.
        ''' </summary>
        Public Overrides Function MissionInProgress() As Boolean
            If mStatus Is Nothing Then
                Return False
            Else
                Return mStatus.Mission.InProgress
            End If
        End Function

        ''' <summary>
        ''' A mission counts as downloadable when the cached status reports more than zero mission
        ''' samples; with no status it returns False.
        ''' </summary>
        Public Overrides Function MissionToDownload() As Boolean
            If mStatus Is Nothing Then
                Return False
            Else
                Return mStatus.Mission.MissionSamples > 0
            End If
        End Function

        ''' <summary>
        ''' The empty ArrayList is only a placeholder value, because ClearMission builds its own
        ''' arguments.
        ''' </summary>
        Public Overrides Function ClearMemory() As ZabutLegacy.Calcara.TaskAsyncResult
            Return ExecuteVarWrite("VAR_CLEAR_MISSION", New ArrayList())
        End Function

#End Region

#End Region

#Region " Init and Terminate "

        ''' <summary>
        ''' Registers the device variables with _vars by reusing one address object, changing ID and
        ''' EnumID before each Add. Every variable gets the driver's default short-operation
        ''' protocol config. Some are also given value behaviours, such as NOREAD for command-only
        ''' variables or NOWRITE for the log. The IDs are the enum names, which ExecuteVarRead and
        ''' GetVarProp use for lookup.
        ''' </summary>
        Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
            Dim theVar As CALRAVEL.Vars.Var
            Dim varConfig As CALRAVEL.Vars.VarConfig
            Dim protCfg As CALRAVEL.Nodes.Drivers.ProtocolConfig
            Dim protCfgLong As CALRAVEL.Nodes.Drivers.ProtocolConfig

            With Parent.Parent.Driver
                protCfg = .DefaultShortOperation
                ' protCfgLong is fetched here, but every variable below copies only protCfg.
                protCfgLong = .DefaultLongOperation

                varConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = varConfig
                TheVarAddress.ID = VARS_C308.VAR_SERIAL_NUMBER.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_SERIAL_NUMBER)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)

                TheVarAddress.ID = VARS_C308.VAR_MODEL.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_MODEL)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)

                TheVarAddress.ID = VARS_C308.VAR_SETUP_PARAMS.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_SETUP_PARAMS)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)
                ' Setup params is flagged to be read after a write, and the start, disable-clock
                ' and clear-mission commands are NOREAD, which fits their having no read path in
                ' ReadVar.
                CType(theVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_R_AFTER_W Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_AFTER_W)

                ' Start Mission
                TheVarAddress.ID = VARS_C308.VAR_START.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_START)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)
                CType(theVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_NOREAD Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_AFTER_W)

                ' Read Log
                varConfig.DataloggerSupported = True
                ' varConfig isn't reset after this point, so the log variable and every variable
                ' added after it carry DataloggerSupported = True.
                TheVarAddress.VarConfig = varConfig

                TheVarAddress.ID = VARS_C308.VAR_TEMPLOG.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_TEMPLOG)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)
                CType(theVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_NOWRITE Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_AFTER_W)

                TheVarAddress.ID = VARS_C308.VAR_DISABLE_CLOCK.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_DISABLE_CLOCK)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)
                CType(theVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_NOREAD Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_AFTER_W)

                TheVarAddress.ID = VARS_C308.VAR_DEVICE_CONNECTED.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_DEVICE_CONNECTED)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)

                TheVarAddress.ID = VARS_C308.VAR_MISSION_INPROGRESS.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_MISSION_INPROGRESS)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)

                TheVarAddress.ID = VARS_C308.VAR_CLEAR_MISSION.ToString()
                TheVarAddress.EnumID = CInt(VARS_C308.VAR_CLEAR_MISSION)
                theVar = _vars.Add(Me, TheVarAddress)
                theVar.ProtocolConfig.GetValuesFrom(protCfg)
                CType(theVar, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_NOREAD Or CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VALUE_BEHAVIOUR_AFTER_W)

                ' CUSTOM
                If TheVarAddress.NetConfig.Simulating Then
                    If Me.mStatus Is Nothing Then
                        Me.mStatus = New CALRAVEL.C308.Nodes.Drivers.Status21New()
                    End If
                    Try
                        Try
                            ' The newer container format is tried first. Its status type matches
                            ' mStatus, so the whole Mission is assigned in one step. The RTC date
                            ' is set to the current time rather than taken from the file.
                            Dim c308B21 = New ButtonContainer21New()
                            c308B21 = CType(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(My.Computer.FileSystem.ReadAllBytes(TheVarAddress.NetConfig.SimulatingSettings)), ButtonContainer21New)
                            mDataLog = c308B21.LogData
                            ' Init the Device status
                            Me.mStatus.Mission = c308B21.StatusData.Mission
                            Me.mStatus.RTCDate = Now()

                            mDescription = c308B21.Description


                        Catch ex101 As Exception
                            ' If the newer format fails to deserialize or cast, the file is read
                            ' again as the older container. Its Status21 is a different type, so
                            ' each mission field is copied one at a time.
                            Dim container As New ButtonContainer21

                            container = CType(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(My.Computer.FileSystem.ReadAllBytes(TheVarAddress.NetConfig.SimulatingSettings)), ButtonContainer21)
                            mDataLog = container.LogData
                            ' Init the Device status
                            Me.mStatus.Mission.Delay = container.StatusData.Mission.Delay
                            Me.mStatus.Mission.FirstSampleDate = container.StatusData.Mission.FirstSampleDate
                            Me.mStatus.Mission.HighTemp = container.StatusData.Mission.HighTemp
                            Me.mStatus.Mission.LowTemp = container.StatusData.Mission.LowTemp
                            Me.mStatus.Mission.MissionSamples = container.StatusData.Mission.MissionSamples
                            Me.mStatus.Mission.InProgress = container.StatusData.Mission.InProgress
                            Me.mStatus.Mission.Rate = container.StatusData.Mission.Rate
                            Me.mStatus.Mission.Rollover = container.StatusData.Mission.Rollover
                            Me.mStatus.Mission.RolloverOccurred = container.StatusData.Mission.RolloverOccurred
                            Me.mStatus.RTCDate = Now()

                            mDescription = container.Description

                        End Try
                    Catch ex As Exception

                    End Try
                End If


            End With

        End Sub

        ''' <summary>
        ''' Device type, model and origin are set before InitBase runs. mFromFile is read from the
        ''' simulating flag here, and registration is checked against the Address after InitBase.
        ''' </summary>
        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
            Me._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_C308
            Me._deviceModel = DEVICE_MODEL_C308.DM_C308_B21.ToString()
            Me._enumDeviceModel = DEVICE_MODEL_C308.DM_C308_B21
            Me._deviceOrigin = DEVICE_ORIGIN_C308.DO_FIELD.ToString()

            Dim netCfg As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig
            TheVarAddress.NetConfig = netCfg
            Me.mFromFile = TheVarAddress.NetConfig.Simulating

            Me.InitBase(TheParent, TheVarAddress)
            Me.Name = "C308 Temp device " & TheVarAddress.FullFriendlyAddress

            Me.mIsRegistered = Me.IsSerialNumberLocallyRegistered(Me.Address)
        End Sub

        Protected Overrides Sub Terminate()

        End Sub

#End Region

#End Region

    End Class

    ''' <summary>
    ''' Older serialized status layout, read only by the fallback branch of CreateVars; its Mission
    ''' is created on construction.
    ''' </summary>
    <System.Serializable()> _
    Public Class Status21
        Public Mission As New MissionData21

        Public RTCDate As Date
    End Class

    ''' <summary>
    ''' Mission fields of the older layout. CreateVars copies Delay, FirstSampleDate, High/LowTemp,
    ''' MissionSamples, InProgress, Rate, Rollover and RolloverOccurred; the other fields aren't
    ''' copied.
    ''' </summary>
    <System.Serializable()> _
    Public Class MissionData21
        Public InProgress As Boolean
        Public MyDate As Date
        Public FirstSampleDate As Date
        Public MissionSamples As Integer
        Public TotMissionSamples As Integer
        Public TotDeviceSamples As Integer
        Public MaxSamples As Integer
        Public RolloverOccurred As Boolean
        Public Rate As Short
        Public Delay As Integer
        Public Rollover As Boolean
        Public TimeSync As Boolean
        Public HighTemp As Short
        Public LowTemp As Short
    End Class

    ''' <summary>
    ''' Newer simulation-file container; its StatusData has the same type as mStatus, so CreateVars
    ''' can take its Mission directly.
    ''' </summary>
    <System.Serializable()> _
    Public Class ButtonContainer21New
        Public SerialNumber As String = ""
        Public Description As String = ""
        Public StatusData As New CALRAVEL.C308.Nodes.Drivers.Status21New
        Public LogData As New List(Of Single)
    End Class

    ''' <summary>
    ''' Older simulation-file container, tried in CreateVars only after the newer one fails to
    ''' deserialize or cast.
    ''' </summary>
    <System.Serializable()> _
    Public Class ButtonContainer21
        Public SerialNumber As String = ""
        Public Description As String = ""
        Public StatusData As New Status21
        Public LogData As New List(Of Single)
    End Class

End Namespace
