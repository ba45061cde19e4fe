' Scheduler task that wraps one Smart1 TCP command, which TaskUtils.CommandTaskForAction builds
' from the action. Name caches the command's ToString on first read, and if that string is empty
' it is recomputed on every access.
Imports CALRAVEL.Tasks
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars

Namespace Tasks
Public Class TaskSM1TCP
    Inherits CALRAVEL.Tasks.Task

    Sub New(action As TASK_ACTION, driver As Driver, device As Device, [var] As [Var])
        MyBase.New(TaskUtils.CommandTaskForAction(action, driver, device, [var], Nothing))
    End Sub

    Sub New(action As TASK_ACTION, driver As Driver, device As Device, [var] As [Var], args As ArrayList)
        MyBase.New(TaskUtils.CommandTaskForAction(action, driver, device, [var], args))
    End Sub

    Private _name As String = String.Empty


    Public Overrides ReadOnly Property Name() As String
        Get
            If _name.Length = 0 Then
                _name = Me.Command.ToString()
            End If
            Return _name
        End Get
    End Property


End Class
End Namespace
