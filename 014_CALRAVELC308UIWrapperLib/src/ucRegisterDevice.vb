''' <summary>
''' Registers the serial number shown in the control when the button is clicked, shows success in
''' green and raises RegisteredChanged; the button stays disabled once registration succeeds.
''' </summary>
Public Class ucRegisterDevice

    Private mIsRegistered As Boolean = False

    Public Event RegisteredChanged(ByVal IsRegistered As Boolean)

    ''' <summary>
    ''' Setting this only stores the flag; it neither raises RegisteredChanged nor changes the
    ''' button.
    ''' </summary>
    Public Property IsRegistered As Boolean
        Set(value As Boolean)
            mIsRegistered = value
        End Set
        Get
            Return mIsRegistered
        End Get
    End Property

    Private Sub bRegKey_Click(sender As Object, e As EventArgs) Handles bRegKey.Click
        EnableReg(False)
        Try
            ' A False return leaves the status text unchanged.
            If Nodes.Devices.DeviceC308.LocallyRegisterSerialNumber(lSerialNumberReg.Text) Then
                lRegisterStatus.Text = "Device successfully registered"
                lRegisterStatus.ForeColor = Color.Green
                mIsRegistered = True
                RaiseEvent RegisteredChanged(mIsRegistered)
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Name & " - error", MessageBoxButtons.OK, MessageBoxIcon.Stop)
        Finally
            ' Runs after success, a False return or an exception, so the button is re-enabled
            ' unless registered.
            EnableReg(Not mIsRegistered)

        End Try
    End Sub

    Private Sub EnableReg(flag As Boolean)
        bRegKey.Enabled = flag
        Me.Refresh()
    End Sub


End Class
