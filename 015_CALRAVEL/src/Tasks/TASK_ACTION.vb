Namespace Tasks
''' <summary>
''' Tipo dell'azione per il quale la tssk è abilitata
''' </summary>
''' <remarks></remarks>
Public Enum TASK_ACTION As Short
    ''' <summary>
    ''' Values run 0 to 6 as Short. ParamsSetVarValue reports TA_SET_VAR.
    ''' </summary>
    TA_NONE
    TA_GET_VAR
    TA_POLL_VAR
    TA_GET_VAR_DL
    TA_POLL_VAR_DL
    TA_SET_VAR
    TA_GET_DEVICELIST
End Enum
End Namespace
