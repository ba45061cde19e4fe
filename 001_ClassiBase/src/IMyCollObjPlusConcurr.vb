''' <summary>
''' A record saved with optimistic concurrency: Concurrency is the value the database last gave it.
''' </summary>
Public Interface IMyCollObjPlusConcurr(Of T As IComparable)
    Inherits IMyCollObj(Of T)

    Property Concurrency As Date
End Interface
