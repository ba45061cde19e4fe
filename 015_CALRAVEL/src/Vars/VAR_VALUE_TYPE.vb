' Lists value kinds, array kinds first and then scalars. VV_UNKNOWN is 0 and the rest count up in
' declaration order, so reordering changes their numeric values.
Namespace Vars
''' <summary> Tipo di valore contenuto nella miniread </summary>
Public Enum VAR_VALUE_TYPE

    VV_UNKNOWN

    VV_ARRAY_BOOLEAN
    VV_ARRAY_STRING
    VV_ARRAY_DOUBLE
    VV_ARRAY_BYTE
    VV_ARRAY_WORD
    VV_ARRAY_DWORD
    VV_ARRAY_LWORD
    VV_ARRAY_SWORD
    VV_ARRAY_USTRING
    VV_BOOLEAN
    VV_STRING
    VV_BYTE
    VV_WORD
    VV_DWORD
    VV_LWORD
    VV_SWORD
    VV_DOUBLE
    VV_ERROR
    VV_USTRING
End Enum
End Namespace
