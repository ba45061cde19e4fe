' Defines a device node that takes all variable handling from DeviceSM1WC202R2 and changes only
' its identity: the model it reports to logs and in its model fields, the serial settings applied
' before base initialisation, and its display name. Because nothing else is overridden, reads,
' writes and variable creation behave exactly as in the base class.
Imports ZabutLegacy.Calcara
Imports ZabutLegacy.Castiddana
Imports CALRAVEL.Smart1.Wired.WrapperLib.Tasks
Imports CALRAVEL.Smart1.Wired.WrapperLib.Commands
Imports CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Drivers
Imports System.IO.Ports
Imports CALRAVEL.My.Resources
Imports CALRAVEL.Vars


Imports CALRAVEL.Nodes.Internal
Imports CALRAVEL.Vars.Internal

Public Class DeviceSM1WC202L2
    Inherits DeviceSM1WC202R2


    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' Answers only DeviceModel and AddressDriver; every other key, including ones the base class
    ''' may answer, gives Nothing.
    ''' </summary>
    Public Overrides Function GetLogVar(ByVal Name As String) As Object

        Select Case Name
            Case "DeviceModel"
                Return "SM1WC202L2"
            Case "AddressDriver"
                Return MyBase.Address
            Case Else
                Return Nothing

        End Select
    End Function

    ''' <summary>
    ''' Sets this model's identity before InitBase so the base sees it during initialisation. COM
    ''' and RS485_M1 ports get 4800 baud 8N1 and SERVERCOM ports get 9600 baud 8N1, while other port
    ''' types keep their settings.
    ''' </summary>
    Public Overrides Sub Init(ByVal TheParent As CALRAVEL.Nodes.Devices.Devices, ByVal TheVarAddress As CALRAVEL.Vars.VarAddress)
        Me._deviceType = CALRAVEL.Nodes.Devices.DEVICE_TYPE.SM1W_DEVICE
        MyBase._deviceModel = CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.DEVICE_MODEL_SM1W.DM_C202L2.ToString
        MyBase._enumDeviceModel = DEVICE_MODEL_SM1W.DM_C202L2
        MyBase._deviceOrigin = CALRAVEL.Smart1.Wired.WrapperLib.Nodes.Devices.DEVICE_ORIGIN_SM1W.DO_FIELD.ToString
        Dim n As CALRAVEL.Nodes.Drivers.NetConfig = TheVarAddress.NetConfig


        If TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_COM Or TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_RS485_M1 Then
            Dim sm1wcomm As New ZabutLegacy.Castiddana.COMMSettings(4800, 8, Parity.None, StopBits.One)
            n.Port.Settings = sm1wcomm.ToString
        ElseIf TheVarAddress.NetConfig.Port.Type = CALRAVEL.Nodes.Drivers.PORT_TYPE.PORT_SERVERCOM Then
            Dim sm1wcomm As New ZabutLegacy.Castiddana.COMMSettings(9600, 8, Parity.None, StopBits.One)
            n.Port.Settings = sm1wcomm.ToString
        End If
        TheVarAddress.NetConfig = n

        MyBase.InitBase(TheParent, TheVarAddress)
        Me.Name = "Smart1 Wired C202L2-DAM" & TheVarAddress.FullFriendlyAddress

    End Sub

End Class
