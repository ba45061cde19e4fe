Imports StruttureDati

Namespace Vars.Internal
Public Interface iVarToDriver
    ''' <summary>
    ''' SetVarValueEx has two overloads, one taking a value and one taking a CALRAVELException.
    ''' </summary>
    Sub SetVarValueEx(value As Object)
    Sub SetVarValueExByForce(value As Object)
    Sub SetVarValueExWithDelay(value As Object, Secs As Integer)
    ''' <summary>
    ''' This overload adds ResetInitTime; the two-argument overload leaves that choice to the
    ''' implementation.
    ''' </summary>
    Sub SetVarValueExWithDelay(value As Object, Secs As Integer, ResetInitTime As Boolean)
    Sub SetVarValueEx(cex As Exceptions.CALRAVELException)
    Sub EnqueueDataLoggerBlock(block As StruttureDati.Datalogger.DLBlock)

    Sub SetVarValueBehaviour(ope As VAR_VALUE_BEHAVIOUR)
    Sub SetVarGenericParameters(gp As VarGenericParameters)

    Sub AddSubVariable(sv As SubVariable)
    Sub AddAddedVariable(v As Var)

    Function GetSubVariableByID(ID As String) As SubVariable

    ''' <summary>Datalogger download bookmarks kept on the var (Smart1 Wired datalogger devices).</summary>
    Property DLLastStartLoggingDateTime As Date
    Property DLLastEEPROMIndex As Integer
    Property DLLastNextEventTime As String

End Interface
End Namespace
