' Modal dialog that collects a device address and port. Callers open it through MyShowDialog and
' read the properties afterwards, while OK closes with DialogResult.OK only once the overridable
' ValidaCampi check passes.
Namespace Nodes.Devices
Public Class DeviceAddressConfigDialog
    Implements iDeviceAddressConfigDialog

    Public Sub New()

        InitializeComponent()

    End Sub

    Public Property Address As String = "" Implements iDeviceAddressConfigDialog.Address
    ''' <summary>
    ''' Starts at -1 until a caller or subclass assigns a port.
    ''' </summary>
    Public Property Port As Integer = -1 Implements iDeviceAddressConfigDialog.Port
    Public Property IsConfiguringPort As Boolean = False Implements iDeviceAddressConfigDialog.IsConfiguringPort
    Public Property IsObjVariable As Boolean = False Implements iDeviceAddressConfigDialog.IsObjVariable
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click

        If Me.ValidaCampi Then
            'Set the dialog result to OK and close the form
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click

        'Set the dialog result to Cancel and close the form
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()

    End Sub

    Public Function MyShowDialog() As Windows.Forms.DialogResult Implements iDeviceAddressConfigDialog.MyShowDialog

        Return Me.ShowDialog()

    End Function

    ''' <summary>
    ''' The base check always returns False, so OK leaves the dialog open until a derived dialog
    ''' overrides this to validate its fields and return True.
    ''' </summary>
    Protected Overridable Function ValidaCampi() As Boolean
        Return False
    End Function

End Class
End Namespace
