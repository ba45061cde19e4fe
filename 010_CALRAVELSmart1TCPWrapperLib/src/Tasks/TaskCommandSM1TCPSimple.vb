' Task command used for every Smart1 TCP action; it only forwards its arguments to TaskCommand.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices

Namespace Tasks
Public Class TaskCommandSM1TCPSimple
    Inherits TaskCommand

    Friend Sub New(driver As Driver, device As Device, [var] As [Var], PollRequest As Boolean)
        MyBase.New(driver, device, [var], PollRequest)
    End Sub
End Class
End Namespace
