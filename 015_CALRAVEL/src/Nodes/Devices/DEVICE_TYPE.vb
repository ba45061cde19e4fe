Namespace Nodes.Devices
''' <summary>
''' Tipo di periferica
''' </summary>
Public Enum DEVICE_TYPE As Short
    ''' <summary>
    ''' DEVICE_TYPE_UNKNOWN is 0, so an unset field reads as unknown.
    ''' </summary>
    DEVICE_TYPE_UNKNOWN
    DEVICE_TYPE_ANALOG
    DEVICE_TYPE_DIGITAL
    ' C308 (002)
    DT_C308 = DEVICE_TYPE_ANALOG
    DEVICE_TYPE_NONE = DEVICE_TYPE_UNKNOWN
End Enum
End Namespace
