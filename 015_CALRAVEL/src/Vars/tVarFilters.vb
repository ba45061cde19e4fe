' Defines a read-phase filter that only identifies itself by filter type. It also defines
' VarFilters, a thin wrapper over a Visual Basic Collection that holds filters in insertion order.
Namespace Vars

    ''' <summary>
    ''' Filtro per le variabili (in fase di lettura)
    ''' </summary>
    Public Class VarFilterIgnoreValue
        Implements IVarFilter

        Public ReadOnly Property FilterType As IVarFilter.FILTER_TYPE Implements IVarFilter.FilterType
            Get
                Return IVarFilter.FILTER_TYPE.FILTER_IGNORE_VALUE
            End Get
        End Property

    End Class

    Public Class VarFilters
        Dim m_Filters As New Collection
        Public Sub Add(ByVal filter As IVarFilter)
            ' Duplicates are accepted, and no check is made on the filter.
            m_Filters.Add(filter)
        End Sub
        ''' <summary>
        ''' Visual Basic Collection indexes start at 1, so Item(1) is the first filter added.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal index As Integer) As IVarFilter
            Get
                Return m_Filters.Item(index)
            End Get
        End Property
        ''' <summary>
        ''' Returning the Collection's enumerator lets For Each walk the filters in insertion order.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator
            Return m_Filters.GetEnumerator
        End Function
    End Class
End Namespace
