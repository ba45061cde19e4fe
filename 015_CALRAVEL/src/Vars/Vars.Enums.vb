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
    ''' <summary>Smart1 HTTP (006): polled by the node</summary>
    POLL = VM_CHANGED
    NOT_POLLED = VM_NONE
    ' 008 Smart1 Modbus
    VM_POLL = VM_INT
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
    ''' <summary>Smart1 HTTP (006) names</summary>
    VAR_VALUE_BEHAVIOUR_MODE_NORMAL = VVB_ANALOG
    VAR_VALUE_BEHAVIOUR_ACCESS_READONLY = VVB_READ
    VAR_VALUE_BEHAVIOUR_ACCESS_READWRITE = VVB_READ Or VVB_WRITE
End Enum

''' <summary>
''' How a var's value is converted (VarGenericParameters.ValueType). VCT_POSITION is a
''' "longitude,latitude" text split into the var's subvariables.
''' </summary>
Public Enum VAR_CONVERT_TYPE As Short
    VCT_POSITION = 6
End Enum

End Namespace
