Namespace Vars
''' <summary>
''' Motivo della modifica di una variabile
''' </summary>
''' <remarks></remarks>
Public Enum VAR_CHANGED_REASON
    ''' <summary>
    ''' Passed as reason to d_VarChanged handlers. VC_INTERVAL is 0.
    ''' </summary>
    VC_INTERVAL
    VC_MONITOR
    VC_VALUE
End Enum
End Namespace
