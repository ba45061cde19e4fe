' Defines a field device that reuses the DeviceSM1WC825 behaviour but reports the C202-DAM model.
' Init tags the device, sets serial defaults that depend on the port type, and then runs the base
' initialisation.
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars

Public Class DeviceSM1WC202DAM
    Inherits DeviceSM1WC825

    ''' <summary>
    ''' Only "DeviceModel" and "AddressDriver" give a value; any other name returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WC202DAM"
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing
        End Select
    End Function


    Public Overrides Sub Init(TheParent As CALRAVEL.Nodes.Devices.Devices, TheVarAddress As VarAddress)

        Me._deviceType = DEVICE_TYPE.FIELD
        Me._deviceModel = DEVICE_MODEL_SM1W.DM_C202DAM.ToString
        Me._enumDeviceModel = DEVICE_MODEL_SM1W.DM_C202DAM
        Me._deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString

        Dim k As NetConfig = TheVarAddress.NetConfig
        ' COM and RS485 ports get 4800 baud, 8N1; COM_NET gets 9600, 8N1. Any other port type
        ' keeps its existing settings.
        If (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COM Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.RS485) Then
            'Write defalt value
            k.Port.Settings = New COMMSettings(4800, 8,
                                                            IO.Ports.Parity.None,
                                                            IO.Ports.StopBits.One).ToString
        ElseIf (TheVarAddress.NetConfig.Port.Type = PORT_TYPE.COM_NET) Then

            'Write defalt value
            k.Port.Settings = New COMMSettings(9600, 8,
                                                            IO.Ports.Parity.None,
                                                            IO.Ports.StopBits.One).ToString
        End If
        ' Assigning k back keeps the new settings even if NetConfig is a structure copy.
        TheVarAddress.NetConfig = k

        InitBase(TheParent, TheVarAddress)

        ' The address is appended with no separator after the model text.
        Name = "Smart1 Wired C202-DAM" & TheVarAddress.FullFriendlyAddress


    End Sub

End Class
