Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Smart1.Wired.WrapperLib.Vars
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Vars.Internal
Imports CALRAVEL.Simulate.Vars
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Adranon
Imports System.IO.Ports
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Simulate
Imports CommonSM1W
Imports CALRAVEL.Smart1.Wired.WrapperLib.Utils
Imports System.Drawing
Imports System.ComponentModel
Imports CALRAVEL.Smart1.Wired.WrapperLib.Utils.CLFParams

''' <summary>
''' Adapts one CLF485 device on the Smart1 wired bus to the generic device framework by mapping each
''' VARS_SM1W variable to device-specific read and write requests. ReadVar and WriteVar only queue a
''' TaskSM1W for the supported variables. The queued task comes back through NetRequest, which
''' dispatches on action and variable to a helper. Each helper exchanges bytes with the driver
''' through the command's Args and RtnArgs, then stores the decoded value with
''' SetVarValueByNetRequestEx. CreateVars and Init set up the variable list and port settings, and
''' GetVarProp and ExecuteVarRead/Write expose the variables by name, passing alarm and pump objects
''' as serialized bytes.
''' </summary>
Public Class DeviceSM1WCLF485
    Inherits DeviceSM1W
#Region " Task & Var overriding"
    ''' <summary>
    ''' Reports two tasks as linked only when both are READ or LOG actions and both target the same
    ''' variable ID. Any WRITE, or a read of a different variable, returns False.
    ''' </summary>
    Protected Overrides Function ReadTasksAreLinked(ByVal task1 As CALRAVEL.Tasks.Task, ByVal task2 As CALRAVEL.Tasks.Task) As Boolean
        Select Case task1.Command.Action
            Case TASK_ACTION.READ, TASK_ACTION.LOG
                Select Case task2.Command.Action
                    Case TASK_ACTION.READ, TASK_ACTION.LOG
                        'if this is a shared read we read sibling tasks
                        If task1.Command.Var.Address.EnumID = CType(task2.Command.Var.Address.EnumID, VARS_SM1W) Then
                            Return True
                        Else
                            Return False
                        End If
                End Select
        End Select
        Return False
    End Function
    ''' <summary>
    ''' Queues a READ task at normal priority for the readable variables and returns the task's
    ''' async result. The real transfer happens later in NetRequest. Any other variable, including
    ''' write-only ones such as VAR_SETUP_PARAMS, throws a CALRAVELException.
    ''' </summary>
    Protected Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_TEMPERATURE, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, _
                VARS_SM1W.VAR_URT232_OUT1, VARS_SM1W.VAR_URT232_OUT2, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_STATUS
                Dim newTask As New TaskSM1W(TASK_ACTION.READ, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(newTask, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_GENERIC, "ReadVar undefined Var")
        End Select
    End Function

    '---------------------------------------------------------------------------
    ' Function:             Execute a Var Write Operation
    '---------------------------------------------------------------------------
    Protected Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        ' Mirrors ReadVar for writes. The accepted list differs from the read list: it adds the
        ' setup, calibration, offset and mission variables and leaves out temperature, firmware,
        ' realtime and analog input.
        Select Case CType(var.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, _
                 VARS_SM1W.VAR_URT232_OFFSET_PARAMS, VARS_SM1W.VAR_URT232_OUT1, VARS_SM1W.VAR_URT232_OUT2, VARS_SM1W.VAR_ADDRESS, _
                VARS_SM1W.VAR_MISSION_PROPERTIES, VARS_SM1W.VAR_STATUS
                Dim newTask As New TaskSM1W(TASK_ACTION.WRITE, _parent.Parent.Driver, Me, var, args)
                Return TaskAdd(newTask, TASK_PRIORITY.NORMAL)
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_GENERIC, "WriteVar - invalid variable")
        End Select
    End Function
    Protected Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As VAR_CHANGED_REASON)
    End Sub

    ''' <summary>
    ''' Runs a queued task against the device. It selects a helper by action and variable ID, lets
    ''' the helper perform the driver exchange, then publishes the resulting value on the variable.
    ''' An unknown action or variable throws a CALRAVELException. Because every helper fills the
    ''' command in place, the value is always read from or into a local before the helper runs.
    ''' </summary>
    Protected Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Dim command As CALRAVEL.Tasks.TaskCommand = args.Command
        Select Case DirectCast(command.Action, TASK_ACTION)
            Case TASK_ACTION.READ, TASK_ACTION.LOG
                Select Case CType(command.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_MODEL
                        ' Text variables start from String.Empty and are filled by the ByRef
                        ' helper before being stored on the variable.
                        Dim valore As String = String.Empty
                        ReadModel(command, valore)
                        SetVarValueByNetRequestEx(command.Var, valore)
                    Case VARS_SM1W.VAR_FIRMWARE_VERSION
                        Dim valore As String = String.Empty
                        ReadFirmware(command, valore)
                        SetVarValueByNetRequestEx(command.Var, valore)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        Dim valore As String = String.Empty
                        ReadSerialNumber(command, valore)
                        SetVarValueByNetRequestEx(command.Var, valore)
                    Case VARS_SM1W.VAR_ADDRESS
                        Dim Addr As Integer = 0
                        ReadAddr(command, Addr)
                        SetVarValueByNetRequestEx(command.Var, Addr)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim Inv As Integer = 0
                        ReadInv(command, Inv)
                        SetVarValueByNetRequestEx(command.Var, Inv)
                    Case VARS_SM1W.VAR_REALTIME_PARAMS
                        If (command.Var.Address.NetConfig.Simulating) Then
                        Else
                            Dim valore As Single = 0
                            Readlevel(command, valore)
                            SetVarValueByNetRequestEx(command.Var, valore)
                        End If
                    Case VARS_SM1W.VAR_TEMPERATURE
                        If (command.Var.Address.NetConfig.Simulating) Then
                        Else
                            Dim valore As Single = 0
                            ReadTemp(command, valore)
                            SetVarValueByNetRequestEx(command.Var, valore)
                        End If
                    Case VARS_SM1W.VAR_ANALOG_INPUT
                        If (command.Var.Address.NetConfig.Simulating) Then
                        Else
                            Dim valore As Single = 0
                            Readlevel2(command, valore)
                            SetVarValueByNetRequestEx(command.Var, valore)
                        End If
                    Case VARS_SM1W.VAR_URT232_OUT1
                        ' The variable's current CLFAlarm is reused when present, and ReadAlarm
                        ' overwrites its fields in place. A new CLFAlarm is created only when the
                        ' variable holds no value or holds another type.
                        Dim valore As CLFAlarm = TryCast(command.Var.Value, CLFAlarm)
                        If (valore Is Nothing) Then valore = New CLFAlarm()
                        ReadAlarm(command, valore)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT1, valore)
                    Case VARS_SM1W.VAR_URT232_OUT2
                        Dim valore As CLFPump = TryCast(command.Var.Value, CLFPump)
                        If (valore Is Nothing) Then valore = New CLFPump()
                        ReadPump(command, valore)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT2, valore)
                    Case VARS_SM1W.VAR_STATUS
                        ' The status reply is stored as the raw byte array, with no decoding.
                        Dim MV As Byte() = Nothing
                        ReadView(command, MV)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_STATUS, MV)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_GENERIC, "undefined Var")
                End Select
            Case TASK_ACTION.WRITE
                Select Case CType(command.Var.Address.EnumID, VARS_SM1W)
                    Case VARS_SM1W.VAR_SERIAL_NUMBER
                        If (command.Var.Address.NetConfig.Simulating) Then
                        Else
                            ' The value to write is taken from command.Args(0) before the helper
                            ' runs, because every write helper clears command.Args and reuses it
                            ' for the outgoing frame.
                            Dim ValueToWrite As String = command.Args(0).ToString()
                            WriteSerialNumber(command, ValueToWrite)
                            SetVarValueByNetRequestEx(VARS_SM1W.VAR_SERIAL_NUMBER, ValueToWrite)
                        End If
                    Case VARS_SM1W.VAR_ADDRESS
                        ' CInt accepts any convertible argument; a non-numeric string throws
                        ' before anything is sent.
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteAddr(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_ADDRESS, ValueToWrite)
                    Case VARS_SM1W.VAR_OUT_PARAMS
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteInv(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_OUT_PARAMS, ValueToWrite)
                    ' The setup, mission, offset and calibration variables store the caller's
                    ' integer after the write, although each helper sends its own fixed payload
                    ' byte.
                    Case VARS_SM1W.VAR_SETUP_PARAMS
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteZero(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_SETUP_PARAMS, ValueToWrite)
                    Case VARS_SM1W.VAR_MISSION_PROPERTIES
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteSpan(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_MISSION_PROPERTIES, ValueToWrite)
                    Case VARS_SM1W.VAR_URT232_OFFSET_PARAMS
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteZero2(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OFFSET_PARAMS, ValueToWrite)
                    Case VARS_SM1W.VAR_CALIBRATION_PARAMS
                        Dim ValueToWrite As Integer = CInt(command.Args(0))
                        WriteSpan2(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_CALIBRATION_PARAMS, ValueToWrite)
                    Case VARS_SM1W.VAR_URT232_OUT1
                        ' If the argument is not a CLFAlarm, a default CLFAlarm is written
                        ' instead. That default object is also what gets stored as the variable's
                        ' value.
                        Dim ValueToWrite As CLFAlarm = TryCast(command.Args(0), CLFAlarm)
                        If (ValueToWrite Is Nothing) Then ValueToWrite = New CLFAlarm()
                        WriteAlarm(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT1, ValueToWrite)
                    Case VARS_SM1W.VAR_URT232_OUT2
                        Dim ValueToWrite As CLFPump = TryCast(command.Args(0), CLFPump)
                        If (ValueToWrite Is Nothing) Then ValueToWrite = New CLFPump()
                        WritePump(command, ValueToWrite)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_URT232_OUT2, ValueToWrite)
                    Case VARS_SM1W.VAR_STATUS
                        ' DirectCast throws InvalidCastException unless the argument really is a
                        ' Byte array, so nothing is sent in that case.
                        Dim ValueToWrite As Byte() = DirectCast(command.Args(0), Byte())
                        WriteView(ValueToWrite, command)
                        SetVarValueByNetRequestEx(VARS_SM1W.VAR_STATUS, ValueToWrite)
                    Case Else
                        Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_GENERIC, "Net Request undefined Var")
                End Select
            Case Else
                Throw New CALRAVELException(CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_GENERIC, "undefined Action")
        End Select
    End Sub

#End Region

#Region " SM1W Special Methods"
    ''' <summary>
    ''' Reads the one-byte device address, so Addr is always within 0 to 255. The reply is expected
    ''' in cmd.RtnArgs(0) after SimpleReadRequest. An empty reply array throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Protected Sub ReadAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Addr As Integer)
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_ADDRESS, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        Addr = ValueRead(0)
    End Sub
    ''' <summary>
    ''' Sends a one-byte address write. The frame is the WriteCommands bytes for VAR_ADDRESS
    ''' followed by the payload byte.
    ''' </summary>
    Protected Sub WriteAddr(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Addr As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        ' Integer-to-Byte conversion is checked, so an address outside 0 to 255 throws
        ' OverflowException before the request is made.
        LV(0) = Addr
        ' cmd.Args is reused as the outgoing frame. Its previous contents, the caller's value, are
        ' cleared and replaced by the command bytes and then the payload. The event args were
        ' built from cmd beforehand and are what DriverRequest receives.
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_ADDRESS))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Same single-byte read as ReadAddr, but for VAR_OUT_PARAMS. The result ranges from 0 to 255.
    ''' </summary>
    Protected Sub ReadInv(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Inv As Integer)
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_OUT_PARAMS, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        Inv = ValueRead(0)
    End Sub
    ''' <summary>
    ''' Same single-byte write as WriteAddr for VAR_OUT_PARAMS, and it has the same 0 to 255
    ''' overflow rule.
    ''' </summary>
    Protected Sub WriteInv(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Inv As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        LV(0) = Inv
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_OUT_PARAMS))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Sends the VAR_SETUP_PARAMS write command with the single payload byte 0.
    ''' </summary>
    Protected Sub WriteZero(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Zero As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        LV(0) = 0
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_SETUP_PARAMS))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Sends the VAR_MISSION_PROPERTIES write command with the single payload byte 1. This pairs
    ''' with WriteZero, which sends 0 under a different command.
    ''' </summary>
    Protected Sub WriteSpan(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Span As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        LV(0) = 1
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_MISSION_PROPERTIES))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub

    ''' <summary>
    ''' Same pattern as WriteZero for VAR_URT232_OFFSET_PARAMS: the payload is the single byte 0.
    ''' </summary>
    Protected Sub WriteZero2(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Zero2 As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        LV(0) = 0
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_URT232_OFFSET_PARAMS))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Same pattern as WriteSpan for VAR_CALIBRATION_PARAMS: the payload is the single byte 1.
    ''' </summary>
    Protected Sub WriteSpan2(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal Span2 As Integer)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(0) As Byte
        LV(0) = 1
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_CALIBRATION_PARAMS))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Copies the first four reply bytes for VAR_REALTIME_PARAMS and converts them to a Single with
    ''' CommonSM1W.Value.PicFloattoPC. A reply shorter than four bytes throws
    ''' IndexOutOfRangeException, and any bytes after the fourth are ignored.
    ''' </summary>
    Protected Sub Readlevel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef level As Single)
        Dim data(3) As Byte
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_REALTIME_PARAMS, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        ' The copy keeps the device byte order unchanged. Any reordering is left to PicFloattoPC.
        For i% = 0 To 3
            data(i%) = ValueRead(i%)
        Next i%
        level = CommonSM1W.Value.PicFloattoPC(data)
    End Sub
    ''' <summary>
    ''' Identical to Readlevel, but reads VAR_ANALOG_INPUT.
    ''' </summary>
    Protected Sub Readlevel2(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef level2 As Single)
        Dim data(3) As Byte
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_ANALOG_INPUT, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        For i% = 0 To 3
            data(i%) = ValueRead(i%)
        Next i%
        level2 = CommonSM1W.Value.PicFloattoPC(data)
    End Sub
    ''' <summary>
    ''' Identical four-byte float decode, applied to the VAR_TEMPERATURE reply.
    ''' </summary>
    Protected Sub ReadTemp(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef T As Single)
        Dim data(3) As Byte
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_TEMPERATURE, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        For i% = 0 To 3
            data(i%) = ValueRead(i%)
        Next i%
        T = CommonSM1W.Value.PicFloattoPC(data)
    End Sub

    ''' <summary>
    ''' Decodes a 13-byte alarm block into Mp. Bytes 0 to 9 are five big-endian 16-bit values, in
    ''' order DB1, DB2, A1L1, A2L1 and A1L2. Bytes 10 to 12 are the three type bytes. A shorter
    ''' reply throws IndexOutOfRangeException partway through, leaving Mp partly updated.
    ''' </summary>
    Protected Sub ReadAlarm(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Mp As CLFAlarm)
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_URT232_OUT1, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        With Mp
            ' Byte times the Integer 256 is computed as Integer, so there is no byte overflow. For
            ' example, bytes 1 and 44 give 1*256+44 = 300.
            .DB1 = ValueRead(0) * 256 + ValueRead(1)
            .DB2 = ValueRead(2) * 256 + ValueRead(3)
            .A1L1 = ValueRead(4) * 256 + ValueRead(5)
            .A2L1 = ValueRead(6) * 256 + ValueRead(7)
            .A1L2 = ValueRead(8) * 256 + ValueRead(9)
            .A1L1type = ValueRead(10)
            .A2L1type = ValueRead(11)
            .A1L2type = ValueRead(12)
        End With
    End Sub
    ''' <summary>
    ''' Encodes Mp into the same 13-byte layout that ReadAlarm decodes, so a value read and written
    ''' back unchanged produces the same bytes. The fields are assigned out of order, but each one
    ''' lands at its ReadAlarm index.
    ''' </summary>
    Protected Sub WriteAlarm(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Mp As CLFAlarm)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(12) As Byte
        Dim i As Integer
        Dim M(12) As UInt16
        ' High byte by integer division and low byte by Mod. For example, DB1 = 300 gives M(0) = 1
        ' and M(1) = 44.
        M(0) = Mp.DB1 \ 256
        M(1) = Mp.DB1 Mod 256
        M(2) = Mp.DB2 \ 256
        M(3) = Mp.DB2 Mod 256
        M(4) = Mp.A1L1 \ 256
        M(5) = Mp.A1L1 Mod 256
        M(10) = Mp.A1L1type
        M(6) = Mp.A2L1 \ 256
        M(7) = Mp.A2L1 Mod 256
        M(11) = Mp.A2L1type
        M(8) = Mp.A1L2 \ 256
        M(9) = Mp.A1L2 Mod 256
        M(12) = Mp.A1L2type
        ' CByte is checked, so a 16-bit field of 65536 or more, or a type value above 255, throws
        ' OverflowException before any request is sent.
        For i = 0 To 12
            LV(i) = CByte(M(i))
        Next
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_URT232_OUT1))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Decodes a pump block. Al1 comes from bytes 0 and 1 and Al2 from bytes 2 and 3, both
    ''' big-endian, and Inv is byte 4. The reply must hold at least five bytes.
    ''' </summary>
    Protected Sub ReadPump(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Ps As CLFPump)
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_URT232_OUT2, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        With Ps
            .Al1 = ValueRead(0) * 256 + ValueRead(1)
            .Al2 = ValueRead(2) * 256 + ValueRead(3)
            .Inv = ValueRead(4)
        End With
    End Sub
    ''' <summary>
    ''' Encodes Ps into the five-byte layout that ReadPump decodes, with the same checked CByte
    ''' overflow rule as WriteAlarm. For example, Al1 = 513 becomes bytes 2 and 1.
    ''' </summary>
    Protected Sub WritePump(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef Ps As CLFPump)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim LV(4) As Byte
        Dim i As Integer
        Dim P(4) As UInt16
        P(0) = Ps.Al1 \ 256
        P(1) = Ps.Al1 Mod 256
        P(2) = Ps.Al2 \ 256
        P(3) = Ps.Al2 Mod 256
        P(4) = Ps.Inv
        For i = 0 To 4
            LV(i) = CByte(P(i))
        Next
        With cmd.Args
            .Clear()
            .Add(WriteCommands(VARS_SM1W.VAR_URT232_OUT2))
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Sends the caller's status bytes unchanged after the VAR_STATUS command bytes. Unlike the
    ''' other write helpers, the payload comes first in the parameter list.
    ''' </summary>
    Protected Sub WriteView(ByVal LV() As Byte, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
        Dim args As TaskCommandEventArgs
        args = New TaskCommandEventArgs(cmd)
        Dim commandBytes() As Byte = WriteCommands(VARS_SM1W.VAR_STATUS)
        With cmd.Args
            .Clear()
            .Add(commandBytes)
            .Add(LV)
        End With
        cmd.DriverRequest(args)
    End Sub
    ''' <summary>
    ''' Returns the VAR_STATUS reply array itself as MV, so MV and cmd.RtnArgs(0) refer to the same
    ''' array.
    ''' </summary>
    Protected Sub ReadView(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef MV() As Byte)
        Dim ValueRead() As Byte
        SimpleReadRequest(VARS_SM1W.VAR_STATUS, cmd)
        ValueRead = CType(cmd.RtnArgs(0), Byte())
        MV = ValueRead
    End Sub
#End Region

    '---------------------------------------------------------------------------
    ' Function:             returns the client socket listener
    '---------------------------------------------------------------------------
    Protected Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        ' Returns Nothing, so this device supplies no client socket listener.
        Return Nothing
    End Function

    Protected Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Get
            ' Every access to the property loads the fSM1WCLF485 window from the UI library and
            ' initializes it with this device.
            Dim w As iDeviceWindow = LoadWindow("CALRAVEL.Smart1.Wired.UI.WrapperLib.dll", "fSM1WCLF485")
            w.Init("", Me, Me)
            Return w
        End Get
    End Property

    ''' <summary>
    ''' Only two log names are answered: "DeviceModel" returns the fixed model text and
    ''' "AddressDriver" returns the base Address. Any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel" : Return "SM1WCLF485"
            Case "AddressDriver" : Return MyBase.Address
            Case Else : Return Nothing
        End Select
    End Function

    Public Overrides Sub SetLogVar(ByVal Name As String, ByVal Value As Object)
    End Sub

