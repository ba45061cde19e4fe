' Holds two public integer delay values, both zero by default, in a serializable class.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports System.Xml.Serialization
Imports Utility
Namespace Global.CALRAVEL.Smart1.Wired.Commands
    <Serializable()> Public Class C202Move_Delay
        Public Delay1 As Integer = 0
        Public Delay2 As Integer = 0
    End Class

End Namespace
