Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices
Imports CALRAVEL.Nodes
Imports CALRAVEL.Simulate

Namespace Global.CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Simulate

    ''' <summary>
    ''' Every override is empty, so creating, initialising or terminating this simulator has no
    ''' effect.
    ''' </summary>
    Public Class URT232Simulator
        Inherits Simulator

        Public Sub New()
        End Sub

        Public Overrides Sub Init(TheParent As Node)
        End Sub

        Protected Overrides Sub Terminate()
        End Sub
    End Class

End Namespace
