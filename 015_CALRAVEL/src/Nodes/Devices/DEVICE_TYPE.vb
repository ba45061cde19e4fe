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
    ' 008 Smart1 Modbus
    DT_WIZARD
    DT_DEVICE
    Sensor
    ''' <summary>
    ''' Smart1 TCP (010) names: measuring devices are analog, the pulse counter digital.
    ''' </summary>
    SMART_1 = DEVICE_TYPE_ANALOG
    DT_PRIVATE = DEVICE_TYPE_ANALOG
    CW = DEVICE_TYPE_ANALOG
    DEVICE_FIELD = DEVICE_TYPE_ANALOG
    FIELDDEVICE = DEVICE_TYPE_ANALOG
    DT_DATALOGGER = DEVICE_TYPE_ANALOG
    DT_IMPCOUNT = DEVICE_TYPE_DIGITAL
    DT_CUSTOM = DEVICE_TYPE_UNKNOWN
End Enum
End Namespace
