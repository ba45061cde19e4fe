' Shows a device's firmware version read-only and lets the operator edit a serial number. The
' serial number reaches the host through MFSerialNumberChanged only when Set is pressed with
' exactly ten characters after trimming. Both properties read and write the text boxes directly
' and keep no state of their own.
Namespace Controls
    Public Class uctManufacturer

#Region " - Public Events  Declaration - "
        Public Event MFSerialNumberChanged(ByVal sn As String)
#End Region

#Region " - Public Properties - "
        Public Property MFFirmwareVersion As String
            Get
                Return txtFirmware.Text
            End Get
            Set(value As String)
                txtFirmware.Text = value
            End Set
        End Property

        Public Property MFSerialNumber As String
            Get
                Return txtSerialNumber.Text
            End Get
            Set(value As String)
                ' Incoming values are trimmed, so " AB12 " is shown as AB12.
                txtSerialNumber.Text = value.Trim
            End Set
        End Property
#End Region

#Region " - Windows Control/Form Generated Code - "

        Private Sub uctManufacturer_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
            txtFirmware.ReadOnly = True
        End Sub

        Private Sub uctManufacturer_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
            ' Any resize snaps the control back to a fixed 250 by 109, so the host cannot stretch
            ' it.
            Me.Size = New Size(250, 109)
        End Sub

        Private Sub btnSet_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSet.Click
            Try
                ' The check uses the trimmed length, but the event passes the box text as typed.
                ' For example, "  0123456789" passes and is raised with its leading spaces.
                If (txtSerialNumber.Text.Trim.Length <> 10) Then
                    Throw New Exception("Serial number length must be 10")
                End If
                RaiseEvent MFSerialNumberChanged(txtSerialNumber.Text)

            Catch ex As Exception
                ' A failed length check shows an error dialog, and no event is raised.
                MessageBox.Show(ex.Message, Me.ParentForm.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End Sub
#End Region

    End Class
End Namespace
