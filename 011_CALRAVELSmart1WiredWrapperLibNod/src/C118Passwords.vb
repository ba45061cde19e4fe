''' <summary>
''' Holds the user and service passwords, each with a built-in default.
''' </summary>
<Serializable()>
Public Class C118Passwords
    Public PwdUser As String = "user"
    Public PwdService As String = "service"
End Class
