Namespace Controls
''' <summary>
''' The login page of DeviceWindow2: a uctLoginToPanel whose three levels are passed on as
''' LoginAdmin, LoginInstaller and LoginUser.
''' </summary>
Public Class ucLogin
    Inherits UserControl

    Public Event LoginAdmin()
    Public Event LoginInstaller()
    Public Event LoginUser()

    Private WithEvents _login As New uctLoginToPanel With {.Dock = DockStyle.Fill}

    Public Sub New()
        Controls.Add(_login)
    End Sub

    Private Sub _login_LTPOnLogon() Handles _login.LTPOnLogon
        RaiseEvent LoginAdmin()
    End Sub

    Private Sub _login_LTPOnLogonInstaller() Handles _login.LTPOnLogonInstaller
        RaiseEvent LoginInstaller()
    End Sub

    Private Sub _login_LTPOnLogonUser() Handles _login.LTPOnLogonUser
        RaiseEvent LoginUser()
    End Sub

End Class
End Namespace
