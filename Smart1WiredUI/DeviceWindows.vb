' The Smart1 Wired device windows, one per form name the devices ask for: each is the base
' window that reads model, address, firmware and serial number and holds the manufacturer panel.

Public Class fSM1WC116
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC118
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC202DIG
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC202DP_2
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC202W
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC306
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC309
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC309_P
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC312_2
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WC825
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WCLF485
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WCRF
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WD9020
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WD9040
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WD9050
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WEASYLINK
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WMeteo
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WPT100DL
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WURT232
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WURT485
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WUnknown
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class

Public Class fSM1WWD
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus
End Class
