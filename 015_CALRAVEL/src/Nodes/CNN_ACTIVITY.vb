Namespace Nodes
''' <summary>
''' Attività da porre in esecuzione per il nodo
''' </summary>
''' <remarks></remarks>
Public Enum CNN_ACTIVITY As Short
    ''' <summary>
    ''' CNN_ACTIVITY_STOP is 0, the value of an unset field.
    ''' </summary>
    CNN_ACTIVITY_STOP
    CNN_ACTIVITY_WAIT
    CNN_ACTIVITY_START
End Enum
End Namespace
