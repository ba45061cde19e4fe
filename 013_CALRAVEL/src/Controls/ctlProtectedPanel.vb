Namespace Controls
''' <summary>
''' A panel whose contents stay hidden behind a password login (uctLoginToPanel) until the panel's
''' own password is given.
''' </summary>
Public Class ctlProtectedPanel
    Inherits Panel

    Public Event PPOnLogon()
    Public Event PPOnLogoff()

    Private WithEvents _login As New uctLoginToPanel With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(_login)
    End Sub

    Public Property ButtonText As String
        Get
            Return _login.ButtonText
        End Get
        Set(value As String)
            _login.ButtonText = value
        End Set
    End Property

    Public Property PPPassword As String
        Get
            Return _login.LTPPassword
        End Get
        Set(value As String)
            _login.LTPPassword = value
        End Set
    End Property

    Public ReadOnly Property PPIsAuthenticated As Boolean
        Get
            Return _login.LTPIsAuthenticated
        End Get
    End Property

    Public Sub PPLogOn(password As String)
        _login.LTPLogon(password)
    End Sub

    Public Sub PPLogoff()
        _login.LTPLogoff()
    End Sub

    ''' <summary>
    ''' Contents added to the panel stay hidden until the password has been given.
    ''' </summary>
    Protected Overrides Sub OnControlAdded(e As ControlEventArgs)
        MyBase.OnControlAdded(e)
        If e.Control IsNot _login Then e.Control.Visible = PPIsAuthenticated
    End Sub

    Private Sub _login_LTPOnLogon() Handles _login.LTPOnLogon
        ShowContents(True)
        RaiseEvent PPOnLogon()
    End Sub

    Private Sub _login_LTPOnLogoff() Handles _login.LTPOnLogoff
        ShowContents(False)
        RaiseEvent PPOnLogoff()
    End Sub

    Private Sub ShowContents(authenticated As Boolean)
        For Each c As Control In Controls
            c.Visible = (c Is _login) Xor authenticated
        Next
    End Sub

End Class
End Namespace
