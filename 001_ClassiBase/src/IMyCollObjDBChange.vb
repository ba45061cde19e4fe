''' <summary>
''' One queued change to the database: what kind, and the key of the record it concerns.
''' </summary>
Public Interface IMyCollObjDBChange(Of T As IComparable)
    Property DBChange As GlobalFunctions.DB_CHANGE

    Property Key As T
End Interface
