' Builds Smart1 wired tasks around a TaskCommandSM1WSimple command. Both TaskSM1W constructors
' pass the action, driver, device, variable and optional arguments to
' TaskUtils.CommandTaskForAction. That method chooses the poll-request flag, copies the arguments
' and stamps the action. Each task's name is then derived lazily from its command.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports ZabutLegacy

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Tasks
    ''' <summary>
    ''' Command with no behaviour of its own: all four arguments go straight to TaskCommand.
    ''' </summary>
    Public Class TaskCommandSM1WSimple
        Inherits TaskCommand

        Friend Sub New(driver As Driver, device As Device, var As Var, PollRequest As Boolean)
            MyBase.New(driver, device, var, PollRequest)
        End Sub
    End Class

    Public Class TaskSM1W
        Inherits Task

        ''' <summary>
        ''' Computed from Command.ToString on first read and cached; if that string is empty, it is
        ''' computed again on every read.
        ''' </summary>
        Private _name As String = String.Empty : Public Overrides ReadOnly Property Name As String
            Get
                If (_name.Length = 0) Then
                    _name = Command.ToString()
                End If
                Return _name
            End Get
        End Property

        ''' <summary>
        ''' Overload for actions that need no arguments; an unknown action throws from
        ''' CommandTaskForAction before the task exists.
        ''' </summary>
        Public Sub New(action As TASK_ACTION, driver As Driver, device As Device, var As Var)
            MyBase.New(TaskUtils.CommandTaskForAction(action, driver, device, var, Nothing))
        End Sub

        Public Sub New(action As TASK_ACTION, driver As Driver, device As Device, var As Var, args As Collections.ArrayList)
            MyBase.New(TaskUtils.CommandTaskForAction(action, driver, device, var, args))
        End Sub

    End Class

    Public Class TaskUtils
        ''' <summary>
        ''' Reads are built as poll requests; writes and custom actions are not. Datalog variants
        ''' differ only in Action. args, when given, is copied into the command (write values,
        ''' custom arguments). Unknown actions throw ECO_BAD_ARGS.
        ''' </summary>
        Public Shared Function CommandTaskForAction(action As TASK_ACTION, driver As Driver, device As Device, var As Var, args As Collections.ArrayList) As TaskCommand
            Dim t As TaskCommand

            Select Case action
                Case TASK_ACTION.TA_GET_VALUE, TASK_ACTION.TA_GET_VALUE_DATALOG
                    t = New TaskCommandSM1WSimple(driver, device, var, True)
                Case TASK_ACTION.TA_SET_VALUE, TASK_ACTION.TA_SET_VALUE_DATALOG
                    t = New TaskCommandSM1WSimple(driver, device, var, False)
                Case TASK_ACTION.TA_CUSTOM
                    t = New TaskCommandSM1WSimple(driver, device, var, False)

                Case Else
                    Throw New CALRAVELException(CALRAVEL_ERR.ECO_BAD_ARGS, "Task Action")
            End Select

            ' When args is Nothing, the command's Args are left as the constructor created them.
            If args IsNot Nothing Then t.Args.AddRange(args)
            ' Action is set after construction, so plain and datalog variants share one command
            ' type and differ only here.
            t.Action = action
            Return t
        End Function
    End Class

End Namespace
