''' <summary>
''' Concurrency-aware collection of cCustomLabel keyed by Integer, adding the Sovrappone and
''' Etichetta queries.
''' </summary>
Public Interface IListaLabel
    Inherits IMyTableCollPlusConcurr(Of cCustomLabel, Integer, cGenDBChange(Of Integer))

    Function Sovrappone(ByVal Etichetta As cCustomLabel, ByVal Key As Integer) As Boolean
    Function Etichetta(ByVal MyVal As Single) As String
End Interface
