' Shared helpers: Lang builds the strings that name a node or a variable and clamps a NetConfig's
' idle intervals, while GlobalFunctions holds logging, conversion and tooltip helpers. A node
' address joins assembly, port type and port address. A variable address extends that with device
' model, device address and var ID. Both come in a raw form joined by "à" and a friendly form
' joined by "_" with some port-address characters replaced. Every log writer appends first and
' then calls SizeControlLogFile, which rolls the file to a single "_old" backup once it passes
' 20,000,000 bytes; write errors are swallowed.
#Region "Imports"
Imports System.IO
Imports System.Text
Imports System.Windows.Forms
#End Region

Namespace Globals
    Public Class Lang
        Public Shared ReadOnly AppName As String

#Region "Costanti"
        ''' <summary>
        ''' Joins the parts of the raw addresses; e.g. NodeGetAddress for file F, port type T and
        ''' port address A gives "FàTàA".
        ''' </summary>
        Public Const FULL_ADDRESS_SEP As String = "à"
        ''' <summary>
        ''' Separator of the friendly forms, which also replace some characters of the port address.
        ''' </summary>
        Public Const FULL_ADDRESS_FRIENDLY_SEP As String = "_"

        ''' <summary>
        ''' Minimums enforced by NetConfigNormalize, in seconds.
        ''' </summary>
        Public Const DEF_IDLE_SECS As Long = 1
        Public Const DEF_IDLE_AFTER_ERROR_SECS As Long = 1
        Public Const DEF_MIN_POLLING_SECS As Long = 1
#End Region

#Region "Singleton: fase 1) Dichiaro un campo PRIVATO statico dello STESSO tipo della CLASSE e gli assegno un'istanza"
        ''' <summary>
        ''' Built by the shared initializer and returned by Value; the public constructor still
        ''' allows other instances.
        ''' </summary>
        Private Shared m_Value As New Lang
#End Region
#Region "Funzioni condivise"
        Private Shared Function FullAddressNormalize(fullAddress As String) As String
            FullAddressNormalize = fullAddress.Replace(".", "_")
        End Function
#End Region

#Region "Funzioni statiche"
        ''' <summary>
        ''' Raises IdleAfterErrorSecs and IdleSecs to at least 1 second each and leaves larger
        ''' values alone: IdleSecs 0 becomes 1, while 5 stays 5.
        ''' </summary>
        Public Shared Sub NetConfigNormalize(ByRef TheNetConfig As Nodes.Drivers.NetConfig)
            With TheNetConfig.Idle
                If .IdleAfterErrorSecs < DEF_IDLE_AFTER_ERROR_SECS Then
                    .IdleAfterErrorSecs = DEF_IDLE_AFTER_ERROR_SECS
                End If

                If .IdleSecs < DEF_IDLE_SECS Then
                    .IdleSecs = DEF_IDLE_SECS
                End If
            End With

        End Sub

        ''' <summary>
        ''' The port type enters by its enum name, through ToString.
        ''' </summary>
        Public Shared ReadOnly Property NodeGetAddress(TheNetConfig As Nodes.Drivers.NetConfig) As String
            Get
                NodeGetAddress = TheNetConfig.Assembly.FileName & FULL_ADDRESS_SEP _
                    & TheNetConfig.Port.Type.ToString & FULL_ADDRESS_SEP _
                    & TheNetConfig.Port.Address
            End Get
        End Property

        ''' <summary>
        ''' Same three parts joined by "_", with each of : \ / " and ? in the port address turned
        ''' into "-". For example, "a:b/c" becomes "a-b-c"; other characters pass through.
        ''' </summary>
        Public Shared ReadOnly Property NodeGetFriendlyAddress(AssemblyFriendlyName As String, ThePortType As Nodes.Drivers.PORT_TYPE, ThePortAddress As String) As String
            Get
                Return (AssemblyFriendlyName & FULL_ADDRESS_FRIENDLY_SEP _
                    & ThePortType.ToString & FULL_ADDRESS_FRIENDLY_SEP _
                    & ThePortAddress.Replace(":", "-").Replace("\", "-").Replace("/", "-").Replace("""", "-").Replace("?", "-"))
            End Get
        End Property

        ''' <summary>
        ''' Extends the node address with device model, device address and var ID. The port type is
        ''' joined with &amp; and no ToString, so it appears as its numeric enum value, not by name
        ''' as in NodeGetAddress.
        ''' </summary>
        Public Shared Function VarGetFullAddress(AssemblyName As String, ThePortType As Nodes.Drivers.PORT_TYPE, ThePortAddress As String, TheDeviceModel As String, TheDeviceAddress As String, TheVarID As String) As String
            Return AssemblyName & FULL_ADDRESS_SEP & ThePortType & FULL_ADDRESS_SEP _
                    & ThePortAddress & FULL_ADDRESS_SEP _
                    & TheDeviceModel & FULL_ADDRESS_SEP & TheDeviceAddress _
                    & FULL_ADDRESS_SEP & TheVarID
        End Function

        ''' <summary>
        ''' Only ":" in the port address becomes "-" here, so a "/" or "\" stays in the result,
        ''' unlike NodeGetFriendlyAddress.
        ''' </summary>
        Public Shared Function VarGetFullFriendlyAddress(AssemblyFriendlyName As String, ThePortType As Nodes.Drivers.PORT_TYPE, ThePortAddress As String, TheDeviceModel As String, TheDeviceAddress As String, TheVarID As String) As String
            Return AssemblyFriendlyName & FULL_ADDRESS_FRIENDLY_SEP & ThePortType.ToString & FULL_ADDRESS_FRIENDLY_SEP _
                    & ThePortAddress.Replace(":", "-") & FULL_ADDRESS_FRIENDLY_SEP _
                    & TheDeviceModel & FULL_ADDRESS_FRIENDLY_SEP & TheDeviceAddress _
                    & FULL_ADDRESS_FRIENDLY_SEP & TheVarID
        End Function

