' Helpers for talking to C308 devices. The driver class keeps the serial port number and the last
' error code, and turns that code into text and an exception. It also offers shared conversions
' for button models, Unix time and boolean short values. The button model is taken from the last
' two characters of a device address, which is how the unknown device names its model. The second
' namespace defines serializable containers for serial-and-type pairs, button status with logged
' samples, and mission settings.
Imports System.Text
Imports CALRAVEL.Tasks
Imports CALRAVEL.OW
Imports CALRAVEL.OW.Nodes.Drivers

Imports CALRAVEL.C308.Nodes.Devices
Namespace Drivers
    Public Class C308

        Private Const STATUS21_LENGTH As Integer = 32
        Private Const STATUS22_LENGTH As Integer = 97

        Private m_SessionHandle As Integer
        ''' <summary>
        ''' Port 1 until the property is set.
        ''' </summary>
        Private mSerialPort As Integer = 1
        Private mErrNum As C3081_ERR
        Private mMyEx As New System.Exception

        Public Property SerialPort() As Integer
            Get
                Return mSerialPort
            End Get
            Set(ByVal Value As Integer)
                mSerialPort = Value
            End Set
        End Property

        Public ReadOnly Property ErrNum() As C3081_ERR
            Get
                Return mErrNum
            End Get
        End Property
        Public ReadOnly Property ErrDescr() As String
            Get
                Return GetErrDescr(mErrNum)
            End Get
        End Property
        ''' <summary>
        ''' For any error other than C3081_ERR_EXCEPTION, a fresh exception carrying the error
        ''' description is built on each read. For that code, the stored exception is returned
        ''' unchanged.
        ''' </summary>
        Public ReadOnly Property MyEx() As System.Exception
            Get
                If mErrNum <> C3081_ERR.C3081_ERR_EXCEPTION Then
                    mMyEx = New System.Exception(ErrDescr)
                End If
                Return mMyEx
            End Get
        End Property

        Private Function GetErrDescr(ByVal e As C3081_ERR) As String
            Select Case e
                Case C3081_ERR.C3081_ERR_SUCCESS : Return "ERR_SUCCESS"
                Case C3081_ERR.C3081_ERR_NOT_INITIALIZED : Return "ERR_NOT_INITIALIZED"
                Case C3081_ERR.C3081_ERR_INTERNAL : Return "ERR_INTERNAL"
                Case C3081_ERR.C3081_ERR_TIMEOUT : Return "ERR_TIMEOUT"
                Case C3081_ERR.C3081_ERR_ACQUIRE : Return "ERR_ACQUIRE"
                Case C3081_ERR.C3081_ERR_READ : Return "ERR_READ"
                Case C3081_ERR.C3081_ERR_WRITE : Return "ERR_WRITE"
                Case C3081_ERR.C3081_ERR_OWACCESS : Return "ERR_OWACCESS"
                Case C3081_ERR.C3081_ERR_ROLLOVER : Return "ERR_ROLLOVER"
                Case C3081_ERR.C3081_ERR_MISSION_NOT_INPROGRESS : Return "ERR_MISSION_NOT_INPROGRESS"
                Case C3081_ERR.C3081_ERR_MISSION_INPROGRESS : Return "ERR_MISSION_INPROGRESS"
                Case C3081_ERR.C3081_ERR_DRIVER_BUSY : Return "ERR_DRIVER_BUSY"
                Case C3081_ERR.C3081_ERR_EXCEPTION : Return "ERR_CODE_EXCEPTION"
                ' Codes outside the enum still get a description, built by Format from the code.
                Case Else : Return "Unknown error " & Format(e)
            End Select
        End Function


        ''' <summary>
        ''' Parses only the last two characters of the address as an integer and casts the result to
        ''' the enum; for an address ending in 21 that is BUTTON_MODEL_TEMP. A Nothing, empty or
        ''' one-character address, or a non-numeric ending, throws inside the Try and leaves
        ''' BUTTON_MODEL_UNKNOWN.
        ''' </summary>
        Friend Shared Function ButtonModelFromAddress(ByVal Address As String) As C308.BUTTON_MODEL
            Dim RtnValue As C308.BUTTON_MODEL = C308.BUTTON_MODEL.BUTTON_MODEL_UNKNOWN
            Try
                RtnValue = CType(Address.Substring(Address.Length - 2), Integer)
            Catch ex As Exception

            End Try
            Return RtnValue
        End Function
        Public Shared Function ButtonModelFromAddressStr(ByVal Address As String) As String
            Select Case ButtonModelFromAddress(Address)
                Case BUTTON_MODEL.BUTTON_INTERFACE
                    Return "Interface"
                Case BUTTON_MODEL.BUTTON_MODEL_C106
                    Return "C106"
                Case BUTTON_MODEL.BUTTON_MODEL_DMOD
                    Return "DMod"
                Case BUTTON_MODEL.BUTTON_MODEL_PIRO
                    Return "Piro"
                Case BUTTON_MODEL.BUTTON_MODEL_RT
                    Return "RT"
                Case BUTTON_MODEL.BUTTON_MODEL_SWEATHER
                    Return "SWeather"
                Case BUTTON_MODEL.BUTTON_MODEL_TEMP
                    Return "Temp"
                Case BUTTON_MODEL.BUTTON_MODEL_TEMP_1F
                    Return "Temp 1F"
                Case BUTTON_MODEL.BUTTON_MODEL_TEMP_DL
                    Return "Temp DL"
                Case BUTTON_MODEL.BUTTON_MODEL_TEMP_PROBE
                    Return "Temp Probe"
                Case BUTTON_MODEL.BUTTON_MODEL_UNKNOWN
                    Return "Unknown"
                ' A number that parses but matches no member, such as 55, also ends here as
                ' Unknown.
                Case Else
                    Return "Unknown"
            End Select
        End Function
        ''' <summary>
        ''' Returns seconds since the Unix epoch as written here, with no time-zone conversion, so
        ''' the date's Kind is ignored. One day after the epoch gives 86400.
        ''' </summary>
        Public Shared Function ToUnixTime(STime As Date) As Double
            Return (STime - New DateTime(1970, 1, 1, 0, 0, 0)).TotalSeconds
        End Function
        ''' <summary>
        ''' If AddSeconds rejects a value as out of range, the error is swallowed and the epoch
        ''' itself is returned. An input of 86400 gives one day past the epoch.
        ''' </summary>
        Public Shared Function FromUnixTime(d As Double) As DateTime
            Dim SampleTime As New DateTime(1970, 1, 1)
            Try
                SampleTime = SampleTime.AddSeconds(d)
            Catch ex As Exception
            End Try
            Return SampleTime
        End Function

        ''' <summary>
        ''' Expands the string to its UTF-16 little-endian bytes and turns each byte into a
        ''' character, so every character becomes two. For example, "A" gives bytes 65 and 0, i.e.
        ''' "A" followed by Chr(0). An empty string gives an empty result.
        ''' </summary>
        Private Function AddressToString(ByVal s As String) As String
            Dim addr As String = ""
            If s.Length > 0 Then
                Dim tmp As Byte() = Encoding.Unicode.GetBytes(s)
                For i As Integer = 0 To tmp.Length - 1
                    addr &= Chr(CInt(tmp(i)))
                Next
            End If
            Return addr
        End Function

        ''' <summary>
        ''' Keeps one byte per character from Asc, so "AB" gives bytes 65 and 66. An empty string
        ''' returns Nothing rather than an empty array.
        ''' </summary>
        Private Function StringToAddress(ByVal s As String) As Byte()
            Dim rtn As Byte() = Nothing
            If s.Length > 0 Then
                Dim tmp(s.Length - 1) As Byte
                For i As Integer = 0 To s.Length - 1
                    tmp(i) = CByte(Asc(s.Chars(i)))
                Next
                Return tmp
            End If
            Return rtn
        End Function

        ''' <summary>
        ''' Any non-zero value, including -1 and 1, is True.
        ''' </summary>
        Public Shared Function ShortToBool(ByVal s As Short) As Boolean
            Dim rtn As Boolean = False
            If s = 0 Then
                rtn = False
            Else
                rtn = True
            End If
            Return rtn
        End Function

        ''' <summary>
        ''' True maps to -1, the value VB itself uses for True as an integer, so
        ''' ShortToBool(BoolToShort(b)) returns b.
        ''' </summary>
        Public Shared Function BoolToShort(ByVal b As Boolean) As Short
            Dim rtn As Short
            If b Then
                rtn = -1
            Else
                rtn = 0
            End If
            Return rtn
        End Function

        Public Enum BUTTON_MODEL
            BUTTON_MODEL_UNKNOWN = 0         'Button model is not available.
            BUTTON_INTERFACE = 9
            BUTTON_MODEL_TEMP = 21           'Button only for temperature.
            BUTTON_MODEL_TEMP_1F = 41
            BUTTON_MODEL_C106 = 101          'Button for temperature.
            BUTTON_MODEL_PIRO = 102          'Button for pressure, depth and temperature.
            BUTTON_MODEL_RT = 103            'Button for acceleration, tilt, temperature and light.
            BUTTON_MODEL_DMOD = 104          'Button for temperature and light.
            BUTTON_MODEL_TEMP_DL = 105
            BUTTON_MODEL_TEMP_PROBE = 106
            BUTTON_MODEL_SWEATHER = 107
        End Enum

        Public Enum C3081_ERR
            ''' <summary>
            ''' The value -1 marks an exception caught in managed code rather than a driver code.
            ''' MyEx checks for it to keep the stored exception.
            ''' </summary>
            C3081_ERR_EXCEPTION = -1
            C3081_ERR_SUCCESS = &H0
            C3081_ERR_NOT_INITIALIZED = &HE0000001
            C3081_ERR_INTERNAL = &HE0000002
            C3081_ERR_TIMEOUT = &HE0000003
            C3081_ERR_ACQUIRE = &HE0000004         ' SetMode, ConnectModem, InitModem
            C3081_ERR_READ = &HE0000005
            C3081_ERR_WRITE = &HE0000006
            C3081_ERR_OWACCESS = &HE0000007
            C3081_ERR_ROLLOVER = &HE0000008
            C3081_ERR_MISSION_NOT_INPROGRESS = &HE0000009
            C3081_ERR_MISSION_INPROGRESS = &HE000000A
            C3081_ERR_DRIVER_BUSY = &HE000000B
        End Enum

    End Class

