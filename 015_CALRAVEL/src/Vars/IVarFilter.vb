' Declares a variable filter that reports its FILTER_TYPE, either none or ignore-value, stored as
' Short.
Namespace Vars
Public Interface IVarFilter

    ReadOnly Property FilterType As FILTER_TYPE

    Enum FILTER_TYPE As Short
        FILTER_NONE
        FILTER_IGNORE_VALUE
    End Enum

End Interface
End Namespace
