Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Nodes
Imports CALRAVEL.Simulate

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Simulate

    ''' <summary>
    ''' Only the base setup runs: the core's loop generates the node's simulated vars.
    ''' </summary>
    Public Class URT232Simulator
        Inherits Simulator

        Public Sub New()
        End Sub

        Public Overrides Sub Init(TheParent As Node)
            InitBase(TheParent)
        End Sub

        Protected Overrides Sub Terminate()
        End Sub
    End Class

End Namespace
