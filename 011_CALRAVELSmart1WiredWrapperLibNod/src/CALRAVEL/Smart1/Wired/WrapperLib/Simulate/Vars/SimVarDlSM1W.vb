' Simulated analog variable that adds a public Initialized flag, False at construction, and passes
' its constructor arguments unchanged to SimVarAnalog.
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Vars
Imports CALRAVEL.Simulate.Vars

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Simulate.Vars
    Public Class SimVarDlSM1W
        Inherits SimVarAnalog
        Public Initialized As Boolean
        Friend Sub New(TheParent As Device, TheVarAddress As VarAddress)
            MyBase.New(TheParent, TheVarAddress)
        End Sub
    End Class
End Namespace
