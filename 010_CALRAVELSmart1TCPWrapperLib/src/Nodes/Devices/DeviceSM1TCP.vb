' Abstract base for an SM1 TCP device that talks to its driver through a TaskCommand. Each helper
' clears cmd.Args and adds a three-byte header: the command code, then the high and low bytes of
' the variable ID. Writes add a payload array after the header. The helper then calls
' DriverRequest and, for reads, decodes cmd.RtnArgs(0) right after the call returns, turning bytes
' into text, a DateTime or a second count. Subclasses supply var handling, networking and
' lifecycle through the MustOverride members and fill the fields that the read-only properties
' expose.
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Calcara
Imports CALRAVEL.Tasks
Imports ZabutLegacy.Teleonomy
Imports CALRAVEL.Signals
Imports CALRAVEL.Vars
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Exceptions

Namespace Nodes.Devices
    Public MustInherit Class DeviceSM1TCP
        Inherits Device
        Protected Const _DEF_DL_EEPROM_MEMORY_THRESHOLD As Integer = 60000 ' Threshold value (EEPROM pointer) over which the connection is stopped.
        '----------------------------------------------------------------------------------------

        Protected _bTracing As Boolean

        '-----------------------------------------------------------------------------------------
        Protected _deviceModel As String
        Protected _deviceType As DEVICE_TYPE
        Protected _enumDeviceModel As Short
        Protected _deviceOrigin As String '"original" or "clone"

        Protected MustOverride Overrides Function ReadVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Protected MustOverride Overrides Function WriteVar(ByVal [var] As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
        Protected MustOverride Overrides Sub VarIsChanged(ByVal [var] As CALRAVEL.Vars.Var, ByVal reason As VAR_CHANGED_REASON)
        Protected MustOverride Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)
        Protected MustOverride Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener
        Protected MustOverride Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow
        Protected MustOverride Overrides Sub CreateVars(ByVal TheVarAddress As VarAddress)
        Public MustOverride Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)
        Protected MustOverride Overrides Sub Terminate()

