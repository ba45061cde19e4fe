''' <summary>
''' The window of a Smart1 TCP device of a model the driver does not know: the base window with the
''' model, serial number and firmware version it reads from the device.
''' </summary>
Public Class fSM1TCPUnknown
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow

    Friend WithEvents lblInfo As New Label With {.Name = "lblInfo", .Location = New Point(16, 96), .AutoSize = True, .Font = New Font("Verdana", 9.75F)}

    Public Sub New()
        MyBase.New()
        Controls.Add(lblInfo)
    End Sub

    Private Sub fSM1TCPUnknown_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lblHeader.Text = "Unknown Smart1 Model"
        Text = "CALRAVEL Driver for Smart1 TCP devices"
        For Each varName As String In {"VAR_MODEL", "VAR_SERIAL_NUMBER", "VAR_FIRMWARE_VERSION"}
            TaskAsyncResult.WaitForComplete(_service.ExecuteVarRead(_address, varName))
        Next
        lblInfo.Text = String.Format("Model: {1}{0}Serial number: {2}{0}Firmware version: {3}", vbCrLf,
                                     _service.Var_GetValue(_address, "VAR_MODEL"),
                                     _service.Var_GetValue(_address, "VAR_SERIAL_NUMBER"),
                                     _service.Var_GetValue(_address, "VAR_FIRMWARE_VERSION"))
    End Sub
End Class