#Region " Var properties"

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Function:              Get a Var Prop 
    '
    'Input:                 
    'IN:                    VarName
    'IN:                    PropName
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Function GetVarProp(ByVal VarName As String, ByVal PropName As String) As Object
        ' Looks up a variable by name and returns one of its properties. Unsupported variables and
        ' unknown property names return Nothing. Any exception raised by the lookup or the
        ' property access is caught, and Nothing is returned as well.
        Try
            Dim theVar As CALRAVEL.Vars.Var = MyBase.Vars.ItemFromID(VarName)
            Select Case CType(theVar.Address.EnumID, VARS_SM1W)
                Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_TEMPERATURE, _
                    VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_URT232_OUT1, VARS_SM1W.VAR_URT232_OUT2, _
                    VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_STATUS
                    Select Case PropName
                        ' VarMon is converted to Integer and then to Short. A value outside the
                        ' Short range would throw and be turned into Nothing by the Catch.
                        Case "VarMon" : Return CShort(CInt(theVar.VarMon))
                        Case "Value"
                            ' Alarm and pump values are objects rather than simple values, so they
                            ' are returned as bytes from BinSerializeEx.ObjectToBytes.
                            ' ExecuteVarWrite reverses this with BytesToObject.
                            If CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT1 Or CType(theVar.Address.EnumID, VARS_SM1W) = VARS_SM1W.VAR_URT232_OUT2 Then
                                Return ZabutLegacy.Adranon.BinSerializeEx.ObjectToBytes(theVar.Value)
                            Else
                                Return theVar.Value
                            End If
                        Case "PolledValueAcquired" : Return theVar.PolledValueAcquired
                        Case "Interval" : Return theVar.Interval
                        Case "ValueIsValid" : Return theVar.ValueIsValid
                        Case Else : Return Nothing
                    End Select
                Case Else : Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    'Function:              Set a Var Prop 
    '
    'Input:                 
    'IN:                    VarName
    'IN:                    PropName
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Overrides Sub SetVarProp(ByVal VarName As String, ByVal PropName As String, ByVal Value As Object)
    End Sub


