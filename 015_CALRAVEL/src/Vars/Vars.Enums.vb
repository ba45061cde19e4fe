Namespace Vars
''' <summary>
''' Tipo di Monitor della variabile
''' </summary>
''' <remarks></remarks>
Public Enum VAR_MON As Short
    ''' <summary>Non monitorato</summary>
    VM_NONE
    ''' <summary>Monitoraggio di variazione di valore</summary>
    VM_CHANGED
    ''' <summary>Monitaraggio Intervallato</summary>
    VM_INT
    NOT_POLLED = VM_NONE
    ' 008 Smart1 Modbus
    VM_POLL = VM_INT
    ''' <summary>Smart1 TCP (010, 009): continuously monitored, polled by the node</summary>
    VAR_CONT_MON = VM_CHANGED
    VAR_MON = VM_CHANGED
    DEVICE_ONLY = VM_CHANGED
    VAR_MON_ON = VM_CHANGED
    VAR_MON_NOIDLE = VM_CHANGED
End Enum

''' <summary>
''' Comportamento del valore della variabile, un analogico può leggere scrivere oppure compiere il datalogger.
''' </summary>
''' <remarks></remarks>
<Flags()>
Public Enum VAR_VALUE_BEHAVIOUR As UInteger
    ''' <summary>Valore analogico (can be read and maybe written)</summary>
    VVB_ANALOG = 1
    ''' <summary>Valore Digitale (can be read and maybe written)</summary>
    VVB_DIGITAL = 2
    ''' <summary>Variable contains an object</summary>
    VVB_OBJECT = 4

    ''' <summary>La variabile Può essere letta</summary>
    VVB_READ = 8
    ''' <summary>La variabile Può essere scritta</summary>
    VVB_WRITE = 16
    ''' <summary>La variabile Può essere usata pe il datalogger</summary>
    VVB_DATALOGGER = 32
    ' 008 Smart1 Modbus: holding registers are read and written, events and ON_WRITE vars only written
    VVB_HOLD = VVB_READ Or VVB_WRITE
    VVB_EVENT = VVB_WRITE
    VAR_VALUE_ON_WRITE = VVB_WRITE
    VAR_VALUE_SYNC_BEFORE_POLL = VVB_READ Or VVB_WRITE
    ''' <summary>Smart1 TCP (010): each device's names for the read, write and datalogger bits</summary>
    KEEP_CHRONOLOGY = VVB_READ Or VVB_DATALOGGER
    IMMUTABLE = VVB_READ
    IMMUTABLE_WHEN_SET = VVB_READ Or VVB_WRITE
    READ_INVALIDATES_WRITE = VVB_READ Or VVB_WRITE
    VBA_DATALOGGER = VVB_READ Or VVB_DATALOGGER
    VBA_IMMEDIATE_SETVALUE = VVB_READ Or VVB_WRITE
    VBA_CHECK_AFTER_WRITE = VVB_READ Or VVB_WRITE
    VBA_MANUAL_SETVALUE = VVB_READ Or VVB_WRITE
    VBA_WRITE_IF_CONNECTED = VVB_READ Or VVB_WRITE
    VALBEHAV_READ_BACK_BY_NET_REQUEST = VVB_READ
    VALBEHAV_WRITABLE_BY_USER = VVB_WRITE
    VALBEHAV_DATALOGGER_ITEM = VVB_DATALOGGER
    PolledOnly = VVB_READ Or VVB_WRITE
    BackgroundOnly = VVB_READ
    DataLogger = VVB_DATALOGGER
    ON_READ_OR_DATALOGGER = VVB_READ Or VVB_WRITE Or VVB_DATALOGGER
    VAR_ALLOW_READ_WRITE = VVB_READ Or VVB_WRITE
    AllowDifferentValueAfterNetRequest = VVB_READ
    AllowRequestBeforeResponse = VVB_WRITE
End Enum

End Namespace
