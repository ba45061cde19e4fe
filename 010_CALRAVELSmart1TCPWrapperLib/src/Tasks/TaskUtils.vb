' Maps a task action to a TaskCommandSM1TCPSimple. Poll reads (datalogger and real-time) are
' marked as poll requests and ignore args, single reads and writes copy args when given, and
' execute needs a non-Nothing args list.
Imports CALRAVEL.Tasks
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars

Namespace Tasks
Public Class TaskUtils

    Public Shared Function CommandTaskForAction(action As TASK_ACTION, driver As Driver, device As Device, [var] As [Var], args As ArrayList) As TaskCommand
        Dim result As TaskCommand

        Select Case action
            Case TASK_ACTION.TASK_READ_DATALOGGER, TASK_ACTION.TASK_READ_RT_VAR
                result = New TaskCommandSM1TCPSimple(driver, device, [var], True)
            Case TASK_ACTION.TASK_READ_SINGLE_VAR, TASK_ACTION.TASK_WRITE_VAR
                result = New TaskCommandSM1TCPSimple(driver, device, [var], False)
                ' A write's value travels in Args(0), where the device's NetRequest reads it.
                If args IsNot Nothing Then result.Args.AddRange(args)
            Case TASK_ACTION.TASK_EXECUTE
                result = New TaskCommandSM1TCPSimple(driver, device, [var], False)
                result.Args.AddRange(args.GetRange(0, args.Count))
            ' Any other action is rejected as bad configuration, so a new action must be added
            ' here before tasks can use it.
            Case Else
                Throw New CALRAVELException(CALRAVEL_ERR.CALRAVEL_ERR_BAD_CONFIG, "Task Action")
        End Select

        result.Action = action

        Return result
    End Function

End Class

End Namespace
