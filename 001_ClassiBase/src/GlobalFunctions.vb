' Shared helpers for a Windows Forms program. They cover deep cloning and byte serialization
' through BinaryFormatter, adding and removing access rules on directories and registry keys, and
' validating, formatting and comparing phone numbers. They also read and write single bits of
' 16-bit words and append to log files that are rotated once they pass 20,000,000 bytes. The
' security helpers and CopyNetwork catch exceptions, return False and put the message in the
' shared gExMessage. Each log writer appends first and then calls SizeControlLogFile, and
' performance log writes are serialized through PerfMut.
Imports System.IO
Imports System.Threading

Public Module GlobalFunctions

    ''' <summary>
    ''' Module-wide default database kind, DB_SQL_SERVER unless a caller assigns another value.
    ''' </summary>
    Public _dbType As DBType = DBType.DB_SQL_SERVER

    Public Enum DBType
        DB_SQL_SERVER
        DB_POSTGRE_SQL
        ''' <summary>
        ''' SQL_Server is an alias with the same underlying value as DB_SQL_SERVER, so the two
        ''' compare equal.
        ''' </summary>
        SQL_Server = DB_SQL_SERVER
    End Enum

    ' Tipi di modifica della base dati
    Public Enum DB_CHANGE
        DC_INSERT
        DC_UPDATE
        DC_DELETE
        DC_COLUMN_RENAME
    End Enum

    ''' <summary>
    ''' Picks the number format produced by FormattaNumeroInvioMsg; CHIAMATA has no case there, so
    ''' it yields an empty number and an empty error.
    ''' </summary>
    Public Enum SYSTEM_TYPE_FORMAT_MSG
        MESSAGGIO = 0
        SERVIZIO = 1
        CHIAMATA = 2
        WHATSAPP = 3
    End Enum

    ''' <summary>
    ''' Last exception text from the security helpers and CopyNetwork. It is shared by all callers
    ''' and only overwritten on failure, so a caller should read it only after a False result.
    ''' </summary>
    Public gExMessage As String

    ''' <summary>
    ''' Unnamed mutex, so it is local to this process; it keeps threads from interleaving lines in
    ''' PerfLog.txt.
    ''' </summary>
    Public PerfMut As New Mutex


    ''' <summary>
    ''' Deep copy by a round trip through an in-memory binary stream; the object graph must be
    ''' serializable. The Clone context tells serialization callbacks that a copy is being made
    ''' rather than persisted.
    ''' </summary>
    Function CloneObject(Of T)(ByVal obj As T) As T
        Using stm As New System.IO.MemoryStream()
            ' Serializza l'oggetto da clonare
            Dim fmt As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Clone))
            fmt.Serialize(stm, obj)
            ' Rewind so Deserialize reads from the first byte that was written.
            stm.Seek(0, System.IO.SeekOrigin.Begin)

            ' Deserializza nell'oggetto target
            Return CType(fmt.Deserialize(stm), T)
        End Using
    End Function


    '********* AddDirectorySecurity function
    Public Function AddDirectorySecurity(ByVal FileName As String, ByVal Account As String, ByVal Rights As System.Security.AccessControl.FileSystemRights, ByVal ControlType As System.Security.AccessControl.AccessControlType) As Boolean
        ' Returns True when the rule was written. On any exception it returns False and leaves the
        ' reason in gExMessage.
        Dim Result As Boolean = True
        Try
            Dim dInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(FileName)
            ' The rule is added to the directory's current ACL and the whole ACL is written back,
            ' so existing entries are kept.
            Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
            dSecurity.AddAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Account, Rights, ControlType))
            dInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
            Result = False
            gExMessage = ex.Message
        End Try
        Return Result
    End Function

    '********* RemoveDirectorySecurity function
    Public Function RemoveDirectorySecurity(ByVal FileName As String, ByVal Account As String, ByVal Rights As System.Security.AccessControl.FileSystemRights, ByVal ControlType As System.Security.AccessControl.AccessControlType) As Boolean
        Dim Result As Boolean = True
        Try
            Dim dInfo As System.IO.DirectoryInfo = New System.IO.DirectoryInfo(FileName)
            Dim dSecurity As System.Security.AccessControl.DirectorySecurity = dInfo.GetAccessControl()
            ' Removes the given rights for this account and control type from matching rules; the
            ' changed ACL is written back the same way.
            dSecurity.RemoveAccessRule(New System.Security.AccessControl.FileSystemAccessRule(Account, Rights, ControlType))
            dInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
            Result = False
            gExMessage = ex.Message
        End Try
        Return Result
    End Function

    '********* AddRegistrySecurity function
    Public Function AddRegistrySecurity(ByVal rg As Microsoft.Win32.RegistryKey, ByVal Account As String, ByVal Rights As System.Security.AccessControl.RegistryRights, ByVal ControlType As System.Security.AccessControl.AccessControlType) As Boolean
        Dim Result As Boolean = True
        Try
            Dim dSecurity As System.Security.AccessControl.RegistrySecurity = rg.GetAccessControl()
            ' No inheritance or propagation flags, so the rule applies to this key only, not to
            ' its subkeys.
            dSecurity.AddAccessRule(New System.Security.AccessControl.RegistryAccessRule(Account, Rights, System.Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None, ControlType))
            ' Writing the ACL needs a key opened with permission to change its security; otherwise
            ' the exception is caught and False is returned.
            rg.SetAccessControl(dSecurity)
        Catch ex As Exception
            Result = False
            gExMessage = ex.Message
        End Try
        Return Result
    End Function

    '********* RemoveRegistrySecurity function
    Public Function RemoveRegistrySecurity(ByVal rg As Microsoft.Win32.RegistryKey, ByVal Account As String, ByVal Rights As System.Security.AccessControl.RegistryRights, ByVal ControlType As System.Security.AccessControl.AccessControlType) As Boolean
        Dim Result As Boolean = True
        Try
            Dim dSecurity As System.Security.AccessControl.RegistrySecurity = rg.GetAccessControl()
            ' Must match the account, rights, type and flags of the added rule for it to be
            ' removed.
            dSecurity.RemoveAccessRule(New System.Security.AccessControl.RegistryAccessRule(Account, Rights, System.Security.AccessControl.InheritanceFlags.None, System.Security.AccessControl.PropagationFlags.None, ControlType))
            rg.SetAccessControl(dSecurity)
        Catch ex As Exception
            Result = False
            gExMessage = ex.Message
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' Inverse of Serialize: it rebuilds an object graph from bytes produced with the same
    ''' Persistence context. The stream's 1000-byte starting capacity grows as needed.
    ''' </summary>
    Public Function Deserialize(MyBytes() As Byte) As Object
        Using stream As New System.IO.MemoryStream(1000)
            stream.Write(MyBytes, 0, MyBytes.Length)
            Dim deserializer As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Persistence))
            ' The write left the position at the end, so rewind before deserializing.
            stream.Seek(0, System.IO.SeekOrigin.Begin)
            Return deserializer.Deserialize(stream)
        End Using

    End Function

    '********* Serialize function
    Public Function Serialize(ByVal obj As Object) As Byte()
        Using stream As New System.IO.MemoryStream(1000)
            Dim formatter As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter(Nothing, New System.Runtime.Serialization.StreamingContext(System.Runtime.Serialization.StreamingContextStates.Persistence))
            formatter.Serialize(stream, obj)
            stream.Seek(0, System.IO.SeekOrigin.Begin)
            ' ToArray copies the whole buffer whatever the position, giving exactly the serialized
            ' bytes.
            Return stream.ToArray
        End Using
    End Function

    Private Declare Function SendMessage Lib "user32" Alias "SendMessageA" _
    (ByVal hwnd As IntPtr, ByVal wMsg As Integer, _
    ByVal wParam As Integer, ByRef lParam As Integer) As Integer
    ''' <summary>
    ''' Edit-control message that sets tab stops.
    ''' </summary>
    Private Const EM_SETTABSTOPS = 203

    ''' <summary>
    ''' With a count of 1, the edit control uses the single value, passed by reference, as the
    ''' spacing between all tab stops, in dialog template units.
    ''' </summary>
    Public Sub TextBoxSetTabStopDistance(ByVal tb As TextBox, ByVal distance As Integer)
        SendMessage(tb.Handle, EM_SETTABSTOPS, 1, distance)
    End Sub

    '********* Converte una DateTime nel formato gg/mm/yy hh:mm:ss ma restituisce una stringa vuota per la data non assegnata
    Public Function DateToStrSafe(ByVal iDate As DateTime) As String
        Dim tmpDate As DateTime
        tmpDate = DateTime.MinValue
        If iDate = tmpDate Then
            Return ""
        Else
            ' The culture's short date pattern gets a two-digit year, e.g. "dd/MM/yyyy" becomes
            ' "dd/MM/yy", then the 24-hour time is appended.
            Dim pattern As String = My.Application.Culture.DateTimeFormat.ShortDatePattern.Replace("yyyy", "yy")
            Return iDate.ToString(pattern & " HH:mm:ss")
        End If
    End Function


    Public Function IsTelephone(ByVal valueNotEmpty As String) As Boolean

        'Descrizione: controlla che una stringa non sia vuota e contenga solo numeri, con eventuale prefisso del paese
        'Parametri: valueNotEmpty: stringa che deve assolvere a due requisiti (non essere nulla e avere solo numeri e oppure il prefisso)
        Dim stringCheck As String = "^([(][+]\d{1,4}[)])?(\d{2,15})$"
        '' ^([(][+]\d{1,4}[)])? indica che potrà esserci all'inizio del numeto di telefono il prefisso del paese(es +39)


        Dim re As New System.Text.RegularExpressions.Regex(stringCheck)

        Return re.IsMatch(valueNotEmpty.ToString().Trim())

    End Function

    ''' <returns>
    ''' Item1: numero formattato
    ''' Item2: '1: errore generico'</returns>
    ''' <remarks></remarks>
    Public Function FormattaNumeroInvioMsg(ByVal numero As String, ByVal systemTypeFormat As SYSTEM_TYPE_FORMAT_MSG) As (numeroFormattato As String, Errore As String)

        ' Both fields start empty; the tuple converts by position to the named return type.
        Dim _FormatoMsg = (Numero:="", Errore:="")

        Select systemTypeFormat
            Case SYSTEM_TYPE_FORMAT_MSG.MESSAGGIO
                ' Blank or null input sets Errore to "1" in every handled case and leaves the
                ' number empty.
                If (Not String.IsNullOrWhiteSpace(numero)) Then
                    'toglie le parentesi
                    If (numero.IndexOf("(") <> -1) Then
                        numero = numero.Replace("(", "")
                        numero = numero.Replace(")", "")
                    End If
                    _FormatoMsg.Numero = numero
                Else
                    _FormatoMsg.Errore = "1"
                End If
            Case SYSTEM_TYPE_FORMAT_MSG.SERVIZIO
                If (Not String.IsNullOrWhiteSpace(numero)) Then
                    'toglie le parentesi
                    If (numero.IndexOf("(") <> -1) Then
                        numero = numero.Replace("(", "")
                        numero = numero.Replace(")", "")
                    End If

                    ' Removes every "+", then a leading "00", so "(+39)333" and "0039333" both
                    ' give "39333".
                    numero = If(numero.StartsWith("+"), numero.Replace("+", ""), numero.Trim())
                    numero = If(numero.StartsWith("00"), numero.Substring(2), numero.Trim())

                    _FormatoMsg.Numero = numero
                Else
                    _FormatoMsg.Errore = "1"
                End If
            Case SYSTEM_TYPE_FORMAT_MSG.WHATSAPP
                If (Not String.IsNullOrWhiteSpace(numero)) Then
                    'toglie le parentesi
                    If (numero.IndexOf("(") <> -1) Then
                        numero = numero.Replace("(", "")
                        numero = numero.Replace(")", "")
                    End If

                    ' Ensures a leading "+", then turns "+00" into "+", so "0039333" goes
                    ' "+0039333" then "+39333".
                    numero = If(numero.StartsWith("+"), numero.Trim(), "+" & numero)
                    numero = If(numero.StartsWith("+00"), numero.Replace("+00", "+"), numero.Trim())

                    _FormatoMsg.Numero = numero
                Else
                    _FormatoMsg.Errore = "1"
                End If
        End Select
        Return _FormatoMsg
    End Function

    ''' <param name="numeroTelefono1"></param>
    ''' <param name="numeroTelefono2"></param>
    ''' <returns>true se i numeri di telefono corrispondono</returns>
    ''' <remarks></remarks>
    Public Function ControlloNumeriTelefonoUguali(ByVal numeroTelefono1 As String, ByVal numeroTelefono2 As String) As Boolean
        Dim FlUgualeNumeroTelefono As Boolean = False
        ' Keeps only the text after the first ")", dropping a country prefix, e.g. "(+39)0612"
        ' becomes "0612".
        If (numeroTelefono1.IndexOf("(") <> -1) Then
            numeroTelefono1 = numeroTelefono1.Substring(numeroTelefono1.Substring(0, numeroTelefono1.IndexOf(")") + 1).Length, numeroTelefono1.Length - numeroTelefono1.IndexOf(")") - 1)
        End If

        If (numeroTelefono2.IndexOf("(") <> -1) Then
            numeroTelefono2 = numeroTelefono2.Substring(numeroTelefono2.Substring(0, numeroTelefono2.IndexOf(")") + 1).Length, numeroTelefono2.Length - numeroTelefono2.IndexOf(")") - 1)
        End If


        Dim maxLength1 As Integer = numeroTelefono1.Length
        Dim maxLength2 As Integer = numeroTelefono2.Length

        ' Pads the shorter number with the leading characters of the longer one, so the check
        ' succeeds when the shorter number is a suffix of the longer one.
        Dim diffLength As Integer = maxLength1 - maxLength2

        If diffLength < 0 Then
            ' Example: "0612345" against "390612345" gives diffLength -2, and number 1 becomes
            ' "39" + "0612345", which equals number 2.
            numeroTelefono1 = numeroTelefono2.Substring(0, diffLength * -1) + numeroTelefono1
        End If
        If diffLength > 0 Then
            numeroTelefono2 = numeroTelefono1.Substring(0, diffLength) + numeroTelefono2
        End If

        If numeroTelefono1.Equals(numeroTelefono2) Then
            FlUgualeNumeroTelefono = True
        End If

        Return FlUgualeNumeroTelefono
    End Function


    ''' <summary>
    ''' Returns 0 or 1. For val 12 (binary 1100) and NumBit 3, the mask is 8, 12 And 8 is 8, and
    ''' shifting right by 3 gives 1.
    ''' </summary>
    Public Function GetBit(ByVal val As UShort, ByVal NumBit As Integer) As Byte
        Dim mask As UInteger = CUInt(Math.Pow(2, NumBit))
        Return CByte((val And mask) >> NumBit)
    End Function

    Public Function SetBit(ByVal val As UShort, ByVal Out As Byte, ByVal NumBit As Integer) As UShort
        ' Out = 0 clears the bit through the inverted mask; any other Out sets it. For val 5 and
        ' NumBit 1, Out 1 gives 7.
        Dim mask As UShort = CUShort(Math.Pow(2, NumBit))
        If Out = 0 Then
            mask = CUShort(Not mask)
            Return CUShort(val And mask)
        Else
            Return CUShort(val Or mask)
        End If

    End Function

    ' Scrive un messaggio con controllo dimensione
    Public Sub LogWithSizeControl(ByVal fileName As String, ByVal text As String)
        ' Appends the text as given, with no newline or timestamp added. Write errors reach the
        ' caller; only rotation errors are swallowed.
        My.Computer.FileSystem.WriteAllText(fileName, text, True)

        Try
            ' Controllo dimensione file log
            SizeControlLogFile(fileName)
        Catch ex As Exception

        End Try

    End Sub

    Public Sub SizeControlLogFile(ByVal fileName As String)
        ' Controllo dimensione file log
        Dim infoReader As System.IO.FileInfo
        infoReader = My.Computer.FileSystem.GetFileInfo(fileName)
        ' Past 20,000,000 bytes the file is renamed to <name>_old<ext> in the same folder,
        ' replacing any earlier one. For example, "C:\logs\app.txt" becomes "app_old.txt", and the
        ' next append creates a fresh app.txt.
        If infoReader.Length > 20000000 Then
            Dim newFileName As String = IO.Path.GetFileNameWithoutExtension(fileName) & "_old" & System.IO.Path.GetExtension(fileName)
            Dim newFileFullName As String = IO.Path.GetDirectoryName(fileName) & "\" & newFileName
            If My.Computer.FileSystem.FileExists(newFileFullName) Then My.Computer.FileSystem.DeleteFile(newFileFullName)
            ' RenameFile takes a bare file name, not a path, which is why newFileName is passed
            ' instead of newFileFullName.
            My.Computer.FileSystem.RenameFile(fileName, newFileName)
        End If
    End Sub

    Public Sub PerfInfoLogWithSizeControl(ByVal text As String)
        ' Log file next to the executable; each line gets a dd/MM/yy HH:mm:ss: prefix and a CRLF.
        Dim fileName As String = Application.StartupPath & "\PerfLog.txt"
        Try
            ' Inside the Try, so the Finally releases the mutex even when the write throws.
            PerfMut.WaitOne()
            Dim sb As New Text.StringBuilder
            sb.Append(Now.ToString("dd/MM/yy HH:mm:ss: "))
            sb.Append(text)
            sb.Append(vbCrLf)
            My.Computer.FileSystem.WriteAllText(fileName, sb.ToString(), True)
        Catch ex As Exception
        Finally
            PerfMut.ReleaseMutex()
        End Try

        ' Rotation runs after the mutex is released; any failure there is ignored so logging never
        ' breaks the caller.
        Try
            ' Controllo dimensione file log
            SizeControlLogFile(fileName)
        Catch ex As Exception

        End Try
    End Sub

    ' Scrive un messaggio
    Public Sub PerfInfoLogWithSizeControl(ByVal text As String, ByVal ms As Double)
        ' Builds "text: <ms> ms", e.g. "Load: 12.5 ms". The number uses the current culture, so
        ' the decimal separator may be a comma.
        Dim sb As New Text.StringBuilder
        sb.Append(text)
        sb.Append(": ")
        sb.Append(ms.ToString)
        sb.Append(" ms")
        PerfInfoLogWithSizeControl(sb.ToString)
    End Sub

    <System.Runtime.InteropServices.DllImport("advapi32.DLL", EntryPoint:="LogonUser", SetLastError:=True)>
    Public Function LogonUser(ByVal lpszUsername As String, _
     ByVal lpszDomain As String, ByVal lpszPassword As String, _
     ByVal dwLogonType As Integer, ByVal dwLogonProvider As Integer, _
     ByRef phToken As IntPtr) As Integer
    End Function

    <System.Runtime.InteropServices.DllImport("kernel32.dll", EntryPoint:="CloseHandle", CharSet:=System.Runtime.InteropServices.CharSet.Auto)>
    Public Function CloseHandle(ByVal handle As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' Logs on with the given credentials, impersonates that identity and copies with overwrite
    ''' under it. It returns False when the logon fails; gExMessage is set only when an exception
    ''' occurs.
    ''' </summary>
    Public Function CopyNetwork(ByVal Username As String, ByVal Domain As String, ByVal Pwd As String, ByVal sourceFile As String, ByVal destinationFile As String) As Boolean
        Dim Result As Boolean = False

        Dim impersonatedUser As System.Security.Principal.WindowsImpersonationContext = Nothing
        Dim logonIdentity As System.Security.Principal.WindowsIdentity = Nothing
        Dim token As IntPtr = IntPtr.Zero

        Try
            ' A nonzero result means the logon succeeded and token holds a handle that must be
            ' closed.
            Dim bRes As Integer = LogonUser(Username, Domain, Pwd, 9, 0, token)
            If bRes <> 0 Then
                logonIdentity = New System.Security.Principal.WindowsIdentity(token)
                impersonatedUser = logonIdentity.Impersonate()

                File.Copy(sourceFile, destinationFile, True)
                Result = True
            Else
                Result = False
            End If
        Catch ex As Exception
            ' SetLastError on the import lets the Win32 code of the last failing call be read
            ' here.
            Dim errCode As Integer = Runtime.InteropServices.Marshal.GetLastWin32Error()
            gExMessage = errCode.ToString & " Error code: " & errCode.ToString & " " & ex.Message
        Finally
            ' Impersonation is undone before the identity is disposed and the token handle closed,
            ' so the thread gets back its own identity even after a failed copy.
            If impersonatedUser IsNot Nothing Then
                impersonatedUser.Undo()
                impersonatedUser.Dispose()
            End If
            If logonIdentity IsNot Nothing Then logonIdentity.Dispose()
            If token <> IntPtr.Zero Then CloseHandle(token)

        End Try
        Return Result
    End Function

    Public Function GetAssemblyDirectory() As String
        ' A non-null RelativeSearchPath is returned as it stands; otherwise the application's base
        ' directory is used.
        If AppDomain.CurrentDomain.RelativeSearchPath IsNot Nothing Then
            ' Web
            Return AppDomain.CurrentDomain.RelativeSearchPath
        Else
            ' desktop
            Return AppDomain.CurrentDomain.BaseDirectory
        End If
    End Function

    ' Scrive un messaggio con controllo dimensione asincrona
    Public Async Function LogWithSizeControlAsync(ByVal fileName As String, ByVal text As String) As Task
        Dim outputArray() As Byte = System.Text.Encoding.UTF8.GetBytes(text)
        ' Appends the UTF-8 bytes with no sharing, so other opens of the file fail during the
        ' write. The Using block closes the stream before the rename check runs.
        Using sourceStream = New FileStream(fileName, FileMode.Append, FileAccess.Write, FileShare.None, bufferSize:=4096, useAsync:=True)
            Await sourceStream.WriteAsync(outputArray, 0, outputArray.Length)
        End Using
        Try
            ' Controllo dimensione file log
            SizeControlLogFile(fileName)
        Catch ex As Exception

        End Try
    End Function

End Module