#End Region

#Region " Var"

    ''' <summary>
    ''' Starts an asynchronous read of the named variable through Var.Read. That call goes back
    ''' through ReadVar, so it follows the same supported list. Unsupported variables return Nothing
    ''' here instead of throwing.
    ''' </summary>
    Public Overrides Function ExecuteVarRead(ByVal VarName As String) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As CALRAVEL.Vars.Var = MyBase.Vars.ItemFromID(VarName)
        Select Case CType(theVar.Address.EnumID, VARS_SM1W)
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_FIRMWARE_VERSION, VARS_SM1W.VAR_TEMPERATURE, VARS_SM1W.VAR_REALTIME_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, _
                VARS_SM1W.VAR_URT232_OUT1, VARS_SM1W.VAR_URT232_OUT2, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_STATUS
                Return theVar.Read(New ArrayList())
            Case Else
                Return Nothing
        End Select
    End Function
    ''' <summary>
    ''' Starts an asynchronous write of the named variable with Value as the single argument.
    ''' NetRequest later reads that argument from Args(0). Unsupported variables return Nothing.
    ''' </summary>
    Public Overrides Function ExecuteVarWrite(ByVal VarName As String, ByVal Value As Object) As ZabutLegacy.Calcara.TaskAsyncResult
        Dim theVar As CALRAVEL.Vars.Var = MyBase.Vars.ItemFromID(VarName)
        Dim value_ As VARS_SM1W = CType(theVar.Address.EnumID, VARS_SM1W)
        Select Case value_
            Case VARS_SM1W.VAR_SERIAL_NUMBER, VARS_SM1W.VAR_SETUP_PARAMS, VARS_SM1W.VAR_CALIBRATION_PARAMS, VARS_SM1W.VAR_OUT_PARAMS, VARS_SM1W.VAR_URT232_OFFSET_PARAMS, _
                 VARS_SM1W.VAR_URT232_OUT1, VARS_SM1W.VAR_URT232_OUT2, VARS_SM1W.VAR_ADDRESS, VARS_SM1W.VAR_MISSION_PROPERTIES, VARS_SM1W.VAR_STATUS
                Dim args As New ArrayList()
                If (value_ = VARS_SM1W.VAR_URT232_OUT1 Or value_ = VARS_SM1W.VAR_URT232_OUT2) Then
                    ' Alarm and pump values must arrive as the serialized bytes produced by
                    ' GetVarProp. DirectCast throws if Value is not a Byte array.
                    args.Add(ZabutLegacy.Adranon.BinSerializeEx.BytesToObject(DirectCast(Value, Byte())))
                Else
                    args.Add(Value)
                End If
                Return theVar.Write(args)
            Case Else
                Return Nothing
        End Select
    End Function

#End Region

    ''' <summary>
    ''' Builds the variable list for this device. Before any variable is added, DTR and RTS are
    ''' enabled on the address's port. A real device gets the full set of thirteen variables with
    ''' the driver's short-operation protocol config. A simulated device gets only serial number and
    ''' firmware version as SimVarAnalog.
    ''' </summary>
    Protected Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Dim theVarConfig As New CALRAVEL.Vars.VarConfig()
        Dim newVar As CALRAVEL.Vars.Var
        Dim simVar As SimVarAnalog
        With Parent.Parent.Driver
            Dim defaultProtocolConfig As ProtocolConfig = .DefaultShortOperation
            Dim defaultProtocolConfigLg As ProtocolConfig = .DefaultLongOperation
            Dim Config As NetConfig
            Config = TheVarAddress.NetConfig
            ' The port config is read into a local, both control lines are enabled, and the config
            ' is assigned back, so every variable added below is built on this port setup.
            Config.Port.DTREnabled = True
            Config.Port.RTSEnabled = True
            TheVarAddress.NetConfig = Config
            If Not (TheVarAddress.NetConfig.Simulating) Then
                'PROPRIETA' DEL DEVICE
                ' data logger
                theVarConfig.DataloggerSupported = False
                TheVarAddress.VarConfig = theVarConfig
                ' One VarAddress object is reused for every variable. Its ID and EnumID must be
                ' set immediately before each Add, because Add is handed that same object each
                ' time.
                TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(defaultProtocolConfig)
                TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_REALTIME_PARAMS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_REALTIME_PARAMS
                _vars.Add(Me, TheVarAddress).ProtocolConfig.GetValuesFrom(defaultProtocolConfig)
                TheVarAddress.ID = VARS_SM1W.VAR_SETUP_PARAMS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_SETUP_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                ' VAR_SETUP_PARAMS and VAR_MISSION_PROPERTIES use VVB_CHANGING_ALWAYS, while the
                ' other variables with an explicit behaviour use
                ' VVB_CHANGING_IF_ARE_DIFFERENT_STRING. Firmware version and realtime params keep
                ' their default behaviour.
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_ALWAYS)
                TheVarAddress.ID = VARS_SM1W.VAR_ADDRESS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_ADDRESS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_MISSION_PROPERTIES.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_MISSION_PROPERTIES
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_ALWAYS)
                TheVarAddress.ID = VARS_SM1W.VAR_OUT_PARAMS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_OUT_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_TEMPERATURE.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_TEMPERATURE
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_ANALOG_INPUT.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_ANALOG_INPUT
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OFFSET_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_CALIBRATION_PARAMS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_CALIBRATION_PARAMS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT1.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT1
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)
                TheVarAddress.ID = VARS_SM1W.VAR_URT232_OUT2.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_URT232_OUT2
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)

                TheVarAddress.ID = VARS_SM1W.VAR_STATUS.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_STATUS
                newVar = _vars.Add(Me, TheVarAddress)
                newVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig) : DirectCast(newVar, iVarToDriver).SetVarValueBehaviour(VAR_VALUE_BEHAVIOUR.VVB_CHANGING_IF_ARE_DIFFERENT_STRING)

                ' Returns here so a real device never also gets the simulated variables below.
                Exit Sub
            End If
            'DEVICE SIMULATO
            'PROPRIETA' DEL DEVICE
            ' data logger
            theVarConfig.DataloggerSupported = False
            TheVarAddress.VarConfig = theVarConfig
            ' In simulation only these two variables exist. NetRequest's READ branch has no case
            ' for them, and realtime, temperature and analog input do no device I/O while
            ' simulating.
            TheVarAddress.ID = VARS_SM1W.VAR_SERIAL_NUMBER.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_SERIAL_NUMBER
            simVar = New SimVarAnalog(Me, TheVarAddress)
            simVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig)
            _vars.Add(DirectCast(simVar, CALRAVEL.Vars.Var))
            TheVarAddress.ID = VARS_SM1W.VAR_FIRMWARE_VERSION.ToString() : TheVarAddress.EnumID = VARS_SM1W.VAR_FIRMWARE_VERSION
            simVar = New SimVarAnalog(Me, TheVarAddress)
            simVar.ProtocolConfig.GetValuesFrom(defaultProtocolConfig)
            _vars.Add(DirectCast(simVar, CALRAVEL.Vars.Var))
        End With
    End Sub
    ''' <summary>
    ''' Sets this device's type, model and origin, then fixes the serial speed from the port type
    ''' before handing the address to InitBase.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        MyBase._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.DT_CPM
        MyBase._deviceModel = DEVICE_MODEL_SM1W.DM_CLF485.ToString()
        MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_CLF485
        MyBase._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString()
        Dim Config As NetConfig
        Config = TheVarAddress.NetConfig
        ' Serial COM and internal modem ports are set to 4800 baud, 8 data bits, no parity and one
        ' stop bit. RS422 ports get 9600 baud with the same framing. Any other port type keeps its
        ' existing settings.
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SERIAL_COM Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.INTERNAL_MODEM) Then
            Config.Port.Settings = (New COMMSettings(4800, 8, Parity.None, StopBits.One)).ToString()
        ElseIf (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.SERIAL_COM_RS422) Then
            Config.Port.Settings = (New COMMSettings(9600, 8, Parity.None, StopBits.One)).ToString()
        End If
        TheVarAddress.NetConfig = Config
        ' The settings are assigned back before InitBase, so InitBase receives the adjusted port
        ' configuration.
        InitBase(TheParent, TheVarAddress)
        ' The display name is the fixed prefix followed by the address's FullFriendlyAddress.
        Name = "Smart1 Wired CLF" + TheVarAddress.FullFriendlyAddress
    End Sub

    Protected Overrides Sub Terminate()
    End Sub

End Class
