Namespace Nodes.Devices
''' <summary> Stato della variabile del device corrente </summary>
Public Enum DEVICE_VAR_STAT
    ''' <summary>
    ''' DVS_EMPTY is 0, the state of an unset field.
    ''' </summary>
    DVS_EMPTY
    DVS_OK
    DVS_LOCKED_BY_TASK
    DVS_LOCKED_BY_BY_TASK_TIMEOUT
    DVS_CHANGED
End Enum

End Namespace
