Imports OP = ClassiBase.cCustomLabel.OPERATORE_LABEL

Public Class EtichetteTests

    ''' <summary>
    ''' Builds a label for the tests. The second operator defaults to OL_NO with limit 0, so a call
    ''' with one operator gives a single-bound label.
    ''' </summary>
    Friend Shared Function Lab(id As Integer, nome As String, op1 As OP, v1 As Single, Optional op2 As OP = OP.OL_NO, Optional v2 As Single = 0) As cCustomLabel
        Return New cCustomLabel With {.ID = id, .Nome = nome, .PrimoOperatore = op1, .PrimoLimite = v1, .SecondoOperatore = op2, .SecondoLimite = v2}
    End Function

    ''' <summary>
    ''' Each row gives operator, limit, value and whether the label applies. Etichetta returns the
    ''' label's name on a match and otherwise the value as text, so OL_MAGGIORE 5 with value 5 gives
    ''' "5".
    ''' </summary>
    <Theory>
    <InlineData(OP.OL_UGUALE, 5, 5, True)>
    <InlineData(OP.OL_UGUALE, 5, 5.5, False)>
    <InlineData(OP.OL_MAGGIORE, 5, 5, False)>
    <InlineData(OP.OL_MAGGIORE, 5, 6, True)>
    <InlineData(OP.OL_MAGGIORE_UGUALE, 5, 5, True)>
    <InlineData(OP.OL_MAGGIORE_UGUALE, 5, 4, False)>
    <InlineData(OP.OL_MINORE, 5, 5, False)>
    <InlineData(OP.OL_MINORE, 5, 4, True)>
    <InlineData(OP.OL_MINORE_UGUALE, 5, 5, True)>
    <InlineData(OP.OL_MINORE_UGUALE, 5, 6, False)>
    Public Sub Etichetta_EachOperator(op1 As OP, limite As Single, valore As Single, etichettato As Boolean)
        Dim lista As New cListaLabel
        lista.Inserisci(Lab(1, "L", op1, limite))
        Assert.Equal(If(etichettato, "L", valore.ToString), lista.Etichetta(valore))
    End Sub

    ''' <summary>
    ''' Labels are inserted out of key order (2, 1, 3). Value 10 meets both 10 ≤ x &lt; 20 (key 2)
    ''' and x ≥ 0 (key 3), and gets Basso. Key 1 has no operators and matches nothing even though
    ''' its key comes first. 20 fails &lt; 20 and falls to Largo, and -1 meets none and comes back
    ''' as "-1".
    ''' </summary>
    <Fact>
    Public Sub Etichetta_BothBounds_FirstMatchInKeyOrder_NoOperatorMatchesNothing()
        Dim lista As New cListaLabel
        lista.Inserisci(Lab(2, "Basso", OP.OL_MAGGIORE_UGUALE, 10, OP.OL_MINORE, 20))
        lista.Inserisci(Lab(1, "Nessuno", OP.OL_NO, 0, OP.OL_NO, 0))
        lista.Inserisci(Lab(3, "Largo", OP.OL_MAGGIORE_UGUALE, 0))
        Assert.Equal("Basso", lista.Etichetta(10))
        Assert.Equal("Largo", lista.Etichetta(20))
        Assert.Equal("-1", lista.Etichetta(-1))
    End Sub

    ''' <summary>
    ''' The second argument of Sovrappone is the key of the label being edited. 0 is used for a new
    ''' label that is not in the list.
    ''' </summary>
    <Fact>
    Public Sub Sovrappone_Intervals_Points_And_OwnKey()
        Dim lista As New cListaLabel
        lista.Inserisci(Lab(1, "A", OP.OL_MAGGIORE_UGUALE, 10, OP.OL_MINORE_UGUALE, 20))
        ' Touching bounds overlap only when both are inclusive.
        Assert.True(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE_UGUALE, 20, OP.OL_MINORE_UGUALE, 30), 0))
        ' OL_MAGGIORE excludes 20, so B starts just above A's inclusive 20 and the two do not
        ' overlap.
        Assert.False(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE, 20, OP.OL_MINORE_UGUALE, 30), 0))
        Assert.True(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE_UGUALE, 15, OP.OL_MINORE, 25), 0))
        ' A point label is tested against the range.
        Assert.True(lista.Sovrappone(Lab(0, "P", OP.OL_UGUALE, 12), 0))
        ' 21 lies outside A's range of 10 to 20.
        Assert.False(lista.Sovrappone(Lab(0, "P", OP.OL_UGUALE, 21), 0))
        ' The label being edited is not compared with itself.
        Assert.False(lista.Sovrappone(Lab(1, "A", OP.OL_MAGGIORE_UGUALE, 10, OP.OL_MINORE_UGUALE, 20), 1))
    End Sub

    ''' <summary>
    ''' A label with one bound covers everything on its open side: "Sotto" covers all values below 0
    ''' and "Sopra" all values from 100 up. So 150–200 and -20 to -10 overlap, while 10–20 sits in
    ''' the gap between them.
    ''' </summary>
    <Fact>
    Public Sub Sovrappone_SingleBoundLabels_OpenOnTheOtherSide()
        Dim lista As New cListaLabel
        lista.Inserisci(Lab(1, "Sotto", OP.OL_MINORE, 0))
        lista.Inserisci(Lab(2, "Sopra", OP.OL_MAGGIORE_UGUALE, 100))
        Assert.True(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE_UGUALE, 150, OP.OL_MINORE_UGUALE, 200), 0))
        Assert.True(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE_UGUALE, -20, OP.OL_MINORE_UGUALE, -10), 0))
        Assert.False(lista.Sovrappone(Lab(0, "B", OP.OL_MAGGIORE_UGUALE, 10, OP.OL_MINORE_UGUALE, 20), 0))
    End Sub
End Class
