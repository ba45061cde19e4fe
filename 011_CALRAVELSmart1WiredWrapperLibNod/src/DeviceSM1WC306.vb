' Drives a wired C306 device on top of the C309 device class. It declares the device's variables,
' turns variable reads and writes into queued TaskSM1W tasks, and services those tasks in
' NetRequest by talking to the driver. Control flows from ReadVar or WriteVar, which accept only a
' fixed set of variable IDs and queue a task, to NetRequest, which runs the matching read or write
' helper and publishes the result with SetVarValueByNetRequestEx. ReadMission and WriteMission
' convert a MissionParams object to and from a 127-byte block made of four 20-byte channel
' records, then name fields and two flag bytes. GetVarProp, ExecuteVarRead and ExecuteVarWrite
' give access by variable name, and they exchange structured values as serialized bytes.
Imports CommonSM1W
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Vars.C309GPRS
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Vars.C306
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars

Imports System.Threading
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL
Imports ZabutLegacy.Adranon

Imports ZabutLegacy.Calcara

Imports ZabutLegacy.Castiddana

''' <summary>
''' Inherits device behaviour from DeviceSM1WC309 and overrides the variable set, the read/write
''' dispatch, the mission block codec and the model identity for the C306.
''' </summary>
Public Class DeviceSM1WC306
    Inherits DeviceSM1WC309

