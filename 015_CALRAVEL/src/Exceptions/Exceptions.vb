' Defines the library's exception type, which pairs a CALRAVEL_ERR code with readable text built
' by ErrCodeMessage, and adds a condition-check helper. Every CALRAVELException constructor chains
' into the (message, inner exception) one. That constructor picks the text and sets the code to
' ERR_DOTNET, and the constructors that take a code then replace both the code and the text.
' Message is overridden, so callers see the composed text rather than what the base Exception
' stores.
Namespace Exceptions
    Public Class fException
        Public Sub New()
        End Sub
    End Class

    ''' <summary>
    ''' Carries a CALRAVEL_ERR code. Message is overridden to return _message instead of the base
    ''' text.
    ''' </summary>
    Public Class CALRAVELException
        Inherits Exception

        ''' <summary>
        ''' Fallback text when neither a message nor an inner exception supplies one; ErrCodeMessage
        ''' also returns it for unlisted codes that come without a parameter.
        ''' </summary>
        Private Const Default_Message As String = "PRITAVIK DAC Unknown Error"
        ''' <summary>
        ''' Alias so callers can raise "operation not found" with the unsupported-value code; the
        ''' two compare equal.
        ''' </summary>
        Public Const OPERATION_NOT_FOUND As CALRAVEL_ERR = CALRAVEL_ERR.ERR_UNSUPPORTED_VALUE
        Private _errorCode As CALRAVEL_ERR
        ''' <summary>
        ''' Text returned by Message. Every constructor path assigns it a non-Nothing value.
        ''' </summary>
        Private _message As String

        Public ReadOnly Property ErrCode As CALRAVEL_ERR
            Get
                Return _errorCode
            End Get
        End Property

        Public Overrides ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        Public Shared Function ErrCodeMessage(ByVal ErrorCode As CALRAVEL_ERR) As String
            ' Passes one empty parameter, so listed codes yield their bare text and any other code
            ' yields Default_Message.
            Return ErrCodeMessage(ErrorCode, "")
        End Function

        ''' <summary>
        ''' For each listed code, the fixed text is followed by a new line and Params(0) in
        ''' parentheses when Params(0) is non-empty; ERR_UNSUPPORTED_VAR adds "address: " before it.
        ''' Only the first parameter is read. Example: ERR_CONNECTION_TIMEOUT with "PLC1" gives
        ''' "Connection Timeout", a new line, then "(PLC1)".
        ''' </summary>
        Public Shared Function ErrCodeMessage(ByVal ErrorCode As CALRAVEL_ERR, ByVal ParamArray Params() As String) As String
            Dim sMsg As String
            Select Case ErrorCode
                Case CALRAVEL_ERR.ERR_CONNECTION_TIMEOUT
                    sMsg = "Connection Timeout"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_UNSUPPORTED_DEVICE
                    sMsg = "Unsupported Device"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_UNSUPPORTED_NODE
                    sMsg = "Unsupported Node"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_UNSUPPORTED_DRIVER
                    ' The trailing space is part of the text and stays in front of any new line or
                    ' " - " suffix appended later.
                    sMsg = "Unsupported Driver "
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_UNSUPPORTED_VAR
                    sMsg = "Unsupported Variable"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(address: " & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_UNSUPPORTED_VALUE
                    sMsg = "Unsupported value"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                Case CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED
                    sMsg = "Device disconnected"
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = sMsg & Environment.NewLine & "(" & Params(0) & ")"
                    End If
                ' Unlisted codes, ERR_DOTNET among them, make the caller's first parameter the
                ' whole message.
                Case Else
                    If Params.Length > 0 AndAlso Params(0).Length > 0 Then
                        sMsg = Params(0)
                    Else
                        sMsg = Default_Message
                    End If
            End Select
            Return sMsg
        End Function

        Public Sub New()
            Me.New(Default_Message, Nothing)
        End Sub

        Public Sub New(ByVal message As String)
            Me.New(message, Nothing)
        End Sub

        Public Sub New(ByVal innerException As Exception)
            ' The cast selects the (String, Exception) overload; an empty message makes that
            ' constructor use the inner exception's message.
            Me.New(CType(Nothing, String), innerException)
        End Sub

        ''' <summary>
        ''' The code and text set here replace the ERR_DOTNET code and default text left by the
        ''' chained constructor. Example: ERR_UNSUPPORTED_VAR with "DB1.W4" gives "Unsupported
        ''' Variable", a new line, then "(address: DB1.W4)".
        ''' </summary>
        Public Sub New(ByVal ErrorCode As CALRAVEL_ERR, ByVal ParamArray Params() As String)
            Me.New(Default_Message, Nothing)
            _errorCode = ErrorCode
            _message = ErrCodeMessage(ErrorCode, Params)
        End Sub

        Public Sub New(ByVal errorCode As CALRAVEL_ERR)
            Me.New(Default_Message, Nothing)
            _errorCode = errorCode
            _message = ErrCodeMessage(errorCode)
        End Sub

        Public Sub New(ByVal errorCode As CALRAVEL_ERR, ByVal innerException As Exception)
            Me.New(CType(Nothing, String), innerException)
            _errorCode = errorCode
            ' _message already holds the inner exception's message, or Default_Message when inner
            ' is Nothing, so the result is the code text, " - ", then that text. Example: wrapping
            ' an ERR_UNSUPPORTED_DRIVER exception in a new one with the same code gives
            ' "Unsupported Driver  - Unsupported Driver ".
            _message = ErrCodeMessage(errorCode) & " - " & _message
        End Sub

        Public Sub New(ByVal message As String, ByVal innerException As Exception)
            ' The base gets no inner exception, so InnerException stays Nothing; the inner
            ' exception contributes only its Message text.
            MyBase.New(message, Nothing)
            ' Precedence: a non-empty message, then the inner exception's message, then the
            ' default.
            If message IsNot Nothing AndAlso message.Length > 0 Then
                _message = message
            ElseIf innerException IsNot Nothing Then
                _message = innerException.Message
            Else
                _message = Default_Message
            End If
            _errorCode = CALRAVEL_ERR.ERR_DOTNET
        End Sub
    End Class

    Public Class ExceptionGlobals
        Private Shared m_Value As ExceptionGlobals

        Public Sub New()
        End Sub

        ''' <summary>
        ''' AnErrNumber is not used; only the description reaches the thrown ApplicationException.
        ''' </summary>
        Public Shared Sub Check(ByVal Cond As Boolean, ByVal AnErrNumber As Integer, ByVal AnErrDescr As String)
            If Not Cond Then
                Throw New ApplicationException(AnErrDescr)
            End If
        End Sub

        Public Shared ReadOnly Property Value As ExceptionGlobals
            Get
                Return m_Value
            End Get
        End Property

        ''' <summary>
        ''' On first use of the type, creates the instance returned by Value and registers a
        ''' ProcessExit handler whose body is empty.
        ''' </summary>
        Shared Sub New()
            m_Value = New ExceptionGlobals()
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf ProcessExit
        End Sub

        Private Shared Sub ProcessExit(ByVal sender As Object, ByVal e As EventArgs)
        End Sub
    End Class
End Namespace
