Imports CALRAVEL.Exceptions

Namespace Nodes.Devices
''' <summary>
''' The error codes the Ethernet probe raises: a driver failure, and a request stopped by its
''' cancel signal.
''' </summary>
Public Class CALRAVELExceptions
    Public Const DriverErr As CALRAVEL_ERR = CALRAVEL_ERR.ERR_DRIVER_CUSTOM
    Public Const DriverStopped As CALRAVEL_ERR = CALRAVEL_ERR.TASK_CANCELLED
End Class
End Namespace
