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
