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
    ''' <summary>Smart1 HTTP (006) names.</summary>
    DT_DATALOGGER = DEVICE_TYPE_ANALOG
    HARDWARE = DEVICE_TYPE_ANALOG
End Enum
End Namespace
