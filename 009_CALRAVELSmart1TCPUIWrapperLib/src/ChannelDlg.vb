Imports CALRAVEL.Smart1.TCP.WrapperLib.Nodes.Devices

''' <summary>
''' The D9050 channel dialog: channel number (CH), device type (DV, its value the DEV_TYPE code),
''' device address (AD) and the probe type of that device (Sensor, listed from 1).
''' </summary>
Public Class ChannelDlg
    Inherits Form

    ''' <summary>
    ''' Channel ranges over 1 to 60 and address over 1 to 247, and each NumericUpDown keeps its
    ''' entry within that range.
    ''' </summary>
    Friend WithEvents CH As New NumericUpDown With {.Name = "CH", .Minimum = 1, .Maximum = 60, .Location = New Point(120, 12), .Width = 80}
    Friend WithEvents DV As New ComboBox With {.Name = "DV", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(120, 42), .Width = 220}
    Friend WithEvents AD As New NumericUpDown With {.Name = "AD", .Minimum = 1, .Maximum = 247, .Location = New Point(120, 72), .Width = 80}
    Friend WithEvents Sensor As New ComboBox With {.Name = "Sensor", .DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(120, 102), .Width = 220}
    ''' <summary>
    ''' With a DialogResult on each button, a dialog opened with ShowDialog closes with OK or Cancel
    ''' without any Click handler.
    ''' </summary>
    Friend WithEvents bOK As New Button With {.Name = "bOK", .Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(184, 140)}
    Friend WithEvents bCancel As New Button With {.Name = "bCancel", .Text = "Cancel", .DialogResult = DialogResult.Cancel, .Location = New Point(265, 140)}

    Public Sub New()
        Text = "Channel"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(356, 176)
        Font = New Font("Verdana", 8.25F)
        AcceptButton = bOK
        CancelButton = bCancel
        ' Labels start at 14 and step 30 pixels, lining up with the inputs at 12, 42, 72 and 102.
        Dim y = 14
        For Each caption In {"Channel", "Device", "Address", "Probe"}
            Controls.Add(New Label With {.Text = caption, .Location = New Point(12, y), .AutoSize = True})
            y += 30
        Next
        Controls.AddRange(New Control() {CH, DV, AD, Sensor, bOK, bCancel})
        Dim types As New List(Of DevTypeSelector)
        For Each t As TableItem.DEV_TYPE In [Enum].GetValues(GetType(TableItem.DEV_TYPE))
            types.Add(New DevTypeSelector(CByte(t), TableItem.DeviceTypeStr(CByte(t))))
        Next
        DV.DisplayMember = "Descrizione"
        DV.ValueMember = "ID"
        ' Giving DV its own BindingContext makes the list bind at once, so SelectedValue already
        ' holds a DEV_TYPE code when FillSensors runs below.
        DV.BindingContext = New BindingContext
        DV.DataSource = types
        FillSensors()
    End Sub

    ''' <summary>The probe types the selected device offers.</summary>
    Private Sub FillSensors()
        ' Clearing first means that with no device selected, or a device with no probe names, the
        ' list ends up empty.
        Sensor.Items.Clear()
        If DV.SelectedValue Is Nothing Then Exit Sub
        ' Probe numbers 1 to 20 are asked for in order, stopping at the first empty name; a device
        ' with three names lists three entries, indices 0 to 2 standing for probes 1 to 3.
        For p As Byte = 1 To 20
            Dim s = TableItem.ProbeTypeStr(CByte(DV.SelectedValue), p)
            If s = "" Then Exit For
            Sensor.Items.Add(s)
        Next
    End Sub

    Private Sub DV_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DV.SelectedIndexChanged
        FillSensors()
        ' FillSensors leaves no probe selected, so after a device change the first probe is
        ' preselected whenever one exists.
        If Sensor.Items.Count > 0 Then Sensor.SelectedIndex = 0
    End Sub
End Class
