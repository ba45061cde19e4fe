' Defines the Smart1 wired C202-4I device model on top of DeviceSM1WC2022I2O. It changes only the
' device identity, the default serial settings for certain port types and the model name reported
' to logging.
Imports CALRAVEL.Exceptions
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Devices
Imports CALRAVEL.Nodes.Drivers
Imports ZabutLegacy
Imports CALRAVEL
Imports CALRAVEL.Tasks
Imports CALRAVEL.Vars
Imports CALRAVEL.Vars.Internal

Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers

Public Class DeviceSM1WC2024I
    Inherits DeviceSM1WC2022I2O

    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As VarAddress)

        _deviceType = DEVICE_TYPE.DT_DEVICE_HMIP
        _deviceModel = DEVICE_MODEL_SM1W.DM_C2024I.ToString()
        _enumDeviceModel = DEVICE_MODEL_SM1W.DM_C2024I
        _deviceOrigin = DEVICE_ORIGIN_SM1W.DO_FIELD.ToString()

        Dim ncfg As NetConfig = TheVarAddress.NetConfig
        ' Current-loop and RS-485 ports get 4800 baud and GSM ports get 9600, each with 8 data
        ' bits, no parity and one stop bit; other port types keep their existing settings.
        If TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NP_PORT_CURRENT_LOOP Or TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NP_PORT_SERIAL_RS485 Then
            ncfg.Port.Settings = (New Castiddana.COMMSettings(4800, 8, IO.Ports.Parity.None, _
              IO.Ports.StopBits.One)).ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = PORT_TYPE.NP_PORT_GSM Then
            ncfg.Port.Settings = (New Castiddana.COMMSettings(9600, 8, IO.Ports.Parity.None, _
              IO.Ports.StopBits.One)).ToString
        End If
        TheVarAddress.NetConfig = ncfg

        ' Base initialisation runs after the identity fields and port settings are prepared, and
        ' Name is set only after it.
        MyBase.InitBase(TheParent, TheVarAddress)

        Name = "Smart1 Wired C202-4I " & TheVarAddress.FullFriendlyAddress

    End Sub

    ''' <summary>
    ''' Answers named log queries for DeviceModel, VersionOld and AddressDriver; any other name
    ''' returns Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(Name As String) As Object
        Select Case Name
            Case "DeviceModel"
                Return "SM1WC2024I"
            Case "VersionOld"
                Return VersionOld
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing
        End Select
    End Function

End Class
