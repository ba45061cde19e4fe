' Declares the handler signature for received network data: a sender and NetDataReceivedEventArgs.
Namespace Nodes.Drivers
Public Delegate Sub d_NetDataReceived(sender As Object, e As NetDataReceivedEventArgs)

End Namespace
