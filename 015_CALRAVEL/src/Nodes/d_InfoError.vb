' Declares the handler signature for error info: any sender plus InfoErrorEventArgs.
Namespace Nodes
Public Delegate Sub d_InfoError(ByVal sender As Object, ByVal e As InfoErrorEventArgs)

End Namespace