#Region "Overrides Methods"

    ''' <summary>
    ''' Queues a read at normal priority on the driver two levels up the parent chain and returns
    ''' the async result from TaskAdd. Plain variables use TASK_ACTION.READ. The datalogger channel
    ''' uses READ_STORED, so NetRequest routes it to the stored-data branch. Write-only IDs such as
    ''' VAR_CALIBRATION_PARAMS, and any other ID outside these cases, throw
    ''' ASYNCRESULT_VAR_UNDIFINED instead of returning.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim [task] As TaskSM1W
        Dim asr As ZabutLegacy.Calcara.TaskAsyncResult
        Select Case [var].Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_VALUE, VARS_SM1W.VAR_MISSION_PROPERTIES
                [task] = New TaskSM1W(TASK_ACTION.READ, Me._parent.Parent.Driver, Me, [var], args)
                asr = MyBase.TaskAdd([task], TASK_PRIORITY.NORMAL)

            Case VARS_SM1W.VAR_DL_CHANNEL1
                [task] = New TaskSM1W(TASK_ACTION.READ_STORED, Me._parent.Parent.Driver, Me, [var], args)
                asr = MyBase.TaskAdd([task], TASK_PRIORITY.NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "ReadVar undefined Var")
        End Select

        Return asr

    End Function

    ''' <summary>
    ''' Queues a TASK_ACTION.WRITE task at normal priority. The args list carries the value to write
    ''' and reaches NetRequest as cmd.Args. Read-only IDs such as VAR_FIRMWARE_VERSION,
    ''' VAR_ANALOG_INPUT and VAR_DL_CHANNEL1 throw ASYNCRESULT_VAR_UNDIFINED.
    ''' </summary>
    Protected Overrides Function WriteVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim asr As ZabutLegacy.Calcara.TaskAsyncResult
        Dim [task] As TaskSM1W

        Select Case [var].Address.EnumID
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_DL_RESET_EEPROM, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_MISSION_PROPERTIES
                [task] = New TaskSM1W(TASK_ACTION.WRITE, Me._parent.Parent.Driver, Me, [var], args)
                asr = MyBase.TaskAdd([task], TASK_PRIORITY.NORMAL)

            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "WriteVar - invalid variable")
        End Select

        Return asr
    End Function

    ''' <summary>
    ''' Registers the device's variables in _vars. TheVarAddress serves as a template whose ID and
    ''' EnumID are overwritten before each Add. Each variable copies its protocol settings from the
    ''' driver's DefaultShortOperation through GetValuesFrom.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Dim VC As VarConfig = Nothing

        Dim drv As Driver = Me.Parent.Parent.Driver
        Dim PC As ProtocolConfig = drv.DefaultShortOperation
        Dim PLC As ProtocolConfig = drv.DefaultLongOperation

        ' DTR and RTS are switched on for the port before any variable is created. Assigning the
        ' config back keeps the change whether NetConfig is a structure or a class.
        Dim myNetConfig As NetConfig = TheVarAddress.NetConfig
        With myNetConfig
            With .Port
                .DTREnabled = True
                .RTSEnabled = True
            End With
        End With
        TheVarAddress.NetConfig = myNetConfig


        ' In simulation only three simulated analog variables are created, and only the
        ' calibration one is marked PERMANENT_VALUE. The method returns here, so none of the real
        ' variables exist in that mode.
        If TheVarAddress.NetConfig.Simulating Then
            VC.DataloggerSupported = False
            TheVarAddress.VarConfig = (VC)
            Dim v_simulate As CALRAVEL.Simulate.Vars.SimVarAnalog = Nothing
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            v_simulate = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, (TheVarAddress))
            v_simulate.ProtocolConfig.GetValuesFrom((PC))
            _vars.Add((v_simulate))
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            v_simulate = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, (TheVarAddress))
            v_simulate.ProtocolConfig.GetValuesFrom((PC))
            _vars.Add((v_simulate))
            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            v_simulate = New CALRAVEL.Simulate.Vars.SimVarAnalog(Me, (TheVarAddress))
            v_simulate.ProtocolConfig.GetValuesFrom((PC))
            _vars.Add((v_simulate))
            CType(v_simulate, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour((CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE))
            Exit Sub
        Else
            ' Every variable before the datalogger channel is created with DataloggerSupported set
            ' to False. The flag is switched on only just before VAR_DL_CHANNEL1.
            VC.DataloggerSupported = False
            TheVarAddress.VarConfig = (VC)

            Dim v As CALRAVEL.Vars.Var = Nothing

            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))

            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            ' Value behaviours are set per variable through iVarToDriver. VAR_FIRMWARE_VERSION and
            ' VAR_ANALOG_INPUT get no call and keep whatever behaviour they were created with.
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TIME.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TIME
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))

            TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            ' The setup block is the only variable marked STATIC_VALUE.
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.STATIC_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            ' Calibration is the only variable marked VAR_TO_DRIVER. NetRequest handles it only as
            ' a write, through WriteCalibration.
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.VAR_TO_DRIVER)

            TheVarAddress.ID = VARS_SM1W.VAR_AVVIO.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_AVVIO
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_TRIGGERTIME.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_TRIGGERTIME
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_DL_RESET_EEPROM.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_RESET_EEPROM
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_VALUE.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_VALUE
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            TheVarAddress.ID = VARS_SM1W.VAR_MISSION_PROPERTIES.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_MISSION_PROPERTIES
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.PERMANENT_VALUE)

            ' Order matters: this block must stay last. VC is shared, and from here on
            ' DataloggerSupported is True, so any variable added after it would also be flagged as
            ' a datalogger.
            VC.DataloggerSupported = True
            TheVarAddress.VarConfig = (VC)
            TheVarAddress.ID = VARS_SM1W.VAR_DL_CHANNEL1.ToString()
            TheVarAddress.EnumID = VARS_SM1W.VAR_DL_CHANNEL1
            v = _vars.Add((Me), (TheVarAddress))
            v.ProtocolConfig.GetValuesFrom((PC))
            CType(v, CALRAVEL.Vars.Internal.iVarToDriver).SetVarValueBehaviour(CALRAVEL.Vars.VAR_VALUE_BEHAVIOUR.DATALOGGER_VALUE)
        End If

    End Sub


    ''' <summary>
    ''' Runs on the task side. It checks the command's action and variable ID, performs the device
    ''' exchange through the inherited or local helper, then stores the result with
    ''' SetVarValueByNetRequestEx. An unknown variable or action throws ASYNCRESULT_VAR_UNDIFINED
    ''' rather than finishing quietly.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As TaskCommandEventArgs)
        Dim cmd As CALRAVEL.Tasks.TaskCommand = CType(args.Command, CALRAVEL.Tasks.TaskCommand)

        Select Case cmd.Action
            Case TASK_ACTION.READ, TASK_ACTION.READ_RTPARAMS

                Dim enumVar1 As VARS_SM1W = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                Select Case enumVar1

                    Case VARS_SM1W.VAR_MODEL
                        Dim value As String = String.Empty
                        ReadModel(cmd, value)
                        Me.SetVarValueByNetRequestEx(cmd.Var, value)

                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim value As String = String.Empty
                        ReadFirmware(cmd, value)
                        Me.SetVarValueByNetRequestEx(cmd.Var, value)

                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim value As String = String.Empty
                        ReadSerialNumber(cmd, value)
                        Me.SetVarValueByNetRequestEx(cmd.Var, value)

                    Case VARS_SM1W.VAR_ANALOG_INPUT
                        ' The value is the reply's bytes as the device sends them.
                        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
                        Me.SetVarValueByNetRequestEx(cmd.Var, cmd.RtnArgs(0))

                    Case VARS_SM1W.VAR_DL_TIME
                        Dim value As DateTime
                        ReadDLTime(cmd, value)
                        Me.SetVarValueByNetRequestEx(cmd.Var, value)

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        ' When simulating, this and the structured reads below do nothing, and the
                        ' variable keeps its current value. Otherwise the existing value object is
                        ' handed to ReadSetup and then published. A fresh object is made only when
                        ' the variable holds nothing of that type.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim value As SetupParams = TryCast(cmd.Var.Value, SetupParams)
                            If value Is Nothing Then
                                value = New SetupParams
                            End If
                            ReadSetup(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, value)
                            Exit Sub
                        End If

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' The trigger-time variable holds a c309SetupTable, read by ReadTab.
                            ' It is reused or created the same way as the setup block.
                            Dim value As c309SetupTable = TryCast(cmd.Var.Value, c309SetupTable)
                            If value Is Nothing Then
                                value = New c309SetupTable
                            End If
                            ReadTab(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_DL_TRIGGERTIME, value)
                            Exit Sub
                        End If

                    Case VARS_SM1W.VAR_VALUE
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim value As Single
                            ReadCJ(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_VALUE, value)
                            Exit Sub
                        End If

                    Case VARS_SM1W.VAR_MISSION_PROPERTIES
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' The mission object already held by the variable is passed to
                            ' ReadMission, which overwrites its channel and name fields in place
                            ' before it is published.
                            Dim value As MissionParams = TryCast(cmd.Var.Value, MissionParams)
                            If value Is Nothing Then
                                value = New MissionParams
                            End If
                            ReadMission(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_PROPERTIES, value)
                            Exit Sub
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "undefined Var")
                End Select

            Case TASK_ACTION.READ_STORED, TASK_ACTION.READ_DLOGGER
                Dim var As VARS_SM1W = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                Select Case var
                    Case VARS_SM1W.VAR_DL_CHANNEL1

                        ' The first stored-data request sets VarIDDL to its variable ID. Every
                        ' later request for a different ID returns without reading, until
                        ' _FirstTime is set again.
                        If _FirstTime Then
                            _FirstTime = False
                            VarIDDL = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                        Else
                            If VarIDDL <> cmd.Var.Address.EnumID Then
                                Exit Sub
                            End If
                        End If

                        ReadDataloggerTemp(cmd)

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "undefined Var")
                End Select
            Case TASK_ACTION.WRITE
                Dim var As VARS_SM1W = CType(cmd.Var.Address.EnumID, VARS_SM1W)
                Select Case var
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        ' Writes in simulation are skipped for serial number, setup and mission.
                        ' The other write cases below reach the device whatever Simulating says.
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            ' The first argument goes through ToString, so any object is accepted
                            ' as a serial number.
                            Dim value As String = CType(cmd.Args(0).ToString, String)
                            WriteSerialNumber(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, value)
                            Exit Sub
                        End If

                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim value As SetupParams = TryCast(cmd.Args(0), SetupParams)
                            WriteSetup(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, value)
                            Exit Sub
                        End If
                    Case VARS_SM1W.VAR_DL_TIME
                        ' CType throws if the first argument is not a DateTime. The converted
                        ' value is what WriteDLTime sends and what gets published.
                        Dim value As DateTime = CType(cmd.Args(0), DateTime)
                        WriteDLTime(value, cmd)
                        Me.SetVarValueByNetRequestEx(cmd.Var, value)
                        Exit Sub

                    ' Unlike the other writes, the reset, calibration and trigger-time branches do
                    ' not call SetVarValueByNetRequestEx here.
                    Case VARS_SM1W.VAR_DL_RESET_EEPROM
                        RestartEeprom(cmd)

                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        WriteCalibration(cmd)
                        Exit Sub

                    Case VARS_SM1W.VAR_AVVIO
                        ' CType throws if the argument cannot be converted to Integer. The
                        ' converted number is the one written and published.
                        Dim value As Integer = CType(cmd.Args(0), Integer)
                        WriteAvvio(cmd, value)
                        Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_AVVIO, value)

                    Case VARS_SM1W.VAR_DL_TRIGGERTIME
                        Dim value As c309SetupTable = TryCast(cmd.Args(0), c309SetupTable)
                        WriteDLTriggerTime(value, cmd) ' possibile settaggio start time !!!!!

                    Case VARS_SM1W.VAR_MISSION_PROPERTIES
                        If Not cmd.Var.Address.NetConfig.Simulating Then
                            Dim value As MissionParams = TryCast(cmd.Args(0), MissionParams)
                            WriteMission(cmd, value)
                            Me.SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_PROPERTIES, value)
                            Exit Sub
                        End If

                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "Net Request undefined Var")
                End Select

            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ASYNCRESULT_VAR_UNDIFINED, "undefined Action")

        End Select

    End Sub


    ''' <summary>
    ''' Requests the mission block with the command from ReadCommands, sends it through
    ''' cmd.DriverRequest, and decodes the Byte() in RtnArgs(0) into the given MissionParams. The
    ''' reply must hold at least 127 bytes (indices 0 to 126), or an IndexOutOfRangeException stops
    ''' the decoding partway.
    ''' </summary>
    Protected Sub ReadMission(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal mission As MissionParams)
        Dim v1 As VARS_SM1W = VARS_SM1W.VAR_MISSION_PROPERTIES
        cmd.Args.Clear()
        cmd.Args.Add(ReadCommands(v1))
        cmd.DriverRequest(New TaskCommandEventArgs(cmd))
        Dim temp() As Byte = CType(cmd.RtnArgs(0), Byte())

        ' bzero per ogni canale
        Dim bzero As Byte
        Dim descrizione(9) As Byte
        Dim HLalarm As Byte

        Dim Hvalue(4) As Byte
        Dim Lvalue(4) As Byte

        ' memoria di massa
        Dim targa As Byte
        Dim autoscrool As Byte

        ' decodifica canali
        Dim ch As Integer = 0
        ' Each channel record is 20 bytes and starts at ch*20. Byte 0 is enable, bytes 1-10 the
        ' description, byte 11 the alarm flags, 12-15 the high alarm and 16-19 the low alarm.
        ' Channel 2, for example, starts at 40, its flags sit at 51 and its low alarm at 56-59.
        For ch = 0 To 3
            mission.channels(ch).description = ""
            bzero = temp((ch * 5 * 4) + 0)
            For i = 0 To 9
                descrizione(i) = temp((ch * 5 * 4) + (1 + i))
                ' Chr is applied to every byte, so padding bytes become part of the description.
                ' Nothing is trimmed.
                mission.channels(ch).description += Chr(descrizione(i))
            Next
            HLalarm = temp((ch * 5 * 4) + (1 + 10))
            For k = 0 To 3
                Hvalue(k) = temp((ch * 5 * 4) + (1 + 10 + 1 + k))
                Lvalue(k) = temp((ch * 5 * 4) + (1 + 10 + 1 + k + 4))
            Next

            ' Only a value of exactly 1 enables the channel. The alarm byte reads 1 as high, 2 as
            ' low and 3 as both, so any other value, such as 0 or 4, leaves both alarms off.
            mission.channels(ch).enabled = (bzero = 1)
            mission.channels(ch).H_alarm_enabled = (HLalarm = 1) Or (HLalarm = 3)
            mission.channels(ch).L_alarm_enabled = (HLalarm = 2) Or (HLalarm = 3)

            ' Each alarm is four bytes in the device's float format, converted to Single by
            ' PicFloattoPC.
            mission.channels(ch).H_alarm = PicFloattoPC(Hvalue)
            mission.channels(ch).L_alarm = PicFloattoPC(Lvalue)
        Next


        ' decodifica memoria di massa:
        Dim targanome(9) As Byte
        Dim ditta(14) As Byte
        Dim autista(19) As Byte
        mission.targa = ""
        mission.autista = ""
        mission.ditta = ""
        Dim itarganame As Integer
        ' After the channel records (bytes 0-79) come fixed-width text fields: targa at 80-89,
        ' ditta at 90-104 and autista at 105-124. Each is read byte by byte with Chr and not
        ' trimmed.
        For itarganame = 0 To 9
            targanome(itarganame) = temp(80 + itarganame)
            mission.targa += Chr(targanome(itarganame))
        Next
        Dim idittaname As Integer
        For idittaname = 0 To 14
            ditta(idittaname) = temp(90 + idittaname)
            mission.ditta += Chr(ditta(idittaname))
        Next
        Dim iautistaname As Integer
        For iautistaname = 0 To 19
            autista(iautistaname) = temp(105 + iautistaname)
            mission.autista += Chr(autista(iautistaname))
        Next

        ' Byte 125 carries three enable bits, tested by parity and shifted down: bit 0 targa, bit
        ' 1 ditta, bit 2 autista. A value of 5 (binary 101) enables targa and autista but not
        ' ditta. Byte 126 reads 1 as autoscrool, 2 as allert and 3 as both.
        targa = temp(80 + 10 + 15 + 20)
        autoscrool = temp(80 + 10 + 15 + 20 + 1)
        mission.targa_enable = targa Mod 2 = 1
        targa = targa >> 1
        mission.ditta_enable = targa Mod 2 = 1
        targa = targa >> 1
        mission.autista_enable = targa Mod 2 = 1
        'allert
        mission.autoscrool = (autoscrool = 1) Or (autoscrool = 3)
        mission.allert = (autoscrool = 2) Or (autoscrool = 3)

    End Sub

    ''' <summary>
    ''' Builds the same 127-byte layout that ReadMission decodes. It sends the block as the second
    ''' argument after the write command from WriteCommands, using the protocol settings of the
    ''' registered mission variable. Every text field must be at least as long as its slot: 10
    ''' characters for each description and for targa, 15 for ditta, 20 for autista. A shorter field
    ''' makes Substring or indexing throw before anything is sent, and longer text is cut to the
    ''' slot.
    ''' </summary>
    Protected Sub WriteMission(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal mission As MissionParams)
        Dim v1 As VARS_SM1W = VARS_SM1W.VAR_MISSION_PROPERTIES
        Dim e1 As New TaskCommandEventArgs(cmd)

        Dim temp(126) As Byte

        ' bzero per ogni canale
        Dim bzero As Byte
        Dim descrizione(9) As Byte
        Dim HLalarm As Byte

        Dim Hvalue(4) As Byte
        Dim Lvalue(4) As Byte

        ' memoria di massa
        Dim targa As Byte
        Dim autoscrool As Byte

        ' codifica canali
        Dim ch As Integer = 0
        For ch = 0 To 3
            If mission.channels(ch).enabled Then
                bzero = 1
            Else
                bzero = 0
            End If

            ' The alarm byte is rebuilt from zero: high adds 1 and low adds 2. Both enabled gives
            ' 3, one of the values ReadMission accepts.
            HLalarm = 0

            If mission.channels(ch).H_alarm_enabled Then
                HLalarm = 1
            End If
            If mission.channels(ch).L_alarm_enabled Then
                HLalarm = HLalarm + 2
            End If

            ' SinglePCtoPicFloat fills the arrays in the device float format. Only the first four
            ' bytes of each are copied into the block.
            SinglePCtoPicFloat(mission.channels(ch).H_alarm, Hvalue)
            SinglePCtoPicFloat(mission.channels(ch).L_alarm, Lvalue)

            temp((ch * 5 * 4) + 0) = bzero
            For i = 0 To 9
                descrizione(i) = Asc(mission.channels(ch).description.Substring(i, 1))
                temp((ch * 5 * 4) + (1 + i)) = descrizione(i)
            Next
            temp((ch * 5 * 4) + (1 + 10)) = HLalarm
            For k = 0 To 3
                temp((ch * 5 * 4) + (1 + 10 + 1 + k)) = Hvalue(k)
                temp((ch * 5 * 4) + (1 + 10 + 1 + k + 4)) = Lvalue(k)
            Next
        Next

        ' codifica memoria di massa:
        Dim targanome(9) As Byte
        Dim ditta(14) As Byte
        Dim autista(19) As Byte

        Dim itarganame As Integer
        For itarganame = 0 To 9
            targanome(itarganame) = Asc(mission.targa(itarganame))
            temp(80 + itarganame) = targanome(itarganame)
        Next

        Dim idittaname As Integer
        For idittaname = 0 To 14
            ditta(idittaname) = Asc(mission.ditta(idittaname))
            temp(90 + idittaname) = ditta(idittaname)
        Next

        Dim iautistaname As Integer
        For iautistaname = 0 To 19
            autista(iautistaname) = Asc(mission.autista(iautistaname))
            temp(105 + iautistaname) = autista(iautistaname)
        Next

        ' The two trailing flag bytes mirror ReadMission. Byte 126 holds autoscrool as 1 plus
        ' allert as 2. Byte 125 holds targa as 1, ditta as 2 and autista as 4, so enabling only
        ' ditta and autista writes 6.
        autoscrool = 0

        If mission.autoscrool Then
            autoscrool = 1
        End If

        If mission.allert Then
            autoscrool = autoscrool + 2
        End If

        targa = 0
        If mission.targa_enable Then
            targa = 1
        End If
        If mission.ditta_enable Then
            targa = targa + 2
        End If
        If mission.autista_enable Then
            targa = targa + 4
        End If

        temp(80 + 10 + 15 + 20) = targa
        temp(80 + 10 + 15 + 20 + 1) = autoscrool

        With cmd
            With .Args
                .Clear()
                .Add(WriteCommands(v1))
                .Add(temp)
            End With
            ' The protocol settings come from the mission variable in _vars. CreateVars registers
            ' VAR_MISSION_PROPERTIES only on its non-simulating path.
            .ProtocolConfig = _vars.ItemFromID(v1).ProtocolConfig
            .DriverRequest(e1)
        End With

    End Sub

    ''' <summary>
    ''' Looks up a variable by ID and returns one named property. Any failure, including a name the
    ''' lookup cannot resolve, is caught and returns Nothing. Unsupported variables and property
    ''' names also return Nothing.
    ''' </summary>
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        Try
            Dim v As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
            Dim evar As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)
            Select Case evar
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_VALUE, VARS_SM1W.VAR_MISSION_PROPERTIES
                    Select Case PropName
                        Case "VarMon"
                            ' VarMon is narrowed to Int16. A value outside that range throws and
                            ' ends up as Nothing through the Catch.
                            Return CType(v.VarMon, Int16)
                        Case "Value"

                            ' Structured values (setup block, mission block, trigger table) are
                            ' returned as bytes from BinSerializeEx.ObjectToBytes. ExecuteVarWrite
                            ' expects the same form back.
                            If evar = VARS_SM1W.VAR_SETUP_PARAMS Or evar = VARS_SM1W.VAR_REALTIME_PARAMS Or evar = VARS_SM1W.VAR_MISSION_PROPERTIES Or evar = VARS_SM1W.VAR_DL_TRIGGERTIME Then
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
    ''' Accepts any property write and discards it, so no variable is changed.
    ''' </summary>
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
    End Sub

    ''' <summary>
    ''' Starts a read by variable name with an empty argument list. The datalogger channel is
    ''' included here, unlike in GetVarProp. There is no Try, so a failed lookup goes to the caller
    ''' as an exception.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As TaskAsyncResult

        Dim v As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
        Dim evar As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)
        Select Case evar
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_DL_CHANNEL1, VARS_SM1W.VAR_VALUE, VARS_SM1W.VAR_MISSION_PROPERTIES
                Return v.Read(New ArrayList)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Writes by variable name. Calibration, setup, mission and trigger-table values must arrive as
    ''' the Byte() made by BinSerializeEx and are turned back into objects before v.Write. Other
    ''' values pass through unchanged, and any variable outside the list returns Nothing without
    ''' writing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As TaskAsyncResult
        Dim v As CALRAVEL.Vars.Var = Me.Vars.ItemFromID(VarName)
        Dim evar As VARS_SM1W = CType(v.Address.EnumID, VARS_SM1W)
        Select Case evar
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_DL_TIME, VARS_SM1W.VAR_DL_TRIGGERTIME, VARS_SM1W.VAR_DL_RESET_EEPROM, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_AVVIO, VARS_SM1W.VAR_MISSION_PROPERTIES
                Dim al As New ArrayList

                If evar = VARS_SM1W.VAR_CALIBRATION_PARAMS Or evar = VARS_SM1W.VAR_SETUP_PARAMS Or evar = VARS_SM1W.VAR_MISSION_PROPERTIES Or evar = VARS_SM1W.VAR_DL_TRIGGERTIME Then
                    al.Add(BinSerializeEx.BytesToObject(CType(Value, Byte())))
                Else
                    al.Add(Value)
                End If

                Return v.Write(al)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

