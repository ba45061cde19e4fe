' Declares a device window. Init gives it the device address, its IDeviceService and its callback
' before Show or ShowDialog. The three logon flags set the access level it runs under.
Imports System.ServiceModel
Imports ZabutLegacy.GfxBasic
Imports StruttureDati

Namespace Nodes.Devices
Public Interface iDeviceWindow
    Sub Init(Address As String, Service As IDeviceService, ServiceCallBack As IDeviceCallBack)
    Sub Show()
    Sub Show(owner As IWin32Window)
    Sub ShowDialog()
    Sub ShowDialog(owner As IWin32Window)
    Sub Close()

    Event Disposed()

    Property IsManufacturerLogon As Boolean
    Property IsMaintenanceLogon As Boolean
    Property IsUserLogon As Boolean
End Interface
End Namespace
