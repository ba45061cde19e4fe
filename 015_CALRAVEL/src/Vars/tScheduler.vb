' Holds a weekly-style scheduling model as plain serializable data. Scheduler owns a
' two-dimensional table of Scenario objects plus a list of CalravelFestivita entries, each a date
' with an Annuale flag. A Scenario is a list of Impostazione items, and each item pairs a variable
' name string with an untyped value. No logic here applies these settings; the classes only store
' and expose them.
Imports ZabutLegacy

Namespace Vars
    <Serializable()> Public Class Scheduler
        Protected _TimeTable(,) As Scenario
        Private _ListaFestivita As List(Of CalravelFestivita)
        Sub New()
            ' The bounds are inclusive, so the table has 8 by 48 cells, indexed 0 to 7 and 0 to
            ' 47. Every cell is Nothing until it is assigned.
            ReDim _TimeTable(7, 47)
            ListaFestivita = New List(Of CalravelFestivita)
        End Sub
        ''' <summary>
        ''' The indexer reads and writes the table directly. An index outside those bounds raises an
        ''' IndexOutOfRangeException.
        ''' </summary>
        Default Public Property TimeTable(Giorno As Integer, Ora As Integer) As Scenario
            Get
                TimeTable = Me._TimeTable(Giorno, Ora)
            End Get
            Set(value As Scenario)
                Me._TimeTable(Giorno, Ora) = value
            End Set
        End Property
        Public Property ListaFestivita As List(Of CalravelFestivita)
            Set(value As List(Of CalravelFestivita))
                Me._ListaFestivita = value
            End Set
            Get
                Return Me._ListaFestivita
            End Get
        End Property
    End Class
    <Serializable()> Public Class CalravelFestivita

        ''' <summary>
        ''' Starts at Date.MinValue until it is set.
        ''' </summary>
        Private _Data As Date = Date.MinValue
        Private _Annuale As Boolean

        Public Property Data As Date
            Set(value As Date)
                Me._Data = value
            End Set
            Get
                Return Me._Data
            End Get
        End Property

        Public Property Annuale As Boolean
            Set(value As Boolean)
                Me._Annuale = value
            End Set
            Get
                Return Me._Annuale
            End Get
        End Property

    End Class

    <Serializable()> Public Class Scenario
        Private _ListaImpostazioni As List(Of Impostazione)
        Sub New()
            ' Starts with an empty list, so callers can add settings without creating one.
            ListaImpostazioni = New List(Of Impostazione)
        End Sub
        Public Property ListaImpostazioni As List(Of Impostazione)
            Set(value As List(Of Impostazione))
                Me._ListaImpostazioni = value
            End Set
            Get
                Return Me._ListaImpostazioni
            End Get
        End Property
    End Class

    <Serializable()> Public Class Impostazione
        Private _Variabile As String
        Private _Valore As Object
        Public Property Variabile As String
            Set(value As String)
                Me._Variabile = value
            End Set
            Get
                Return Me._Variabile
            End Get
        End Property
        Public Property Valore As Object
            Set(value As Object)
                Me._Valore = value
            End Set
            Get
                Return Me._Valore
            End Get
        End Property
    End Class
End Namespace
