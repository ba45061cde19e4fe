' Serializable kinds of count that a Smart1 device value may stand for.
Namespace Nodes.Devices
<Serializable()>
Public Enum CountType
    GENERICO
    GAS
    ACQUA
    P_ATT_IN
    P_REATT_IN
    P_ATT_OUT
    P_REATT_OUT
End Enum
End Namespace
