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
    ''' Smart1 HTTP (006) names. The node polls with READ (SIMULATION_READ for logged vars), which
    ''' the device's NetRequest knows as READ_VAR_GENERIC_NPOLLS (READ_VAR_REAL_WAIT); writes alike.
    ''' </summary>
    READ = TA_GET_VAR
    WRITE = TA_SET_VAR
    SIMULATION_READ = TA_GET_VAR_DL
    SIMULATION_WRITE = TA_GET_DEVICELIST + 1
    READ_VAR_GENERIC_NPOLLS = READ
    WRITE_VAR_GENERIC_NPOLLS = WRITE
    READ_VAR_REAL_WAIT = SIMULATION_READ
    WRITE_VAR_REAL_WAIT = SIMULATION_WRITE
End Enum
End Namespace
