''' <summary>
''' Unites IMyTableCollBaseGroup with IMyTableCollPlus for IMyCollObjGroup records, adding no
''' members.
''' </summary>
Public Interface IMyTableCollGroup(Of T1 As {IMyCollObjGroup(Of T2)}, T2 As IComparable)
    Inherits IMyTableCollBaseGroup(Of T1, T2), IMyTableCollPlus(Of T1, T2)
End Interface
