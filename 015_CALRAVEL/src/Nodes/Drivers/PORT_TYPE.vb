Namespace Nodes.Drivers
''' <summary>
''' Tipo delle porte
''' </summary>
''' <remarks></remarks>
Public Enum PORT_TYPE As Short
    ''' <summary>
    ''' PT_NONE is 0, so an unset NetConfigPort.PortType reads as no port.
    ''' </summary>
    PT_NONE
    PT_232
    PT_485
    PT_TCP
    PT_232_VIRTUAL_PAIR
    ASYMETRIC_SERIAL_PORT = PT_232
    RS485_PORT = PT_485
    TCPIP_PORT = PT_TCP
End Enum
End Namespace
