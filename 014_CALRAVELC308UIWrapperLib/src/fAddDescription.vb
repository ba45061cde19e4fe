''' <summary>
''' Asks for the description saved with a mission file (tbDescription); OK or Cancel.
''' </summary>
Public Class fAddDescription
    Inherits Form

    ''' <summary>
    ''' Public so the caller can read the typed text after ShowDialog returns OK.
    ''' </summary>
    Public tbDescription As New TextBox
    Private bOK As New Button
    Private bCancel As New Button

    Public Sub New()
        Text = "Description"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ClientSize = New Size(360, 84)
        tbDescription.SetBounds(12, 12, 336, 20)
        bOK.Text = "OK"
        bOK.DialogResult = DialogResult.OK
        bOK.SetBounds(192, 48, 75, 25)
        bCancel.Text = "Cancel"
        bCancel.DialogResult = DialogResult.Cancel
        ' Cancel ends at 273 + 75 = 348, the text box's right edge (12 + 336), leaving 12 pixels
        ' to the 360-wide client edge.
        bCancel.SetBounds(273, 48, 75, 25)
        ' Enter presses OK and Esc presses Cancel; each button's DialogResult closes the modal
        ' dialog with that result.
        AcceptButton = bOK
        CancelButton = bCancel
        Controls.AddRange(New Control() {tbDescription, bOK, bCancel})
    End Sub
End Class
