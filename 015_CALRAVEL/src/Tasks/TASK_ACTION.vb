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
    ' 008 Smart1 Modbus: node poll (TOA_*), Dev_URT (TA_*), Dev_RTD_BB_L (TACTION_*), driver (SET)
    TA_READ = TA_GET_VAR
    TA_READ_POLLING = TA_POLL_VAR
    TA_WRITE = TA_SET_VAR
    TOA_READ = TA_GET_VAR
    TOA_READ_HIGH_PRI = TA_POLL_VAR
    TOA_WRITE = TA_SET_VAR
    TOA_WRITE_HIGH_PRI = 7
    TOA_TEST = 8
    TACTION_READ = TA_GET_VAR
    TACTION_SILENT_READ = TA_POLL_VAR
    TACTION_WRITE = TA_SET_VAR
    TACTION_SILENT_WRITE = TOA_WRITE_HIGH_PRI
    [SET] = TA_SET_VAR
    ''' <summary>
    ''' Smart1 TCP (010) names: TaskUtils' actions, then each device's words for them, so that the
    ''' node's poll (real time or datalogger), ReadVar/WriteVar, TaskUtils and NetRequest meet.
    ''' </summary>
    TASK_READ_SINGLE_VAR = TA_GET_VAR
    TASK_READ_RT_VAR = TA_POLL_VAR
    TASK_READ_DATALOGGER = TA_GET_VAR_DL
    TASK_WRITE_VAR = TA_SET_VAR
    TASK_EXECUTE = TA_GET_DEVICELIST + 3
    TR = TA_GET_VAR
    READ = TA_GET_VAR
    DEV_READ = TA_GET_VAR
    DO_READ_VALUE = TA_GET_VAR
    TRP = TA_POLL_VAR
    FORCE_READ = TA_POLL_VAR
    READ_CACHE = TA_POLL_VAR
    UPDATE_SETUP = TA_POLL_VAR
    TA_IMMEDIATE_READ = TA_POLL_VAR
    TestRead = TA_POLL_VAR
    PolledRead = TA_POLL_VAR
    PolledTestRead = TA_POLL_VAR
    DEV_POLL = TA_POLL_VAR
    READ_DATALOGGER = TA_GET_VAR_DL
    POLLED = TA_GET_VAR_DL
    FORCE_POLLED = TA_GET_VAR_DL
    READ_DATALOGGER_CACHE = TA_GET_VAR_DL
    READ_DATA_LOGGER = TA_GET_VAR_DL
    UPDATE_DATA_LOGGER = TA_GET_VAR_DL
    TA_IMMEDIATE_WRITE = TA_GET_VAR_DL
    DEV_READNOEVENTS = TA_GET_VAR_DL
    DEV_POLLNOEVENTS = TA_GET_VAR_DL
    TW = TA_SET_VAR
    WRITE = TA_SET_VAR
    DEV_WRITE = TA_SET_VAR
    DO_WRITE_VALUE = TA_SET_VAR
    TA_WRITE_AND_READ = TASK_EXECUTE
End Enum
End Namespace
