' Holds a node's serializable network configuration: the driver assembly to load, the port
' settings, idle timing, network monitoring, and a simulation switch with its settings text.
' Serializable lets the nested structures be saved and restored as a whole.
Namespace Nodes.Drivers
<Serializable()>
Public Structure NetConfig
    Public Assembly As NetConfigAssembly
    Public Port As NetConfigPort
    Public Idle As NetConfigIdle
    Public Monitor As NetConfigMonitor
    Public Simulating As Boolean
    Public SimulatingSettings As String
End Structure

<Serializable()>
Public Structure NetConfigAssembly
    Public FilePath As String
    Public FileName As String
    Public FriendlyName As String
End Structure

<Serializable()>
Public Structure NetConfigIdle
    Public IdleSecs As Long
    Public IdleAfterErrorSecs As Long
    Public Allowed As Boolean
End Structure

<Serializable()>
Public Structure NetConfigMonitor
    Public MonitorNet As Boolean
    Public PollingNetSecs As Double
End Structure

End Namespace