#End Region

#Region "Factory Pattern"
#Region "Singleton: fase 2) La SOLA e l'UNICA istanza della classe è fornita da una PROPRIETA', CONDIVISA, in SOLA LETTURA"
        Public Shared ReadOnly Property Value As Lang
            Get
                Value = m_Value
            End Get
        End Property
#End Region

#Region "Costruttori"
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Runs once when the type is first initialized, hooking process exit for the current
        ''' AppDomain.
        ''' </summary>
        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf ProcessExit
        End Sub

#End Region

#Region "Eventi condivisi"
        Private Shared Sub ProcessExit(sender As Object, e As EventArgs)
        End Sub
#End Region
#End Region
    End Class

    Public Module GlobalFunctions
        Public Enum AUTH_DEVICE
            AD_NO = 0
            AD_CREDENTIALS = 1
            AD_CERTIFICATE = 2
        End Enum

        ''' <summary>
        ''' Uses the AppDomain's probing path when one is configured, else its base directory.
        ''' </summary>
        Function GetAssemblyDirectory() As String
            If AppDomain.CurrentDomain.RelativeSearchPath IsNot Nothing Then
                GetAssemblyDirectory = AppDomain.CurrentDomain.RelativeSearchPath
            Else
                GetAssemblyDirectory = AppDomain.CurrentDomain.BaseDirectory
            End If
        End Function

        ''' <summary>
        ''' Rolls the log over once it exceeds 20,000,000 bytes: a 25,000,000-byte "logs\app.txt"
        ''' becomes "logs\app_old.txt", so the next append starts a fresh file and at most one
        ''' backup exists. Reading the length throws if the file is missing, so it runs after a
        ''' write.
        ''' </summary>
        Public Sub SizeControlLogFile(fileName As String)
            Dim nFileLen As Long = My.Computer.FileSystem.GetFileInfo(fileName).Length

            If nFileLen > 20 * 1000000 Then
                Dim OLD_BK As String = IO.Path.GetFileNameWithoutExtension(fileName) & "_old" & IO.Path.GetExtension(fileName)
                Dim OLD_BK_fullname As String = IO.Path.GetDirectoryName(fileName) & "\" & OLD_BK

                ' RenameFile fails when the target name exists, so the previous backup is deleted
                ' first.
                If My.Computer.FileSystem.FileExists(OLD_BK_fullname) Then
                    My.Computer.FileSystem.DeleteFile(OLD_BK_fullname)
                End If

                ' RenameFile takes only the new name, not a path, which is why OLD_BK is passed
                ' and not OLD_BK_fullname.
                My.Computer.FileSystem.RenameFile(fileName, OLD_BK)
            End If
        End Sub

        ''' <summary>
        ''' Appends the text unchanged, then checks the size. Any exception from either step is
        ''' swallowed, so a failed write loses the text without telling the caller.
        ''' </summary>
        Public Sub LogWithSizeControl(fileName As String, text As String)
            Try
                My.Computer.FileSystem.WriteAllText(fileName, text, True)
                SizeControlLogFile(fileName)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Adds a local dd/MM/yy HH:mm:ss.fff timestamp and a space before the text and CRLF after
        ''' it, giving one timestamped line per call.
        ''' </summary>
        Public Sub LogWithSizeControlTimeCR(fileName As String, text As String)
            Dim b As New Text.StringBuilder

            b.Append(Now.ToString("dd/MM/yy HH:mm:ss.fff"))
            b.Append(" ")
            b.Append(text)
            b.Append(vbCrLf)

            LogWithSizeControl(fileName, b.ToString)
        End Sub

        Public Function Bool2Byte(b As Boolean) As Byte
            If b Then
                Return CByte(1)
            Else
                Return CByte(0)
            End If
        End Function

        ''' <summary>
        ''' Any nonzero byte reads as True, so Byte2Bool(2) is True and Bool2Byte of that gives back
        ''' 1, not 2.
        ''' </summary>
        Public Function Byte2Bool(b As Byte) As Boolean
            If b = 0 Then
                Return False
            Else
                Return True
            End If
        End Function

#Region "Log asincroni"
        ''' <summary>
        ''' Creates a new ToolTip component on every call and attaches it to the control as an info
        ''' balloon with a title, kept up for 30 seconds.
        ''' </summary>
        Public Sub SetTooltip(c As Control, t As String, title As String)
            With New ToolTip
                .IsBalloon = True
                .ToolTipIcon = ToolTipIcon.Info
                .UseAnimation = True
                .UseFading = True
                .AutoPopDelay = 30000
                .ToolTipTitle = title

                .SetToolTip(c, t)
            End With
        End Sub

        ''' <summary>
        ''' Async counterpart of LogWithSizeControl, writing the text as UTF-8 bytes.
        ''' </summary>
        Public Async Function LogWithSizeControlAsync(fileName As String, text As String) As Task
            Try
                Dim encodedText() As Byte = Encoding.UTF8.GetBytes(text)

                ' Append creates the file if it is missing. FileShare.None makes a concurrent open
                ' of the same file fail; that failure is swallowed below and this text is lost.
                Using sourceStream As New FileStream(path:=fileName, mode:=FileMode.Append, access:=FileAccess.Write, share:=FileShare.None, bufferSize:=4096, useAsync:=True)
                    Await sourceStream.WriteAsync(buffer:=encodedText, offset:=0, count:=encodedText.Length)
                End Using

                ' Runs after the Using block has closed the stream, so the rename does not meet an
                ' open handle.
                SizeControlLogFile(fileName)
            Catch ex As Exception
            End Try
        End Function

        ''' <summary>
        ''' Same line format as LogWithSizeControlTimeCR, written through the async path.
        ''' </summary>
        Public Async Function LogWithSizeControlTimeCRAsync(fileName As String, text As String) As Task
            Dim b As New Text.StringBuilder

            b.Append(Now.ToString("dd/MM/yy HH:mm:ss.fff"))
            b.Append(" ")
            b.Append(text)
            b.Append(vbCrLf)

            Await LogWithSizeControlAsync(fileName, b.ToString)
        End Function
#End Region
    End Module
End Namespace
