' The Smart1 Wired device windows, one per form name the devices ask for: each is the base
' window below, which reads model, address, firmware and serial number and holds the manufacturer
' panel.

''' <summary>
''' The base of the Smart1 Wired windows: shows the model and address the device reports, and names
''' the model in the title and header, as the Smart1 TCP and Modbus windows do once the model is read.
''' </summary>
Public Class DeviceWindowSM1W
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

    Protected Overrides Sub LoadAfterModelDetecting()
        MyBase.LoadAfterModelDetecting()
        lModel.Text = _model
        lAddress.Text = _addressDriver
        _modelVerbose = _model
        _title = "CALRAVEL Driver for Smart1 Wired " & _model
        _dws.Title = _title
    End Sub
End Class

Public Class fSM1WC116
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC118
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC202DIG
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC202DP_2
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC202W
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC306
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC309
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC309_P
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC312_2
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WC825
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WCLF485
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WCRF
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WD9020
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WD9040
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WD9050
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WEASYLINK
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WMeteo
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WPT100DL
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WURT232
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WURT485
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WUnknown
    Inherits DeviceWindowSM1W
End Class

Public Class fSM1WWD
    Inherits DeviceWindowSM1W
End Class
