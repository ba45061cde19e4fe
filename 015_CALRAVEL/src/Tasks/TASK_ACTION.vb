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
    ' C308 (002): node/driver/TaskUtils, B21/Unknown and B22 name the same actions three ways.
    ACT_READ = TA_GET_VAR
    ACT_POLL = TA_POLL_VAR
    ACT_READ_BATCH = TA_GET_VAR_DL
    ACT_POLL_BATCH = TA_POLL_VAR_DL
    ACT_WRITE = TA_SET_VAR
    ACTION_READ = TA_GET_VAR
    ACTION_NET_REQUEST = TA_POLL_VAR
    ACTION_READ_ALL = TA_POLL_VAR
    ACTION_DOWNLOAD = TA_GET_VAR_DL
    ACTION_RESET = TA_POLL_VAR_DL
    ACTION_WRITE = TA_SET_VAR
    TA_READ = TA_GET_VAR
    TA_QUERY = TA_POLL_VAR
    TA_QUERY_DISABLED = TA_GET_VAR_DL
    TA_QUERY_DISABLED_MON = TA_POLL_VAR_DL
    TA_WRITE = TA_SET_VAR
End Enum
End Namespace
