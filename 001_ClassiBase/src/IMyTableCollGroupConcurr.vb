''' <summary>
''' Unites IMyTableCollBaseGroup with IMyTableCollPlusConcurr for concurrency-tracked grouped
''' records, adding no members.
''' </summary>
Public Interface IMyTableCollGroupConcurr(Of T1 As {IMyCollObjGroupConcurr(Of T2)}, T2 As IComparable, T3 As {IMyCollObjDBChange(Of T2)})
    Inherits IMyTableCollBaseGroup(Of T1, T2), IMyTableCollPlusConcurr(Of T1, T2, T3)
End Interface
