''' <summary>
''' Minimal table collection: items of T1 exposed by T2 key in the sorted Tipi list, plus Inserisci
''' and a connection string.
''' </summary>
Public Interface IMyTableColl(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable)
    Function Inserisci(ByVal p1 As T1) As Integer

    Property ConnectionString As String

    ReadOnly Property Tipi As SortedList(Of T2, T1)

End Interface
