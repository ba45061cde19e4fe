' Wraps a family of wired devices behind byte-level commands, leaving variable handling,
' listeners, windows, variable creation, startup and shutdown to derived classes. Each protected
' helper follows the same path. It clears the Args of the TaskCommand it is given and adds a
' two-byte command code from ReadCommands or WriteCommands, plus an optional payload byte array.
' It then calls DriverRequest and decodes the reply bytes in RtnArgs(0) into strings, dates,
' second counts, flags or addresses. Because every helper clears and refills the same command's
' Args, the command only holds the last request built on it. A shared two-point routine at the end
' derives a linear gain and offset.
Imports ZabutLegacy.Adranon
Imports ZabutLegacy.Aikar

Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars



Public MustInherit Class DeviceSM1W
  Inherits Device

  Protected Const _DEF_DL_EEPROM_MEMORY_THRESHOLD = 60000
  ''' <summary>
  ''' Backing fields for the Tracing, DeviceModel, DeviceType, EnumDeviceModel and DeviceOrigin
  ''' properties below; this class never assigns the last four, so derived classes must set them or
  ''' the properties return the type defaults (Nothing, zero).
  ''' </summary>
  Protected _bTracing As Boolean
  Protected _deviceModel As String
  Protected _deviceType As DEVICE_TYPE
  Protected _enumDeviceModel As Short
  Protected _deviceOrigin As String

  ''' <summary>
  ''' Derived classes supply the variable read, write and change handling, network requests, client
  ''' listener, window, variable creation, Init and Terminate; this class only adds the
  ''' command-level helpers they call.
  ''' </summary>
  Protected MustOverride Overrides Function ReadVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult

  Protected MustOverride Overrides Function WriteVar(ByVal var As CALRAVEL.Vars.Var, ByVal args As System.Collections.ArrayList) As ZabutLegacy.Calcara.TaskAsyncResult
  Protected MustOverride Overrides Sub VarIsChanged(ByVal var As CALRAVEL.Vars.Var, ByVal reason As CALRAVEL.Vars.VAR_CHANGED_REASON)
  Protected MustOverride Overrides Sub NetRequest(ByVal args As ZabutLegacy.Calcara.TaskCommandEventArgs)

  Protected MustOverride Overrides Function ClientListenerInstance(ByVal configPort As NetConfigPort) As DeviceClientListener

  Protected MustOverride Overrides ReadOnly Property DeviceWindowInstance() As iDeviceWindow

  Protected MustOverride Overrides Sub CreateVars(ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
  Public MustOverride Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)

  Protected MustOverride Overrides Sub Terminate()

  ''' <summary>
  ''' Protected, so instances exist only through derived classes.
  ''' </summary>
  Protected Sub New()
    MyBase.new()
  End Sub

  ''' <summary>
  ''' Sends the firmware read and turns at most the first four reply bytes into characters with Chr;
  ''' a six-byte reply such as 'A','B','C','D','E','F' yields "ABCD", a two-byte reply yields two
  ''' characters.
  ''' </summary>
  Protected Sub ReadFirmware(ByVal cmd As TaskCommand, ByRef firmwareVersion As String)
    'Ritorna in arg(0) il firmware del device
    SimpleReadRequest(VARS_SM1W.VAR_FIRMWARE_VERSION, cmd)
    ' With no reply, a one-byte zero array is stored back into RtnArgs(0), so the loop still runs
    ' once and the result is a one-character string holding Chr(0), not an empty string.
    If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
    Dim b() As Byte = cmd.RtnArgs(0)
    Dim x As String = String.Empty
    Dim lastIdx As Integer = Math.Min(b.Length - 1, 3)
    For i As Integer = 0 To lastIdx
      x &= Chr(b(i))
    Next
    firmwareVersion = x
  End Sub
  ''' <summary>
  ''' Splits the firmware reply at index 4: a seven-byte reply gives its first four characters as
  ''' firmwareVersion and the last three as HardwareVersion. With four bytes or fewer, only
  ''' firmwareVersion is filled, from up to four bytes, and HardwareVersion comes back empty.
  ''' </summary>
  Protected Sub ReadFirmware(ByVal cmd As TaskCommand, ByRef firmwareVersion As String, ByRef HardwareVersion As String)
    'Ritorna in arg(0) il firmware del device
    SimpleReadRequest(VARS_SM1W.VAR_FIRMWARE_VERSION, cmd)
    If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
    Dim b() As Byte = cmd.RtnArgs(0)
    Dim x As String = String.Empty
    Dim y As String = String.Empty
    If b.Length > 4 Then

      For i As Integer = 0 To 3
        x &= Chr(b(i))
      Next
      For i As Integer = 4 To b.Length - 1
        y &= Chr(b(i))
      Next


    Else
      Dim lastIdx As Integer = Math.Min(b.Length - 1, 3)
      For i As Integer = 0 To lastIdx
        x &= Chr(b(i))
      Next

    End If
    firmwareVersion = x
    HardwareVersion = y
  End Sub

  ''' <summary>
  ''' Every byte of the serial number reply becomes one character, in order, with no length limit; a
  ''' missing reply gets the same one-zero-byte substitute as ReadFirmware.
  ''' </summary>
  Protected Sub ReadSerialNumber(ByVal cmd As TaskCommand, ByRef serialNumber As String)
    'verificato utilizzato per test connessione modulare
    SimpleReadRequest(VARS_SM1W.VAR_SERIAL_NUMBER, cmd)
    'qui ho bisogno di convertire l'array di byte del serial number come stringa
    If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
    Dim b() As Byte = cmd.RtnArgs(0)
    Dim x As String = String.Empty
    For i As Integer = 0 To b.Length - 1
      x &= Chr(b(i))
    Next
    serialNumber = x
  End Sub
  ''' <summary>
  ''' Needs exactly ten characters; any other length, including Nothing (Len gives 0), throws
  ''' API_ERROR before anything is sent. Each character's Asc code becomes one payload byte after
  ''' the serial-number write code, and no reply is read back.
  ''' </summary>
  Protected Sub WriteSerialNumber(ByVal cmd As TaskCommand, ByVal sn As String)
    'verificato utilizzato per scrittura sn
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    'Scrive il numero di serie
    Dim b(9) As Byte
    If Len(sn) <> 10 Then Throw New CALRAVELException(CALRAVEL_ERR.API_ERROR, "Invalid Serial Number")
    For i As Integer = 0 To 9
      b(i) = Asc(sn.Substring(i, 1))
    Next
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_SERIAL_NUMBER))
        .Add(b)
      End With
      .DriverRequest(e)
    End With
  End Sub
  ''' <summary>
  ''' In simulation no request is sent. The model comes from the '|'-separated SimulatingSettings,
  ''' matched token by token against the enum member names. DM_C116_232 is checked before
  ''' DM_URT_232, so "DM_C116_232|DM_URT_232" gives "C116" and "X|DM_URT_232" gives "RT". Empty
  ''' settings or no match fall back to "C116".
  ''' </summary>
  Protected Sub ReadModel(ByVal cmd As TaskCommand, ByRef model As String)
    'verificato
    'Ritorna in arg(0) La stringa del modello
    If cmd.Var.Address.NetConfig.Simulating Then
      Dim config As String = cmd.Var.Address.NetConfig.SimulatingSettings
      If Info.IsEmptyOrNull(config) Then
        model = "C116"
      Else
        ' Contains here is an exact, case-sensitive comparison of whole tokens, so a token with
        ' extra spaces or different case does not match.
        Dim atts As String() = StringEx.Split(config, "|", StringSplitOptions.RemoveEmptyEntries)
        If atts.Contains(DEVICE_MODEL_SM1W.DM_C116_232.ToString) Then
          model = "C116"
        ElseIf atts.Contains(DEVICE_MODEL_SM1W.DM_URT_232.ToString) Then
          model = "RT"
        Else
          model = "C116"
        End If
      End If
    Else
      ' On a real device the model is every reply byte read as a character, as in
      ' ReadSerialNumber.
      SimpleReadRequest(VARS_SM1W.VAR_MODEL, cmd)
      If cmd.RtnArgs(0) Is Nothing Then cmd.RtnArgs(0) = New Byte(0) {}
      Dim b() As Byte = cmd.RtnArgs(0)
      Dim x As String = String.Empty
      For i As Integer = 0 To b.Length - 1
        x &= Chr(b(i))
      Next
      model = x
    End If
  End Sub
  ''' <summary>
  ''' Reply layout: byte 0 seconds, 1 minutes, 2 hours, 4 day, 5 month, 6 years since 2000; byte 3
  ''' is the weekday slot that WriteDLTime fills and is not read here. For example
  ''' {30,15,8,5,14,3,24} gives 14 March 2024 08:15:30. There is no null substitute, so the reply
  ''' must have at least seven bytes, and out-of-range fields make the Date constructor throw.
  ''' </summary>
  Protected Overridable Sub ReadDLTime(ByVal cmd As TaskCommand, ByRef theDateTime As Date)
    'verificato
    'Legge il tempo dell'ultima accensione del logger in tempo assoluto
    'Ritorna in args(0) la data e ora
    SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)
    Dim b As Byte() = cmd.RtnArgs(0)
    If b(4) = 0 Then
      ' A zero day byte is read as an unset clock; "1/1/2000" converts to the same date whichever
      ' day/month order the culture uses.
      theDateTime = "1/1/2000"
    Else
      theDateTime = New Date(b(6) + 2000, b(5), b(4), _
                                        b(2), b(1), b(0))
    End If
  End Sub
  ''' <summary>
  ''' Needs at least eleven reply bytes: bytes 8, 9 and 10 are seconds, minutes and hours to the
  ''' next event, so {…,5,2,1} gives 5 + 2*60 + 1*3600 = 3725 seconds.
  ''' </summary>
  Protected Overridable Sub ReadDLTime(ByVal cmd As TaskCommand, ByRef theDateTime As Date, ByRef nextEventSecs As Double)
    'verificato
    'Legge il tempo dell'ultima accensione del logger in tempo assoluto
    'Ritorna in args(0) la data e ora
    'Legge il prossimo evento: in arg(4) il numero di secondi, in arg(5) il tempo relativo
    SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)
    Dim b As Byte() = cmd.RtnArgs(0)
    ' As in the first overload, a zero day byte is taken as an unset clock and gives 1/1/2000.
    If b(4) = 0 Then
      theDateTime = "1/1/2000"
    Else
      theDateTime = New Date(b(6) + 2000, b(5), b(4), _
                                         b(2), b(1), b(0))
    End If
    nextEventSecs = CDbl(b(8) + b(9) * 60 + b(10) * 3600)
  End Sub
  ''' <summary>
  ''' Formats the same next-event bytes as hours:minutes:seconds without zero padding, so bytes
  ''' 8..10 of 5,2,1 give "1:2:5".
  ''' </summary>
  Protected Overridable Sub ReadDLTime(ByVal cmd As TaskCommand, ByRef theDateTime As Date, ByRef theStringNext As String)
    'verificato
    'Legge il tempo dell'ultima accensione del logger in tempo assoluto
    'Ritorna in args(0) la data e ora
    'Legge il prossimo evento relativo in args(5)
    SimpleReadRequest(VARS_SM1W.VAR_DL_TIME, cmd)
    Dim b As Byte() = cmd.RtnArgs(0)
    ' As in the first overload, a zero day byte is taken as an unset clock and gives 1/1/2000.
    If b(4) = 0 Then
      theDateTime = "1/1/2000"
    Else
      theDateTime = New Date(b(6) + 2000, b(5), b(4), _
                                       b(2), b(1), b(0))
    End If
    theStringNext = b(10).ToString & ":" & b(9).ToString & ":" & b(8).ToString
  End Sub
  ''' <summary>
  ''' Builds the seven-byte payload in the layout ReadDLTime decodes, with byte 3 set to the weekday
  ''' counted from Sunday = 1 to Saturday = 7. For example, Friday 14 March 2025 08:15:30 becomes
  ''' {30,15,8,6,14,3,25}. The write code goes first, then the payload, and no reply is read.
  ''' </summary>
  Protected Overridable Sub WriteDLTime(ByVal theDateTime As Date, ByVal cmd As TaskCommand)
    'verificato
    'Scrive il tempo nel datalogger
    'il parametro è passato in args(1)
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    Dim b(6) As Byte
    b(0) = Second(theDateTime)
    b(1) = Minute(theDateTime)
    b(2) = Hour(theDateTime)
    b(4) = theDateTime.Day
    b(5) = Month(theDateTime)
    b(6) = Year(theDateTime) - 2000
    If b(6) < 0 Then b(6) = 0
    b(3) = Weekday(theDateTime, FirstDayOfWeek.Sunday)
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_TIME))
        .Add(b)
      End With
      .DriverRequest(e)
    End With
  End Sub
  ''' <summary>
  ''' Same payload and write as the first overload, but hands back the raw reply bytes so the caller
  ''' can check the device's answer.
  ''' </summary>
  Protected Overridable Sub WriteDLTime(ByVal theDateTime As Date, ByVal cmd As TaskCommand, ByRef bytesReceived() As Byte)
    'Scrive il tempo nel datalogger
    'il parametro è passato in args(1)
    'bytesReceived contiene il dato ricevuto
    'verificato utilizzato
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    Dim b(6) As Byte
    b(0) = Second(theDateTime)
    b(1) = Minute(theDateTime)
    b(2) = Hour(theDateTime)
    b(4) = theDateTime.Day
    b(5) = Month(theDateTime)
    b(6) = Year(theDateTime) - 2000
    If b(6) < 0 Then b(6) = 0

    b(3) = Weekday(theDateTime, FirstDayOfWeek.Sunday)
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_TIME))
        .Add(b)
      End With
      .DriverRequest(e)
    End With
    bytesReceived = cmd.RtnArgs(0)
  End Sub
  Protected Sub ReadDLStartLoggingDate(ByVal cmd As TaskCommand, ByRef rtnDate As Date)
    'verificato
    'Legge il tempo d'inizio logging
    'Ritorna la data in args(0)

    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    ' Same three-byte request layout as ReadEEPROM: address low byte, address high byte, byte
    ' count. Here it asks for six bytes from address 0.
    Dim b(2) As Byte
    b(0) = 0
    b(1) = 0
    b(2) = 6
    With cmd
      With .Args
        .Clear()
        .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM))
        .Add(b)
      End With
      .DriverRequest(e)
      Dim thRtn() As Byte = .RtnArgs(0)
      ' The start date is the six EEPROM bytes at address 0: seconds, minutes, hours, day, month,
      ' years since 2000, with no weekday byte, built into a Date as ReadDLTime does.
      rtnDate = New Date(thRtn(5) + 2000, thRtn(4), thRtn(3), _
             thRtn(2), thRtn(1), thRtn(0))
    End With
  End Sub


  ''' <summary>
  ''' Reply bytes 0, 1 and 2 are seconds, minutes and hours, so {0,30,1} gives 0 + 1800 + 3600 =
  ''' 5400 seconds.
  ''' </summary>
  Protected Overridable Sub ReadDLTriggerTime(ByVal cmd As TaskCommand, ByRef secs As Double)
    'verificato
    'Ritorna il tempo di campionamento in secondi in arg(0)
    SimpleReadRequest(VARS_SM1W.VAR_DL_TRIGGERTIME, cmd)
    Dim b() As Byte = cmd.RtnArgs(0)
    secs = b(0) + b(1) * 60 + b(2) * 3600
  End Sub
  ''' <summary>
  ''' Sends the interval as seconds, minutes, hours, the reverse of how ReadDLTriggerTime sums them.
  ''' Only the Hours, Minutes and Seconds parts of the TimeSpan that TimeSpanEx holds go into the
  ''' payload. Its Days part is read into giorni but never sent, and fractions of a second are
  ''' dropped.
  ''' </summary>
  Protected Overridable Sub WriteDLTriggerTime(ByVal secs As Double, ByVal cmd As TaskCommand)
    'verificato
    'Il nuovo campionamento in secondi è passato in arg(1) come double
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

    Dim ts As New TimeSpanEx(secs)
    Dim giorni As Long = ts.TimeSpan.Days
    Dim ore As Integer = ts.TimeSpan.Hours
    Dim minuti As Integer = ts.TimeSpan.Minutes
    Dim secondi As Integer = ts.TimeSpan.Seconds
    Dim b() As Byte = {secondi, minuti, ore}

    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_TRIGGERTIME))
        .Add(b)
      End With
      .DriverRequest(e)
    End With
  End Sub

  ''' <summary>
  ''' Only bit 0 of the first reply byte counts; a reply byte of 3 or 1 gives True, 2 or 0 gives
  ''' False.
  ''' </summary>
  Protected Sub ReadDLRollover(ByVal cmd As TaskCommand, ByRef rtnvalue As Boolean)
    'verificato  utilizzato
    'Legge il flag di rollover
    'Ritorna il risultato in arg(0)
    Dim b() As Byte
    SimpleReadRequest(VARS_SM1W.VAR_DL_ROLLOVER, cmd)
    b = cmd.RtnArgs(0)
    rtnvalue = CBool((b(0) And 1))
  End Sub
  ''' <summary>
  ''' oByte starts at zero, so the payload is the single byte 1 for True and 0 for False; no other
  ''' bits are ever sent.
  ''' </summary>
  Protected Sub WriteDLRollover(ByVal value As Boolean, ByVal cmd As TaskCommand)
    'verificato
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    Dim b(0) As Byte
    Dim oByte As Byte = &H0
    If value Then
      b(0) = oByte Or &H1
    Else
      b(0) = oByte And 254
    End If
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_ROLLOVER))
        .Add(b)
      End With
      .DriverRequest(e)
    End With
  End Sub
  ''' <summary>
  ''' Sends only the EEPROM reset write code with no payload and ignores the reply.
  ''' </summary>
  Protected Sub RestartEeprom(ByVal cmd As TaskCommand)

    'Inizializza la memoria
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_RESET_EEPROM))
      End With
      .DriverRequest(e)
    End With
  End Sub

  ''' <summary>
  ''' Same reset as the overload above, but returns the reply bytes for the caller to check.
  ''' </summary>
  Protected Sub RestartEeprom(ByVal cmd As TaskCommand, ByRef bytesReceived() As Byte)

    'Inizializza la memoria
    'bytesReceived contiene il dato ricevuto
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    With cmd
      With .Args
        .Clear()
        .Add(WriteCommands(VARS_SM1W.VAR_DL_RESET_EEPROM))
      End With
      .DriverRequest(e)
    End With
    bytesReceived = cmd.RtnArgs(0)
  End Sub
  ''' <summary>
  ''' The last address is little-endian in bytes 0 and 1 and the rollover count is byte 2, so
  ''' {&amp;H34,&amp;H12,3} gives address &amp;H1234 = 4660 and count 3. The request code is the one
  ''' ReadCommands shares between this variable and VAR_DL_ROLLOVERCOUNT.
  ''' </summary>
  Protected Sub ReadEEPROMLastAddress(ByVal cmd As TaskCommand, ByRef eEPROMLastAddr As Integer, ByRef rolloverCount As Short)
    'verificato
    'Ritorna il rolloverCount e l'ultimo indirizzo della EEPROM
    SimpleReadRequest(VARS_SM1W.VAR_DL_EEPROM_LASTADDR, cmd)
    Dim b() As Byte = cmd.RtnArgs(0)
    eEPROMLastAddr = b(1) * &H100 + b(0)
    rolloverCount = b(2)
  End Sub
  ''' <summary>
  ''' The payload is address low byte, address high byte, then length, in the same layout as
  ''' ReadDLStartLoggingDate. Address 300 with length 32 sends {44,1,32}. The length must fit a byte
  ''' and the address 0 to 65535, or the Byte assignments overflow. eEPROMAddress is ByRef but only
  ''' read.
  ''' </summary>
  Protected Sub ReadEEPROM(ByVal cmd As TaskCommand, ByRef eEPROMAddress As Integer, ByVal eEPROMLenght As Integer, _
                              ByRef bytesReceived() As Byte)
    'verificato
    'Legge la EEPROM nella locazione richiesta fino a un valore massimo minore di eEPROMLenght
    'eEPROMAddress e' l'indirizzo di partenza della eeprom
    'Ritorna il dato letto in bytesReceived contiene il dato ricevuto
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)

    Dim b(2) As Byte
    b(0) = eEPROMAddress Mod &H100
    b(1) = eEPROMAddress \ &H100
    b(2) = eEPROMLenght
    With cmd
      With .Args
        .Clear()
        .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM))
        .Add(b)
      End With
      .DriverRequest(e)
      bytesReceived = .RtnArgs(0)
    End With

  End Sub
  ''' <summary>
  ''' eInit chooses between the EEPROM read code that starts a transfer and the acknowledge code
  ''' that asks for the next block; no payload is sent. A caller starts with True and then repeats
  ''' with False, taking each block from bytesReceived.
  ''' </summary>
  Protected Sub ReadEEPROM(ByVal cmd As TaskCommand, ByRef eInit As Boolean, ByRef bytesReceived() As Byte)
    'legge la locazione <eeprom>
    'Ritorna il dato letto in bytesReceived contiene il dato ricevuto
    'eInit: se true inizializza la lettura dell'eeprom, false legge il successivo in stack
    'verificato
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    With cmd
      With .Args
        .Clear()
        If eInit Then
          .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM))
        Else
          .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM_ACK))
        End If
      End With
      .DriverRequest(e)
      bytesReceived = .RtnArgs(0)
    End With
  End Sub


  ''' <summary>
  ''' Same start/next choice as the overload above, with the one-byte message counter sent as
  ''' payload after the command code.
  ''' </summary>
  Protected Sub ReadEEPROM(ByVal cmd As TaskCommand, ByRef eInit As Boolean, ByVal Message_counter As Byte, _
                           ByRef bytesReceived() As Byte)
    'legge la locazione <eeprom>
    'Ritorna il dato letto in bytesReceived contiene il dato ricevuto
    'eInit: se true inizializza la lettura dell'eeprom, false legge il successivo in stack
    'verificato
    Dim e As New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd)
    Dim b() As Byte = {Message_counter}
    With cmd
      With .Args
        .Clear()
        If eInit Then
          .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM))
        Else
          .Add(ReadCommands(VARS_SM1W.VAR_DL_EEPROM_ACK))
        End If
        .Add(b)
      End With
      .DriverRequest(e)
      bytesReceived = .RtnArgs(0)
    End With
  End Sub
  ''' <summary>
  ''' Maps a variable to its two-byte read code, element 1 first in the listing and element 0
  ''' second. Several variables share one code: the input bits, analog input and input byte share
  ''' one, the relays share another, and VAR_STATUS and VAR_SYSTEM_INFO share one too. The code
  ''' alone therefore cannot tell which variable the reply belongs to, and the caller must decode
  ''' it. Any variable not listed throws API_ERROR.
  ''' </summary>
  Protected Function ReadCommands(ByVal VarID As VARS_SM1W) As Byte()
    'verificato
    Dim rtnbytes(1) As Byte
    Select Case VarID
      Case VARS_SM1W.VAR_MODEL
        rtnbytes(1) = 0
        rtnbytes(0) = 1
      Case VARS_SM1W.VAR_SYSTEM_INFO
        rtnbytes(1) = 0
        rtnbytes(0) = 2
      Case VARS_SM1W.VAR_PACCHETTI_RICEVUTI
        rtnbytes(1) = 0
        rtnbytes(0) = 4
      Case VARS_SM1W.VAR_CURRENT
        rtnbytes(1) = 0
        rtnbytes(0) = 5
      Case VARS_SM1W.VAR_FIRMWARE_VERSION
        rtnbytes(1) = 0
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_SERIAL_NUMBER
        rtnbytes(1) = 0
        rtnbytes(0) = 7
      ' All these inputs are read with one request; picking out a single bit or the analog value
      ' is left to the caller.
      Case VARS_SM1W.VAR_INPUTBIT_1, VARS_SM1W.VAR_INPUTBIT_2, VARS_SM1W.VAR_INPUTBIT_3, VARS_SM1W.VAR_INPUTBIT_4, VARS_SM1W.VAR_INPUTBIT_5, _
           VARS_SM1W.VAR_INPUTBIT_6, VARS_SM1W.VAR_INPUTBIT_7, VARS_SM1W.VAR_ANALOG_INPUT, VARS_SM1W.VAR_INPUTBYTE
        rtnbytes(1) = 5
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
        rtnbytes(1) = 1
        rtnbytes(0) = 1
      Case VARS_SM1W.VAR_TEMPERATURE
        rtnbytes(1) = 11
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_METEO_TEMPERATURE, VARS_SM1W.VAR_METEO_RELATIVE_HUMIDITY, _
               VARS_SM1W.VAR_METEO_OW_WIND_DIRECTION, VARS_SM1W.VAR_METEO_OW_WIND_SPEED, VARS_SM1W.VAR_METEO_CSDX_PRESSURE, _
             VARS_SM1W.VAR_METEO_LAST_RAIN_FALLEN
        rtnbytes(1) = 11
        rtnbytes(0) = 1

      ' The VAR_DL_TIME code serves every ReadDLTime overload; the overloads differ only in how
      ' many reply bytes they decode.
      Case VARS_SM1W.VAR_DL_TIME
        rtnbytes(1) = 10
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_DL_TRIGGERTIME
        rtnbytes(1) = 10
        rtnbytes(0) = 2
      ' The same code is used by ReadEEPROM and ReadDLStartLoggingDate; VAR_DL_EEPROM_ACK below
      ' shares its element 1 and fetches the next block.
      Case VARS_SM1W.VAR_DL_EEPROM
        rtnbytes(1) = 10
        rtnbytes(0) = 4
      Case VARS_SM1W.VAR_DL_EEPROM_ACK
        rtnbytes(1) = 10
        rtnbytes(0) = 13
      Case VARS_SM1W.VAR_DL_ROLLOVERCOUNT, VARS_SM1W.VAR_DL_EEPROM_LASTADDR
        rtnbytes(1) = 10
        rtnbytes(0) = 5
      Case VARS_SM1W.VAR_DL_ROLLOVER
        rtnbytes(1) = 10
        rtnbytes(0) = 7
      Case VARS_SM1W.VAR_URT_TEMPERATURE, VARS_SM1W.VAR_URT_RELATIVE_HUMIDITY, VARS_SM1W.VAR_URT_DEWPOINT, VARS_SM1W.VAR_URT_HEATHER_STATUS
        rtnbytes(1) = 1
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_MEAN_INTERVAL_SECS
        rtnbytes(1) = 10
        rtnbytes(0) = 11


      Case VARS_SM1W.VAR_RF_CHANNEL
        rtnbytes(1) = 7
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_ADDRESS
        rtnbytes(1) = 8
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_SCHANNEL
        rtnbytes(1) = 9
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_CHANNELS
        rtnbytes(1) = 6
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_VALUE
        rtnbytes(1) = 6
        rtnbytes(0) = 2
      Case VARS_SM1W.VAR_MISSION_PROPERTIES
        rtnbytes(1) = 10
        rtnbytes(0) = 10
      Case VARS_SM1W.VAR_REALTIME_PARAMS
        rtnbytes(1) = 2
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_SETUP_PARAMS
        rtnbytes(1) = 3
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_AVVIO
        rtnbytes(1) = 2
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_LUX
        rtnbytes(1) = 0
        rtnbytes(0) = 10
      Case VARS_SM1W.VAR_OUT_PARAMS
        rtnbytes(1) = 0
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_FIXED_MODE
        rtnbytes(1) = 0
        rtnbytes(0) = 13
      Case VARS_SM1W.VAR_STATUS
        rtnbytes(1) = 0
        rtnbytes(0) = 2
      Case VARS_SM1W.VAR_GET_FLASH_PAGE
        rtnbytes(1) = 0
        rtnbytes(0) = 15
      Case VARS_SM1W.VAR_ERASE_FLASH
        rtnbytes(1) = 0
        rtnbytes(0) = 16
      Case VARS_SM1W.VAR_ERASE_RAM
        rtnbytes(1) = 0
        rtnbytes(0) = 17
      Case VARS_SM1W.VAR_URT232_OUT1
        rtnbytes(1) = 4
        rtnbytes(0) = 2
      Case VARS_SM1W.VAR_URT232_OUT2
        rtnbytes(1) = 4
        rtnbytes(0) = 4
      Case VARS_SM1W.VAR_RESET_DEVICE
        rtnbytes(1) = 11
        rtnbytes(0) = 13
      Case VARS_SM1W.VAR_DEBUG_ON
        rtnbytes(1) = 0
        rtnbytes(0) = 21
      Case VARS_SM1W.VAR_DEBUG_OFF
        rtnbytes(1) = 0
        rtnbytes(0) = 22
      Case VARS_SM1W.VAR_RECEIVE_DATA
        rtnbytes(1) = 0
        rtnbytes(0) = 20
      Case VARS_SM1W.VAR_ALARMS
        rtnbytes(1) = 11
        rtnbytes(0) = 18
      Case VARS_SM1W.VAR_SENSOR_TYPE
        rtnbytes(1) = 11
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_CALIBRATION_PARAMS
        rtnbytes(1) = 10
        rtnbytes(0) = 15
      Case VARS_SM1W.VAR_RAW_SAMPLE
        rtnbytes(1) = 11
        rtnbytes(0) = 85
      Case VARS_SM1W.VAR_UNCAL_SAMPLE
        rtnbytes(1) = 11
        rtnbytes(0) = 86
      Case VARS_SM1W.VAR_SAMPLE
        rtnbytes(1) = 11
        rtnbytes(0) = 23
      Case VARS_SM1W.VAR_RSSI
        rtnbytes(1) = 11
        rtnbytes(0) = 10
      Case VARS_SM1W.VAR_LIFEMESSAGE_TIME
        rtnbytes(1) = 10
        rtnbytes(0) = 9
      Case VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE
        rtnbytes(1) = 10
        rtnbytes(0) = 7
      Case VARS_SM1W.VAR_ACK_REC_TIMEOUT
        rtnbytes(1) = 10
        rtnbytes(0) = 13
      Case VARS_SM1W.VAR_FORCE_DOWNLOAD
        rtnbytes(1) = 10
        rtnbytes(0) = 20
      Case VARS_SM1W.VAR_START_CALIBRATION
        rtnbytes(1) = 6
        rtnbytes(0) = 4
      Case VARS_SM1W.VAR_CODE_TABLE
        rtnbytes(1) = 0
        rtnbytes(0) = 14
      Case VARS_SM1W.VAR_BOOTLOADER
        rtnbytes(1) = 0
        rtnbytes(0) = 101
      Case VARS_SM1W.VAR_BATTERY_STATUS
        rtnbytes(1) = 6
        rtnbytes(0) = 12
      Case VARS_SM1W.VAR_PRINTER_SETTINGS
        rtnbytes(1) = 6
        rtnbytes(0) = 20
      Case VARS_SM1W.VAR_DISPLAY_OPTIONS
        rtnbytes(1) = 6
        rtnbytes(0) = 22
      Case VARS_SM1W.VAR_SIGNAL
        rtnbytes(1) = 11
        rtnbytes(0) = 26
      Case VARS_SM1W.VAR_HIGH_LEVEL
        rtnbytes(1) = 11
        rtnbytes(0) = 187
      Case VARS_SM1W.VAR_LOW_LEVEL
        rtnbytes(1) = 11
        rtnbytes(0) = 189
      ' A variable with no read code fails here, before Args is touched by SimpleReadRequest or
      ' the other helpers.
      Case Else
        Throw New CALRAVELException(CALRAVEL_ERR.API_ERROR, "ReadCommands: Unknown VarID")
    End Select
    Return rtnbytes
  End Function

  ''' <summary>
  ''' Maps a variable to its two-byte write code in the same element order as ReadCommands. Having a
  ''' read code does not mean a variable is writable: VAR_MODEL or VAR_FIRMWARE_VERSION, for
  ''' example, fall to Case Else and throw. Some write codes are shared, such as VAR_INPUTBIT_1 with
  ''' VAR_ADD, and VAR_LUX with VAR_DEL.
  ''' </summary>
  Protected Function WriteCommands(ByVal VarID As VARS_SM1W) As Byte()
    'verificato
    Dim rtnbytes(1) As Byte
    Select Case VarID
      Case VARS_SM1W.VAR_SERIAL_NUMBER
        rtnbytes(1) = 0
        rtnbytes(0) = 8
      Case VARS_SM1W.VAR_INPUTBIT_1
        rtnbytes(1) = 0
        rtnbytes(0) = 9
      Case VARS_SM1W.VAR_RELE_1, VARS_SM1W.VAR_RELE_2, VARS_SM1W.VAR_RELE_3, VARS_SM1W.VAR_RELE_4
        rtnbytes(1) = 1
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_DL_TIME
        rtnbytes(1) = 10
        rtnbytes(0) = 1
      Case VARS_SM1W.VAR_DL_TRIGGERTIME
        rtnbytes(1) = 10
        rtnbytes(0) = 3
      Case VARS_SM1W.VAR_DL_ROLLOVER
        rtnbytes(1) = 10
        rtnbytes(0) = 8
      Case VARS_SM1W.VAR_DL_RESET_EEPROM
        rtnbytes(1) = 10
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_MEAN_INTERVAL_SECS
        rtnbytes(1) = 10
        rtnbytes(0) = 12
      Case VARS_SM1W.VAR_C116_SET_PRESSURE_ZERO
        rtnbytes(1) = 1
        rtnbytes(0) = 5
      Case VARS_SM1W.VAR_C116_SET_MIN_CALIBRATION_PRESSURE
        rtnbytes(1) = 1
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_C116_SET_MAX_CALIBRATION_PRESSURE
        rtnbytes(1) = 1
        rtnbytes(0) = 7

      Case VARS_SM1W.VAR_RF_CHANNEL
        rtnbytes(1) = 11
        rtnbytes(0) = 7
      Case VARS_SM1W.VAR_ADDRESS
        rtnbytes(1) = 11
        rtnbytes(0) = 8
      Case VARS_SM1W.VAR_SCHANNEL
        rtnbytes(1) = 11
        rtnbytes(0) = 9
      Case VARS_SM1W.VAR_CHANNELS
        rtnbytes(1) = 11
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_VALUE
        rtnbytes(1) = 6
        rtnbytes(0) = 1
      Case VARS_SM1W.VAR_MISSION_PROPERTIES
        rtnbytes(1) = 10
        rtnbytes(0) = 9
      Case VARS_SM1W.VAR_SETUP_PARAMS
        rtnbytes(1) = 4
        rtnbytes(0) = 0
      ' VAR_INPUTBYTE and VAR_AVVIO are written with the same code, so the payload the caller adds
      ' is all that tells them apart.
      Case VARS_SM1W.VAR_INPUTBYTE, VARS_SM1W.VAR_AVVIO
        rtnbytes(1) = 6
        rtnbytes(0) = 0
      Case VARS_SM1W.VAR_CALIBRATION_PARAMS
        rtnbytes(1) = 10
        rtnbytes(0) = 14
      Case VARS_SM1W.VAR_OUT_PARAMS
        rtnbytes(1) = 0
        rtnbytes(0) = 3
      Case VARS_SM1W.VAR_LUX, VARS_SM1W.VAR_DEL
        rtnbytes(1) = 0
        rtnbytes(0) = 12
      Case VARS_SM1W.VAR_FIXED_MODE
        rtnbytes(1) = 0
        rtnbytes(0) = 14
      Case VARS_SM1W.VAR_SENSOR_TYPE
        rtnbytes(1) = 11
        rtnbytes(0) = 10
      Case VARS_SM1W.VAR_ADD
        rtnbytes(1) = 0
        rtnbytes(0) = 9
      Case VARS_SM1W.VAR_URT232_OFFSET_PARAMS
        rtnbytes(1) = 4
        rtnbytes(0) = 1
      Case VARS_SM1W.VAR_URT232_OUT1
        rtnbytes(1) = 4
        rtnbytes(0) = 3
      Case VARS_SM1W.VAR_URT232_OUT2
        rtnbytes(1) = 4
        rtnbytes(0) = 5
      Case VARS_SM1W.VAR_STATUS
        rtnbytes(1) = 4
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_START_MISSION
        rtnbytes(1) = 6
        rtnbytes(0) = 5
      Case VARS_SM1W.VAR_STOP_MISSION
        rtnbytes(1) = 6
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_ALARMS
        rtnbytes(1) = 11
        rtnbytes(0) = 17
      Case VARS_SM1W.VAR_LIFEMESSAGE_TIME
        rtnbytes(1) = 10
        rtnbytes(0) = 8
      Case VARS_SM1W.VAR_REC_TIME_AFTER_LIFEMESSAGE
        rtnbytes(1) = 10
        rtnbytes(0) = 6
      Case VARS_SM1W.VAR_ACK_REC_TIMEOUT
        rtnbytes(1) = 10
        rtnbytes(0) = 12
      Case VARS_SM1W.VAR_MISSION_AUTO_PARAMS
        rtnbytes(1) = 6
        rtnbytes(0) = 7
      Case VARS_SM1W.VAR_BATTERY_STATUS
        rtnbytes(1) = 6
        rtnbytes(0) = 11
      Case VARS_SM1W.VAR_PRINTER_SETTINGS
        rtnbytes(1) = 6
        rtnbytes(0) = 21
      Case VARS_SM1W.VAR_DISPLAY_OPTIONS
        rtnbytes(1) = 6
        rtnbytes(0) = 23
      Case VARS_SM1W.VAR_SIGNAL
        rtnbytes(1) = 11
        rtnbytes(0) = 27
      Case VARS_SM1W.VAR_HIGH_LEVEL
        rtnbytes(1) = 11
        rtnbytes(0) = 186
      Case VARS_SM1W.VAR_LOW_LEVEL
        rtnbytes(1) = 11
        rtnbytes(0) = 188
      ' A variable with no write code throws API_ERROR; WriteSerialNumber, WriteDLTime and the
      ' other writers call this before DriverRequest, so nothing is sent.
      Case Else
        Throw New CALRAVELException(CALRAVEL_ERR.API_ERROR, "WriteCommands: Unknown VarID")
    End Select
    Return rtnbytes
  End Function
  ''' <summary>
  ''' Sends just the read code with no payload; every caller in this class reads cmd.RtnArgs(0)
  ''' right after this returns, expecting the reply there.
  ''' </summary>
  Protected Sub SimpleReadRequest(ByVal varID As VARS_SM1W, ByVal cmd As TaskCommand)
    With cmd
      With .Args
        .clear()
        .Add(ReadCommands(varID))
      End With
      .DriverRequest(New ZabutLegacy.Calcara.TaskCommandEventArgs(cmd))
    End With
  End Sub


  Private Sub SimAnalizeDataResult(ByVal Var As Var, ByVal cmd As TaskCommand)

  End Sub


  ''' <summary>
  ''' Only stores and returns the flag; nothing in this class reads it.
  ''' </summary>
  Public Overrides Property Tracing() As Boolean
    Get
      Return _bTracing
    End Get
    Set(ByVal Value As Boolean)
      _bTracing = Value
    End Set
  End Property
  Public Overrides ReadOnly Property DeviceType() As CALRAVEL.Nodes.Devices.DEVICE_TYPE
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

  ''' <summary>
  ''' Two-point linear calibration: Gain is the slope and Offset the intercept, so that converted =
  ''' Gain * raw + Offset. For raw points 1 and 3 mapping to 10 and 20, Gain = (20-10)/(3-1) = 5 and
  ''' Offset = 10 - 5*1 = 5. The function returns True unless the arithmetic throws; ExMessage is
  ''' only written on that failure path.
  ''' </summary>
  Public Shared Function CalcolaGainEOffset(ByRef Gain As Single, ByRef Offset As Single, ByVal Point1Seg As Single, ByVal Point2Seg As Single, _
                                              ByVal Point1Conv As Single, ByVal Point2Conv As Single, ByRef ExMessage As String) As Boolean
    Dim rtn As Boolean = True
    Try
      Gain = (Point2Conv - Point1Conv) / (Point2Seg - Point1Seg)
      Offset = Point1Conv - Gain * Point1Seg
    Catch ex As Exception
      ExMessage = ex.Message
      rtn = False
    End Try
    Return rtn
  End Function

End Class
