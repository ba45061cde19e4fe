' Where a Smart1 TCP device's data comes from: the field or a file.
Imports CALRAVEL.Metabase

Namespace Nodes.Devices

Public Enum DEVICE_ORIGIN_SM1TCP As Short
    DO_FIELD
    DO_FILE

End Enum
End Namespace
