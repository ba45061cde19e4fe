' User control that re-raises its Set button's click as a public event, leaving the action to the
' hosting form.
Namespace Controls
Public Class ucD9019Manufacturer

    Public Event bSetClick(ByVal sender As Object, ByVal e As System.EventArgs)

    Private Sub bSet_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles bSet.Click
        RaiseEvent bSetClick(sender, e)
    End Sub
End Class

End Namespace
