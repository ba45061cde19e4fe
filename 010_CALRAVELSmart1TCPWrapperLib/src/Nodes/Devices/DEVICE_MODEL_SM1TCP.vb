' Smart1 TCP device models, stored as Short, where every model except DM_UNKNOWN (0) is marked
' with DriverMetaDevice under the driver's DriverMetaDevices name.
Imports CALRAVEL.Metabase

Namespace Nodes.Devices
<DriverMetaDevices("Smart1 TCP CALRAVEL Driver")>
Public Enum DEVICE_MODEL_SM1TCP As Short
    DM_UNKNOWN = 0
    <DriverMetaDevice()>
    DM_WD = 1
    <DriverMetaDevice()>
    DM_D9050 = 2
    <DriverMetaDevice()>
    DM_PROBEETH = 3
    <DriverMetaDevice()>
    DM_IMPCOUNT = 4
    <DriverMetaDevice()>
    DM_METEO = 5
    <DriverMetaDevice()>
    DM_D9018 = 6
    <DriverMetaDevice()>
    DM_D9019 = 7
End Enum
End Namespace
