Namespace Nodes.Devices
''' <summary>
''' Motivo della modifica di un device
''' </summary>
''' <remarks></remarks>
Public Enum DEVICE_CHANGED_REASON
    ''' <summary>
    ''' DEVICE_CHANGED_MONITOR is 0.
    ''' </summary>
    DEVICE_CHANGED_MONITOR
    DEVICE_CHANGED_STATUS
End Enum
End Namespace
