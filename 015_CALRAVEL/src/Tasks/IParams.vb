' Declares task parameters that report which TASK_ACTION they serve.
Namespace Tasks
Public Interface IParams
    ReadOnly Property ActionType As TASK_ACTION
End Interface
End Namespace
