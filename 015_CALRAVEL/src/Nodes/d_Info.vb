' Declares the handler signature for a Node's informational event, which carries
' InfoNodeEventArgs.
Namespace Nodes
Public Delegate Sub d_Info(ByVal sender As Node, ByVal e As InfoNodeEventArgs)

End Namespace
