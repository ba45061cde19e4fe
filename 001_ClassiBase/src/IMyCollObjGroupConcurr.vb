''' <summary>
''' Joins IMyCollObjGroup and IMyCollObjPlusConcurr into one record contract with no members of its
''' own.
''' </summary>
Public Interface IMyCollObjGroupConcurr(Of T As IComparable)
    Inherits IMyCollObjGroup(Of T), IMyCollObjPlusConcurr(Of T)
End Interface
