' Declares a modal dialog that edits a serial address string.
Namespace Nodes.Devices
Public Interface iSerialNodeConfigDialog
    Property SerialAddress As String
    Function MyShowDialog() As DialogResult
End Interface
End Namespace
