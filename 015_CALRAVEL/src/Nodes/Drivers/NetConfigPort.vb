' Holds one port's serializable settings: the port type, the TCP endpoint with its Modbus and
' connection-keep flags, and the serial COM line parameters. It also holds the control-line flags.
' Parity, stop bits and handshaking are stored as text.
Imports System.Drawing.Design

Namespace Nodes.Drivers
<Serializable()>
Public Structure NetConfigPort

    Public PortType As PORT_TYPE
    Public ModbusTCP As Boolean
    Public AutoIPConfig As Boolean

    Public IP As Net.IPAddress
    Public Port As Integer
    Public ConnectionKeep As Boolean

    Public COM As Integer
    Public BaudRate As Integer
    Public DataBits As Integer
    Public Parity As String
    Public StopBits As String
    Public Handshaking As String

    Public MonitorActivationLines As Boolean

    Public DTR_Activated As Boolean
    Public RTS_Activated As Boolean
    Public BREAK_Activated As Boolean
    Public HandController As String

End Structure
End Namespace
