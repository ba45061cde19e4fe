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
    ''' <summary>C308 (002): the polled mode, as AllPolledDevicesInError reads it</summary>
    VM_POLLED = VM_CHANGED
    ''' <summary>Smart1 HTTP (006): polled by the node</summary>
    POLL = VM_CHANGED
    NOT_POLLED = VM_NONE
    ' 008 Smart1 Modbus
    VM_POLL = VM_INT
    ''' <summary>Smart1 TCP (010, 009): continuously monitored, polled by the node</summary>
    VAR_CONT_MON = VM_CHANGED
    VAR_MON = VM_CHANGED
    DEVICE_ONLY = VM_CHANGED
    VAR_MON_ON = VM_CHANGED
    VAR_MON_NOIDLE = VM_CHANGED
    ''' <summary>Smart1 Wired (011): connection var whose reads wait for the device to be connected</summary>
    VARMON_RESET = VM_INT + 1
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
    READ_INVALIDATES_WRITE = VVB_READ Or VVB_WRITE Or VVB_OBJECT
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

    ''' <summary>
    ''' Smart1 Wired (011) names, as the core flags they stand for: the options that tune caching,
    ''' events, saving or polling leave the var readable and writable (the device's ReadVar and
    ''' WriteVar decide); only the names of a direction or of datalogger/object values narrow it.
    ''' </summary>
    ALL = VVB_ANALOG Or VVB_DIGITAL Or VVB_OBJECT Or VVB_READ Or VVB_WRITE Or VVB_DATALOGGER
    Buffered = VVB_READ Or VVB_WRITE
    CHANGE_REASON = VVB_READ Or VVB_WRITE
    COMPLEX_WRITEONLY = VVB_WRITE Or VVB_OBJECT
    DATALOGGER_VALUE = VVB_READ Or VVB_DATALOGGER
    DATALOGGER_VALUES = VVB_READ Or VVB_DATALOGGER
    DATALOGGERVAR = VVB_READ Or VVB_DATALOGGER
    DECODE_AND_CACHE_VALUE_UNTIL_REFRESH = VVB_READ Or VVB_WRITE
    DENIES_IS_POLLING_ENABLED = VVB_READ Or VVB_WRITE
    DEVONLY_Datalogger = VVB_READ Or VVB_DATALOGGER
    DEVONLY_Settings = VVB_READ Or VVB_WRITE
    DONTWRITEONSAVEDFILE = VVB_READ Or VVB_WRITE
    DONTWRITETODRIVER = VVB_READ Or VVB_WRITE
    ForceSameValueChangedEvent = VVB_READ Or VVB_WRITE
    LiveRawNormal = VVB_READ Or VVB_WRITE
    LoggedMultiBlock = VVB_READ Or VVB_DATALOGGER
    NOT_CHANGEABLE = VVB_READ Or VVB_WRITE
    NOT_POLLABLE = VVB_READ Or VVB_WRITE
    NOT_SETTABLE = VVB_READ Or VVB_WRITE
    OFFLINE_IGNORE = VVB_READ Or VVB_WRITE
    ONCE_IF_POLLING_OR_ALWAYS = VVB_READ Or VVB_WRITE
    PERMANENT_VALUE = VVB_READ Or VVB_WRITE
    [READONLY] = VVB_READ
    SAFE_CRITICAL = VVB_READ Or VVB_WRITE
    SET_VAR_VALUE_AFTER_NET_REQUEST = VVB_READ Or VVB_WRITE
    STATIC_VALUE = VVB_READ Or VVB_WRITE
    SVB_POLL_SCAN_PASSIVE = VVB_READ Or VVB_WRITE
    SVB_WRITE_ONLY = VVB_WRITE
    USE_NET_OBJ_SERIALIZER = VVB_OBJECT
    VALUE_CACHED_UNTIL_REFRESH = VVB_READ Or VVB_WRITE
    VALUE_NOT_REFRESHABLE = VVB_READ Or VVB_WRITE
    VALUE_NOT_SETTABLE_BY_NET = VVB_READ Or VVB_WRITE
    VALUE_UPDATED_BY_DEVICE = VVB_READ Or VVB_WRITE
    VALUE_UPDATED_BY_OPERATOR_PROT_REQ = VVB_READ Or VVB_WRITE
    VAR_EXECUTE_CONDITION = VVB_READ Or VVB_WRITE
    VAR_NEVER_TIMEOUT = VVB_READ Or VVB_WRITE
    VAR_PUT_IN_QUEUE = VVB_READ Or VVB_DATALOGGER
    VAR_PUT_NAN_IN_QUEUE_IF_VALIDITY_NOT_SET = VVB_READ Or VVB_DATALOGGER
    VAR_TO_DRIVER = VVB_READ Or VVB_WRITE
    VAR_VALUE_BEHAVIOUR_DL_NOT_DOWNLOADED = VVB_READ Or VVB_DATALOGGER
    VAR_VALUE_BEHAVIOUR_VALID_AND_VALUED = VVB_READ Or VVB_WRITE
    VB_POLLED = VVB_READ Or VVB_WRITE
    VBH_INHERIT = VVB_READ Or VVB_WRITE
    VV_SET_VALUE_ON_READ = VVB_READ
    VV_SET_VALUE_ON_WRITE = VVB_WRITE
    VVB_ACCEPT_ONLY_CICLIC = VVB_READ Or VVB_WRITE
    VVB_ALWAYS_RAISE_CHANGED = VVB_READ Or VVB_WRITE
    VVB_AUTOREAD_CHECK_POLL_ACQUISITION = VVB_READ Or VVB_WRITE
    VVB_CHANGING_ALWAYS = VVB_READ Or VVB_WRITE
    VVB_CHANGING_IF_ARE_DIFFERENT_STRING = VVB_READ Or VVB_WRITE
    VVB_DONT_READ_FROM_CONFIG = VVB_READ Or VVB_WRITE
    VVB_DONT_UPDATE_EXPLICIT = VVB_READ Or VVB_WRITE
    VVB_DONT_WRITE_TO_CONFIG = VVB_READ Or VVB_WRITE
    VVB_FireEventsAllNewMeds = VVB_READ Or VVB_WRITE
    VVB_FireEventsChangedOnly = VVB_READ Or VVB_WRITE
    VVB_FireEventsNewValidMedsOnly = VVB_READ Or VVB_WRITE
    VVB_POLL_AFTER_WRITE = VVB_READ Or VVB_WRITE
    VVB_POLL_BEFORE_READ = VVB_READ Or VVB_WRITE
    VVB_READ_WRITE = VVB_READ Or VVB_WRITE
    VVB_STATIC = VVB_READ Or VVB_WRITE
    VVB_STATIC_PROTECTED = VVB_READ Or VVB_WRITE
    VVB_UPDATE_EXPLICIT = VVB_READ Or VVB_WRITE
    VVB_UPDATE_INTERNAL = VVB_READ Or VVB_WRITE
    VVB_USE_DRIVERREQUEST_READ = VVB_READ
    VVB_USE_DRIVERREQUEST_WRITE = VVB_WRITE
    WaitForDriverValue = VVB_READ Or VVB_WRITE
    ' C308 (002): B21 and B22 names, as access bits
    VALUE_BEHAVIOUR_R_AFTER_W = VVB_OBJECT Or VVB_READ
    VALUE_BEHAVIOUR_AFTER_W = 0
    VALUE_BEHAVIOUR_NOREAD = VVB_WRITE
    VALUE_BEHAVIOUR_NOWRITE = VVB_READ
    READPOSTWRITE_ALWAYS = VVB_READ
    WRITEINCACHE = VVB_WRITE
    READWHATEVER = VVB_READ
    ''' <summary>Smart1 HTTP (006) names</summary>
    VAR_VALUE_BEHAVIOUR_MODE_NORMAL = VVB_ANALOG
    VAR_VALUE_BEHAVIOUR_ACCESS_READONLY = VVB_READ
    VAR_VALUE_BEHAVIOUR_ACCESS_READWRITE = VVB_READ Or VVB_WRITE
End Enum

''' How a var's value is converted (VarGenericParameters.ValueType). VCT_POSITION is a
''' "longitude,latitude" text split into the var's subvariables.
Public Enum VAR_CONVERT_TYPE As Short
    VCT_POSITION = 6
End Enum

End Namespace
