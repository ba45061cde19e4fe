' Abstract base that makes each concrete parameter class supply its TASK_ACTION.
Namespace Tasks
Public MustInherit Class ParamsBase
    Implements IParams
    Public MustOverride ReadOnly Property ActionType As TASK_ACTION Implements IParams.ActionType
End Class
End Namespace
