' Declares the handler signature, called with the Device whose monitoring changed.
Namespace Nodes.Devices
Delegate Sub d_DeviceMonitorChanged(device As Device)

End Namespace
