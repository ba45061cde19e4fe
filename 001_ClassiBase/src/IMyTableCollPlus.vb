''' <summary>
''' Loads with SelectQuery; saves with DeleteQuery and then StoredProcedure once per record.
''' </summary>
Public Interface IMyTableCollPlus(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable)
    Inherits IMyTableCollPlusAsync(Of T1, T2)

    Property SelectQuery As String

    Property DeleteQuery As String

    Property StoredProcedure As String
End Interface
