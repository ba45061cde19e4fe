Namespace Nodes.Drivers
''' <summary>
''' Dettaglio del tipo delle porte
''' </summary>
''' <remarks></remarks>
Public Enum PORT_TYPE_DETAIL As Integer
    ''' <summary>
    ''' Length_232 is 0; all members describe serial 232 settings.
    ''' </summary>
    Length_232
    Parity_232
    StopBits_232
    HandShaking_232
End Enum
End Namespace
