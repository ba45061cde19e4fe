' Pairs each line-control option's bit position with its mask. Each mask is 1 shifted left by its
' position, so position 6 gives &H40.
Namespace Nodes.Drivers
''' <summary> 
''' Impostazione della linea fisica 
''' </summary>
Public Enum PORT_DCB As Short
    PCF_XONXOFF_VAL = 6
    PCF_XONXOFF_MASK = &H40
    PCF_DTRDSR_VAL = 0
    PCF_DTRDSR_MASK = &H1
    PCF_RTSCTS_VAL = 1
    PCF_RTSCTS_MASK = &H2
    PCF_NULLDISCARD_VAL = 15
    PCF_NULLDISCARD_MASK = &H8000S
End Enum

End Namespace
