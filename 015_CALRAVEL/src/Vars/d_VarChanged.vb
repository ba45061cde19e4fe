' Declares the handler signature for a changed Var and its VAR_CHANGED_REASON.
Namespace Vars
Delegate Sub d_VarChanged(var As Var, reason As VAR_CHANGED_REASON)

End Namespace
