Namespace Nodes.Drivers
''' <summary> Stato della linea fisica </summary>
Public Enum PORT_STATUS As Short
    ''' <summary>
    ''' Plain sequential values, not flags, so one value holds only one status.
    ''' </summary>
    PS_UNKNOWN
    PS_OUTOFSERVICE
    PS_AVAIL
    PS_DTR_ON
    PS_RTS_ON
    PS_CTS_ON
    PS_DSR_ON
    PS_DCD_ON
    PS_RI_ON
    PS_SND_1
    PS_SND_0
    PS_BREAK_ON
End Enum
End Namespace
