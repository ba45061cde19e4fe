' Byte-valued command codes for the Smart1 TCP read and write operations.
Imports CALRAVEL.Metabase

Namespace Nodes.Devices
Public Enum COMMANDS_SM1TCP As Byte
    COMMAND_READ = &HA
    COMMAND_WRITE = &H14
End Enum
End Namespace