#Region "Specific Methods"

#End Region

#Region "Properties"

    ''' <summary>
    ''' Loads the C306 window from the UI assembly by file and type name each time the property is
    ''' read. It then initialises the window, passing this device for both of Init's object
    ''' arguments.
    ''' </summary>
    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            Dim mywin As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WC306")
            mywin.Init("", Me, Me)
            Return mywin
        End Get
    End Property

    ''' <summary>
    ''' Reports the fixed model string for DeviceModel and defers every other name to the base
    ''' class.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        If Name = "DeviceModel" Then Return "SM1WC306"
        Return MyBase.GetLogVar(Name)
    End Function


#End Region

#Region "Initialize"

    ''' <summary>
    ''' Sets the device type, model and origin fields before InitBase runs. The port speed depends
    ''' on the port type: 4800 baud for RS232 and Ethernet, 9600 for the 868 radio, with 8 data
    ''' bits, no parity and one stop bit in both. Any other port type keeps its existing settings
    ''' string.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        _deviceType = DEVICE_TYPE.MASTER
        _deviceModel = DEVICE_MODEL_SM1W.DM_C306.ToString()
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C306
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
        Dim myNetConfig As NetConfig = TheVarAddress.NetConfig

        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COM_RS232 Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.ETHERNET Then
            myNetConfig.Port.Settings = (New ZabutLegacy.Castiddana.COMMSettings(4800, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)).ToString()
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.RADIO_868 Then
            myNetConfig.Port.Settings = (New ZabutLegacy.Castiddana.COMMSettings(9600, 8, System.IO.Ports.Parity.None, System.IO.Ports.StopBits.One)).ToString()
        End If

        TheVarAddress.NetConfig = myNetConfig

        MyBase.InitBase(TheParent, TheVarAddress)
        ' The name is the literal model text with the friendly address appended directly, with no
        ' separator.
        Me.Name = "Smart1 Wired C306" & TheVarAddress.FullFriendlyAddress

    End Sub


#End Region

End Class
