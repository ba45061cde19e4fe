' Builds the task objects that carry C308 variable requests. TaskC308 hands its action, driver,
' device and variable to TaskUtils.CommandTaskForAction, which returns a TaskCommandC308Simple set
' up for polling, reading or writing and stamps the action on it. The base Task then holds that
' command, and TaskC308 takes its name from the command's string form.
Imports CALRAVEL.C308.Nodes
Imports CALRAVEL.Tasks

Namespace Global.CALRAVEL.C308.Tasks

    Public Class TaskCommandC308Simple
        Inherits TaskCommand
        ''' <summary>
        ''' PollRequest is passed unchanged to the base command; CommandTaskForAction sets it True
        ''' only for the two poll actions.
        ''' </summary>
        Friend Sub New(ByVal driver As CALRAVEL.Nodes.Drivers.Driver, _
                       ByVal device As CALRAVEL.Nodes.Devices.Device, _
                       ByVal var As Vars.Var, ByVal PollRequest As Boolean)
            MyBase.New(driver, device, var, PollRequest)

        End Sub
    End Class


    Public Class TaskC308
        Inherits Task
        ''' <summary>
        ''' Caches the task name; an empty value means Name has not been read yet.
        ''' </summary>
        Dim _name As String = String.Empty

        Sub New(ByVal action As TASK_ACTION,
                                 ByVal driver As CALRAVEL.Nodes.Drivers.Driver,
                                 ByVal device As CALRAVEL.Nodes.Devices.Device,
                                 ByVal var As Vars.Var)
            MyBase.New(CALRAVEL.C308.Tasks.TaskUtils.CommandTaskForAction(action, driver, device, var, Nothing))
        End Sub

        ''' <summary>
        ''' The four-argument overload passes Nothing for args, and CommandTaskForAction reads args
        ''' only for ACT_WRITE.
        ''' </summary>
        Sub New(ByVal action As TASK_ACTION,
                                 ByVal driver As CALRAVEL.Nodes.Drivers.Driver,
                                 ByVal device As CALRAVEL.Nodes.Devices.Device,
                                 ByVal var As Vars.Var,
                                  ByVal args As ArrayList)
            MyBase.New(CALRAVEL.C308.Tasks.TaskUtils.CommandTaskForAction(action, driver, device, var, args))
        End Sub

        Public Overrides ReadOnly Property Name() As String
            Get
                ' The name is built on the first read. If the command's ToString is empty, it is
                ' rebuilt on every read.
                If _name.Length = 0 Then _name = [Command].ToString
                Return _name
            End Get
        End Property
    End Class


    Public Class TaskUtils
        Public Shared Function CommandTaskForAction(ByVal action As TASK_ACTION, _
                        ByVal driver As CALRAVEL.Nodes.Drivers.Driver, _
                                ByVal device As CALRAVEL.Nodes.Devices.Device, _
                                 ByVal var As Vars.Var,
                                    ByVal args As ArrayList) As TaskCommand

            Dim task As C308.Tasks.TaskCommandC308Simple

            Select Case action
                Case TASK_ACTION.ACT_POLL, TASK_ACTION.ACT_POLL_BATCH
                    task = New C308.Tasks.TaskCommandC308Simple(driver, device, var, True)
                Case TASK_ACTION.ACT_READ, TASK_ACTION.ACT_READ_BATCH
                    task = New C308.Tasks.TaskCommandC308Simple(driver, device, var, False)
                Case TASK_ACTION.ACT_WRITE
                    task = New C308.Tasks.TaskCommandC308Simple(driver, device, var, False)
                    ' Appends every item of args after whatever Args already holds.
                    ' DriverC308.NetRequest reads index 0 as the variable id and the later indices
                    ' as write values.
                    task.Args.AddRange(args.GetRange(0, args.Count))
                Case Else
                    Throw New Exceptions.CALRAVELException(Exceptions.CALRAVEL_ERR.CALRAVEL_ERR_NOTIMPLEMENTED, "Task Action")
            End Select
            ' The action is stamped after the Select, so every returned command carries the action
            ' that NetRequest dispatches on.
            task.Action = action
            Return task
        End Function
    End Class

End Namespace
