' Declares a modal dialog for a variable's address, held both as text and as an integer. It also
' covers the write and datalogger flags, node, device and type description, and MyShowDialog
' returns the result.
Namespace Nodes.Devices
Public Interface iVarAddressConfigDialog
    Property VarAddress As String
    Property VarAddressInt As Integer
    Property VarScrittura As Boolean
    Property VarNodoIpString As String
    Property VarDataLogger As Boolean
    Property VarDispositivo As String
    Property IsSubVariable As Boolean
    Property VarTypesList As List(Of String)
    Property VarTypeDesc As String
    Function MyShowDialog() As DialogResult

    Property dicVarTypeDesc_VarTypeCode_OCPP As Dictionary(Of String, Integer)
End Interface
End Namespace
