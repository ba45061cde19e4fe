' User control that republishes double-clicks on its inner channel grid as a public event, so the
' hosting form can react to them.
Imports CALRAVEL.Smart1.Wired.WrapperLib.DAL.Config.D9000

Namespace Controls
Public Class ucD9019Channels

    Public Event dgwChannelsCellDoubleClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs)

    Private Sub dgwChannels_CellDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgwChannels.CellDoubleClick
        ' Sender stays the grid, not this control, and e carries the clicked row and column
        ' indexes.
        RaiseEvent dgwChannelsCellDoubleClick(sender, e)
    End Sub

End Class
End Namespace
