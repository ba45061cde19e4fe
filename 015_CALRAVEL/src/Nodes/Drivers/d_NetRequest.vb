' Declares a handler signature that takes one TaskCommandEventArgs from the Calcara library.
Imports ZabutLegacy.Calcara

Namespace Nodes.Drivers
Public Delegate Sub d_NetRequest(ByVal args As TaskCommandEventArgs)

End Namespace
