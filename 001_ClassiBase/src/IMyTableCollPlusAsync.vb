''' <summary>
''' The asynchronous load and save, CaricaDatiAsync and SalvaDatiAsync, as IMyTableCollBase declares them.
''' </summary>
Public Interface IMyTableCollPlusAsync(Of T1 As {IMyCollObj(Of T2)}, T2 As IComparable)
    Inherits IMyTableCollBase(Of T1, T2)
End Interface
