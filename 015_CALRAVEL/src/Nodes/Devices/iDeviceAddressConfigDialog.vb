' Declares a modal dialog: callers set Address and Port, call MyShowDialog, and read them back
' afterwards.
Namespace Nodes.Devices
Public Interface iDeviceAddressConfigDialog
    Property Address As String
    Property Port As Integer

    Property IsConfiguringPort As Boolean
    Property IsObjVariable As Boolean

    Function MyShowDialog() As DialogResult
End Interface
End Namespace
