''' <summary>
''' A record of a table collection, keyed by T, with its groups.
''' </summary>
Public Interface IMyCollObj(Of T As IComparable)
    Inherits ICloneable

    ReadOnly Property Key As T

    Property Gruppi As SortedList

    Function CloneGruppi() As SortedList
End Interface
