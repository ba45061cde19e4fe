' Enumerates a node's connection states, from connecting and the waits after errors to connected
' and idle.
Namespace Nodes
''' <summary>
''' Stato del Nodo
''' </summary>
''' <remarks></remarks>
Public Enum CNN_STAT As Short
    ''' <summary>
    ''' Stored as Short; NONE is 0 and each later state counts up by one.
    ''' </summary>
    CNN_STAT_NONE
    CNN_STAT_CONNECTING_TO_DEVICE
    CNN_STAT_WAIT_AFTER_SOCKET_ERROR
    CNN_STAT_WAIT_AFTER_CONNECTION_FAIL
    CNN_STAT_RECOVERING
    CNN_STAT_WAIT_AFTER_RECOVER
    CNN_STAT_CONNECTED
    CNN_STAT_CONNECTED_WAIT_FOR_IDLE
    CNN_STAT_CONNECTED_IDLE
End Enum
End Namespace
