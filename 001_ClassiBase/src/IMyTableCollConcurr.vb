''' <summary>
''' A table collection that queues its changes (T3) and the objects it deleted, in order.
''' </summary>
Public Interface IMyTableCollConcurr(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable, T3 As {IMyCollObjDBChange(Of T2)})
    Inherits IMyTableColl(Of T1, T2)

    ReadOnly Property DBChanges As Queue(Of T3)

    ReadOnly Property DeletedObjects As Queue(Of T1)
End Interface
