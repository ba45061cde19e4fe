' Event data that holds a text message together with a percent value and a progress flag.
Namespace Nodes
    Partial Public Class InfoNodeEventArgs
        Inherits EventArgs

        Public Msg As String
        Public Percent As Integer
        Public Progress As Boolean

        ''' <summary>
        ''' In this message-only form, Percent is 0 and Progress is False.
        ''' </summary>
        Public Sub New(ByVal msg As String)
            Me.Msg = msg
            Me.Percent = 0
            Me.Progress = False
        End Sub
        Public Sub New(ByVal msg As String, ByVal percent As Integer, ByVal progress As Boolean)
            Me.Msg = msg
            Me.Percent = percent
            Me.Progress = progress
        End Sub
    End Class

End Namespace