#Region "Config Classes"

    ''' <summary>
    ''' Pairs a serial number with a type string. The parameterless constructor leaves both fields
    ''' Nothing.
    ''' </summary>
    <Serializable()>
    Public Class C308DeviceWithType
        Public SerialNumber As String
        Public Type As String
        Public Sub New()

        End Sub
        Public Sub New(ByVal sn As String, ByVal ty As String)
            SerialNumber = sn
            Type = ty
        End Sub


    End Class
#End Region
End Namespace

Namespace Devices

#Region "Config Classes"

    ''' <summary>
    ''' Every field starts non-Nothing: empty strings, a new Status22New and an empty sample list.
    ''' </summary>
    <Serializable()>
    Public Class ButtonContainer22New
        Public Sub New()

        End Sub
        Public SerialNumber As String = ""
        Public Description As String = ""

        Public s22 As New CALRAVEL.C308.Nodes.Drivers.Status22New
        Public LogData As New List(Of Single)
    End Class

    ''' <summary>
    ''' Plain mission settings and counters. All fields keep their type defaults (False, 0, the
    ''' minimum date) until set.
    ''' </summary>
    <Serializable()>
    Public Class MissionData22

        Public InProgress As Boolean
        Public MyDate As System.DateTime
        Public FirstSampleDate As System.DateTime
        Public MissionSamples As Integer
        Public TotMissionSamples As Integer
        Public TotDeviceSamples As Integer
        Public MaxSamples As Integer
        Public RolloverOccurred As Boolean
        Public Rate As Short
        Public Delay As Integer
        Public Rollover As Boolean
        Public TimeSync As Boolean

        Public tempEnabled As Boolean
        Public HighTempResolution As Boolean

        Public dataEnabled As Boolean
        Public highDataResolution As Boolean

        Public highTempAlarm As Boolean
        Public lowTempAlarm As Boolean
        Public highDataAlarm As Boolean
        Public lowDataAlarm As Boolean
        Public tempAlarm As Boolean

        Public HighTemp As Single
        Public LowTemp As Single
        Public highData As Single
        Public lowData As Single
        Public tempBytes As Integer
        Public dataBytes As Integer
        Public LogSize As Integer

    End Class

    ''' <summary>
    ''' Same shape as ButtonContainer22New, but holding the Status22 type, with the same non-Nothing
    ''' defaults.
    ''' </summary>
    <Serializable()>
    Public Class ButtonContainer22
        Public SerialNumber As String = ""
        Public Description As String = ""
        Public s22 As New Status22
        Public LogData As New List(Of Single)
    End Class
#End Region
End Namespace
