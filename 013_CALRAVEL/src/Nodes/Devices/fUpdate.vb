Namespace Nodes.Devices
''' <summary>
''' Small progress window shown over a device window while values are read or written.
''' </summary>
Public Class fUpdate
    Inherits Form

    Private ReadOnly _label As New Label With {.Dock = DockStyle.Top, .Height = 20, .Text = "Updating...", .TextAlign = ContentAlignment.MiddleCenter}
    Private ReadOnly _bar As New ProgressBar With {.Dock = DockStyle.Fill, .Style = ProgressBarStyle.Marquee}

    Public Sub New()
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        ControlBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        TopMost = True
        Size = New Size(130, 60)
        Controls.Add(_bar)
        Controls.Add(_label)
    End Sub

    Public Sub SetLabel(text As String)
        _label.Text = text
    End Sub

End Class
End Namespace