#Region "Driver communication "
        ''' <summary>
        ''' Sends a bare read of VAR_FIRMWARE_VERSION and maps every reply byte to one character
        ''' with Chr. A missing reply is replaced by a one-element zero array, so the result is a
        ''' single Chr(0) character, not an empty string.
        ''' </summary>
        Protected Sub ReadFirmware(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef firmwareVersion As String)
            SimpleReadRequest(VARS_SM1TCP.VAR_FIRMWARE_VERSION, cmd)
            Dim theAscii As Byte()
            Dim res As String = String.Empty
            If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
            theAscii = CType(cmd.RtnArgs(0), Byte())
            For n As Integer = 0 To theAscii.Length - 1
                res = res & Chr(theAscii(n))
            Next
            firmwareVersion = res
        End Sub
        ''' <summary>
        ''' Uses the same read-and-Chr decoding as ReadFirmware, including the single Chr(0) result
        ''' when the reply is missing.
        ''' </summary>
        Protected Sub ReadSerialNumber(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef serialNumber As String)
            SimpleReadRequest(VARS_SM1TCP.VAR_SERIAL_NUMBER, cmd)
            Dim theAscii As Byte()
            Dim res As String = String.Empty
            If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
            theAscii = CType(cmd.RtnArgs(0), Byte())
            For n As Integer = 0 To theAscii.Length - 1
                res = res & Chr(theAscii(n))
            Next
            serialNumber = res
        End Sub
        ''' <summary>
        ''' The payload is always exactly 10 bytes, one per character, sent after the write header
        ''' for VAR_SERIAL_NUMBER.
        ''' </summary>
        Protected Sub WriteSerialNumber(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByVal sn As String)
            Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            Dim bSn() As Byte = New Byte(9) {}
            ' Len returns 0 for Nothing, so a null serial number is rejected here as well.
            If Len(sn) <> 10 Then Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_UNKNOEWN, New String() {"Invalid Serial Number"})
            For n As Integer = 0 To 9
                ' Each character's Asc code is stored as one byte, and CByte throws
                ' OverflowException for codes above 255.
                bSn(n) = CByte(Asc(sn.Substring(n, 1)))
            Next
            With cmd
                With .Args
                    .Clear()
                    .Add(WriteCommands(VARS_SM1TCP.VAR_SERIAL_NUMBER))
                    .Add(bSn)
                End With
                .DriverRequest(request)
            End With
        End Sub
        Protected Sub ReadModel(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef model As String)
            'If the driver is simulating, avoid further reading return an hypotetical model according to the device type.
            If cmd.Var.Address.NetConfig.Simulating Then
                ' When simulating with empty or null settings, the method returns the fixed model
                ' without any driver traffic. Simulating with settings present falls through to a
                ' real read.
                If ZabutLegacy.Adranon.Info.IsEmptyOrNull(cmd.Var.Address.NetConfig.SimulatingSettings) Then
                    'Default DL simulation 
                    model = "C116"
                    Exit Sub
                End If
            End If

            SimpleReadRequest(VARS_SM1TCP.VAR_MODEL, cmd)
            Dim theAscii As Byte()
            Dim res As String = String.Empty
            If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
            theAscii = CType(cmd.RtnArgs(0), Byte())
            For n As Integer = 0 To theAscii.Length - 1
                res = res & Chr(theAscii(n))
            Next
            model = res

        End Sub
        ''' <summary>
        ''' Reply layout: bytes 0 to 2 hold seconds, minutes and hours, byte 3 holds the weekday,
        ''' which is ignored here, and bytes 4 to 6 hold day, month and year offset from 2000.
        ''' </summary>
        Protected Overridable Sub ReadDLTime(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef theDateTime As DateTime)
            SimpleReadRequest(VARS_SM1TCP.VAR_DL_TIME, cmd)
            Dim temp() As Byte = cmd.RtnArgs(0)
            If temp(4) = 0 Then
                ' A day byte of 0 is treated as unset. The string is converted to a DateTime, and
                ' 1/1/2000 reads the same in day-first and month-first cultures.
                theDateTime = "1/1/2000"
            Else
                theDateTime = New DateTime(temp(6) + 2000, temp(5), temp(4), temp(2), temp(1), temp(0))
            End If
        End Sub
        ''' <summary>
        ''' Builds the same seven-byte layout that ReadDLTime decodes, so a written time reads back
        ''' with the same fields.
        ''' </summary>
        Protected Sub WriteDLTime(ByVal theDateTime As DateTime, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            Dim bDateTime() As Byte = New Byte(6) {}

            bDateTime(0) = CType(Second(theDateTime), Byte)
            bDateTime(1) = CType(Minute(theDateTime), Byte)
            bDateTime(2) = CType(Hour(theDateTime), Byte)
            bDateTime(4) = CType(theDateTime.Day, Byte)
            bDateTime(5) = CType(Month(theDateTime), Byte)
            bDateTime(6) = CType(Year(theDateTime) - 2000, Byte)
            If bDateTime(6) < 0 Then bDateTime(6) = 0
            ' Weekday with its default first day gives Sunday as 1 and Saturday as 7.
            bDateTime(3) = CType(Weekday(theDateTime), Byte)

            With cmd
                With .Args
                    .Clear()
                    .Add(WriteCommands(VARS_SM1TCP.VAR_DL_TIME))
                    .Add(bDateTime)
                End With
                .DriverRequest(request)
            End With

        End Sub
        ''' <summary>
        ''' Bytes are seconds, minutes and hours. For example, {30, 15, 2} gives 30 + 15*60 + 2*3600
        ''' = 8130 seconds.
        ''' </summary>
        Protected Sub ReadDLTriggerTime(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef secs As Double)
            SimpleReadRequest(VARS_SM1TCP.VAR_DL_TRIGGERTIME, cmd)
            Dim temp() As Byte = cmd.RtnArgs(0)
            secs = temp(0) + temp(1) * 60 + temp(2) * 3600
        End Sub
        ''' <summary>
        ''' Only the Hours, Minutes and Seconds parts of the TimeSpan are sent, in the byte order
        ''' ReadDLTriggerTime decodes. The Days part is read into d but never transmitted.
        ''' </summary>
        Protected Overridable Sub WriteDLTriggerTime(ByVal secs As Double, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            Dim ts As TimeSpanEx = New TimeSpanEx(secs)
            Dim d As Long = ts.TimeSpan.Days
            Dim hh As Integer = ts.TimeSpan.Hours
            Dim mm As Integer = ts.TimeSpan.Minutes
            Dim ss As Integer = ts.TimeSpan.Seconds

            Dim data() As Byte = New Byte() {CType(ss, Byte), CType(mm, Byte), CType(hh, Byte)}
            With cmd
                With .Args
                    .Clear()
                    .Add(WriteCommands(VARS_SM1TCP.VAR_DL_TRIGGERTIME))
                    .Add(data)
                End With
                .DriverRequest(request)
            End With
        End Sub

#Region "EEPROM Management"
        ''' <summary>
        ''' With eInit True it requests VAR_DL_EEPROM, otherwise VAR_DL_EEPROM_ACK. eInit is not
        ''' modified, and the raw reply is returned with no null check.
        ''' </summary>
        Protected Sub ReadEEPROM(ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef eInit As Boolean, ByRef bytesReceived As Byte())
            Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            With cmd
                With .Args
                    .Clear()
                    If eInit Then
                        .Add(ReadCommands(VARS_SM1TCP.VAR_DL_EEPROM))
                    Else
                        .Add(ReadCommands(VARS_SM1TCP.VAR_DL_EEPROM_ACK))
                    End If
                End With
                .DriverRequest(request)
                bytesReceived = .RtnArgs(0)
            End With
        End Sub
        ''' <summary>
        ''' Overload with the same seven-byte time encoding as WriteDLTime above. It also hands the
        ''' driver's reply bytes back to the caller.
        ''' </summary>
        Protected Sub WriteDLTime(ByVal theDateTime As DateTime, ByVal cmd As CALRAVEL.Tasks.TaskCommand, ByRef bytesReceived() As Byte)
            Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
            Dim bDateTime() As Byte = New Byte(6) {}

            bDateTime(0) = CType(Second(theDateTime), Byte)
            bDateTime(1) = CType(Minute(theDateTime), Byte)
            bDateTime(2) = CType(Hour(theDateTime), Byte)
            bDateTime(4) = CType(theDateTime.Day, Byte)
            bDateTime(5) = CType(Month(theDateTime), Byte)
            bDateTime(6) = CType(Year(theDateTime) - 2000, Byte)
            If bDateTime(6) < 0 Then bDateTime(6) = 0
            bDateTime(3) = CType(Weekday(theDateTime), Byte)

            With cmd
                With .Args
                    .Clear()
                    .Add(WriteCommands(VARS_SM1TCP.VAR_DL_TIME))
                    .Add(bDateTime)
                End With
                .DriverRequest(request)
                bytesReceived = .RtnArgs(0)
            End With
        End Sub
#End Region

#End Region
#Region "TCP download sample"


#End Region


#Region "Simplified request"
        ''' <summary>
        ''' The variable ID is split big-endian, so an ID of 258 gives high byte 258 &gt;&gt; 8 = 1
        ''' and low byte 258 Mod 256 = 2. IDs must fit in 16 bits for both CByte calls to succeed.
        ''' </summary>
        Protected Function WriteCommands(ByVal VarID As VARS_SM1TCP) As Byte()
            Dim request() As Byte = _
            New Byte() {COMMANDS_SM1TCP.COMMAND_WRITE, CByte(CInt(VarID) >> 8), CByte(CInt(VarID) Mod 256)}
            Return request
        End Function

        ''' <summary>
        ''' Same header layout as WriteCommands but with the read code. It is used by
        ''' SimpleReadRequest and ReadEEPROM.
        ''' </summary>
        Protected Function ReadCommands(ByVal VarID As VARS_SM1TCP) As Byte()
            Dim request() As Byte = _
            New Byte() {COMMANDS_SM1TCP.COMMAND_READ, CByte(CInt(VarID) >> 8), CByte(CInt(VarID) Mod 256)}
            Return request
        End Function

        ''' <summary>
        ''' Sends only the read header, with no payload. Callers read the answer from cmd.RtnArgs(0)
        ''' as soon as this returns.
        ''' </summary>
        Protected Sub SimpleReadRequest(ByVal varID As VARS_SM1TCP, ByVal cmd As CALRAVEL.Tasks.TaskCommand)
            With cmd
                .Args.Clear()
                .Args.Add(ReadCommands(varID))
                Dim request As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
                cmd.DriverRequest(request)
            End With
        End Sub
#End Region
#Region "Wizard and DLPro code"
        Public Overrides Property Tracing() As Boolean
            Get
                Return _bTracing
            End Get
            Set(ByVal value As Boolean)
                _bTracing = value
            End Set
        End Property

        ''' <summary>
        ''' These properties only expose fields and offer no setters here, so subclasses must assign
        ''' the fields, for example during Init.
        ''' </summary>
        Public Overrides ReadOnly Property DeviceType() As DEVICE_TYPE
            Get
                Return _deviceType
            End Get
        End Property

        Public Overrides ReadOnly Property DeviceModel() As String
            Get
                Return _deviceModel
            End Get
        End Property
        Public Overrides ReadOnly Property DeviceOrigin() As String
            Get
                Return _deviceOrigin
            End Get
        End Property

        Public Overrides ReadOnly Property EnumDeviceModel() As Short
            Get
                Return _enumDeviceModel
            End Get
        End Property


#End Region



    End Class

End Namespace
