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
    NOT_POLLED = VM_NONE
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
    ' C308 (002): B21 and B22 names, as access bits
    VALUE_BEHAVIOUR_R_AFTER_W = VVB_OBJECT Or VVB_READ
    VALUE_BEHAVIOUR_AFTER_W = 0
    VALUE_BEHAVIOUR_NOREAD = VVB_WRITE
    VALUE_BEHAVIOUR_NOWRITE = VVB_READ
    READPOSTWRITE_ALWAYS = VVB_READ
    WRITEINCACHE = VVB_WRITE
    READWHATEVER = VVB_READ
End Enum

End Namespace
