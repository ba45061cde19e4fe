' Event arguments that carry a block of received bytes; Data returns the same array that was given
' to the constructor.
Namespace Nodes.Drivers
    Public Class NetDataReceivedEventArgs
        Inherits EventArgs

        Private _data() As Byte
        Public ReadOnly Property Data As Byte()
            Get
                Return _data
            End Get
        End Property


        Public Sub New(data() As Byte)
            _data = data
        End Sub
    End Class
End Namespace
