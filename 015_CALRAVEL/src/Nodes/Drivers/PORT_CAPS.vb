' Lists port capabilities valued 1 to 4; none of them is 0.
Imports ZabutLegacy.GfxBasic

Namespace Nodes.Drivers
Public Enum PORT_CAPS
    PC_STANDARD = 1
    PC_SPECIAL
    PC_PARALLEL
    PC_FORWARD_CONTROL
End Enum

End Namespace
