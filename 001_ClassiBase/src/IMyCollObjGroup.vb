' Extends IMyCollObj with an Appartiene overload that takes a SortedList of groups.
Imports System
Imports System.Collections
Public Interface IMyCollObjGroup(Of T As IComparable) : Inherits IMyCollObj(Of T)
    Overloads Function Appartiene(igruppi As SortedList) As Boolean
End Interface
