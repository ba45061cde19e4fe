' Device collection for C308 nodes. For a given address it returns the existing device, or
' creates, initialises and stores one whose class matches the address's model.
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.OW.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Events
Imports CALRAVEL.Nodes
Imports CALRAVEL.Exceptions

Imports CALRAVEL.C308.Nodes.Devices
Namespace Devices
    Public Class DevicesC308
        Inherits CALRAVEL.Nodes.Devices.Devices

        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides Function Add(ByRef TheVarAddress As CALRAVEL.Vars.VarAddress) As CALRAVEL.Nodes.Devices.Device
            Dim RtnValue As Device
            ' Lookup is by DeviceAddress, so a second Add for the same address returns the first
            ' device and ignores the model it carries.
            If MyBase.Contains(TheVarAddress.DeviceAddress) Then
                RtnValue = MyBase.Item(TheVarAddress.DeviceAddress)
            Else
                Dim NewDevice As Device
                ' The second argument is the fallback model. DM_UNKNOWN maps to DeviceC308Unknown,
                ' and any model other than the three listed throws ERR_KEY_TYPE_NOT_SUPPORTED.
                Select Case ZabutLegacy.Adranon.SafeTo.ToEnumItem(Of DEVICE_MODEL_C308)(TheVarAddress.DeviceModel, DEVICE_MODEL_C308.DM_UNKNOWN)
                    Case DEVICE_MODEL_C308.DM_UNKNOWN
                        NewDevice = New DeviceC308Unknown
                    Case DEVICE_MODEL_C308.DM_C308_B21
                        NewDevice = New DeviceC308B21
                    Case DEVICE_MODEL_C308.DM_C308_B22
                        NewDevice = New DeviceC308B22
                    Case Else
                        Throw New CALRAVELException(CALRAVEL_ERR.ERR_KEY_TYPE_NOT_SUPPORTED)
                End Select
                ' Init runs before the device enters the collection, so a device whose Init throws
                ' is never stored.
                NewDevice.Init(Me, TheVarAddress)
                MyBase.Add(NewDevice)
                RtnValue = NewDevice
            End If
            Return RtnValue
        End Function

        Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Node)
            MyBase.InitBase(TheParent)
        End Sub

    End Class
End Namespace
