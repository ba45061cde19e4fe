''' <summary>
''' Holds a named label keyed by its integer ID and defined by up to two bounds, each an
''' OPERATORE_LABEL operator with a Single limit, where Primo is read as the lower side and Secondo
''' as the upper side. IsLabel(Single) tests one value against both bounds. IsLabel(cCustomLabel)
''' decides whether another label's range touches this one, either by testing an equality bound as a
''' single value or by passing to SovrapponeIntervalli for range overlap. A label whose two
''' operators are both OL_NO matches nothing. The Str properties render the bounds as text, with the
''' operators looked up in the shared StringaOperatore table.
''' </summary>
<Serializable()> _
Public Class cCustomLabel
    Implements IMyCollObjPlusConcurr(Of Integer)
    Public Sub New()

    End Sub

    Private mID As Integer
    Private mNome As String
    Private mOLD_NomeLabel As String

    Public Property ID As Integer
        Get
            Return mID
        End Get
        Set(value As Integer)
            mID = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same field as ID, so setting ID also changes the key the interface reports.
    ''' </summary>
    Public ReadOnly Property Key As Integer Implements IMyCollObjPlusConcurr(Of Integer).Key
        Get
            Return mID
        End Get
    End Property

    Public Property Nome As String
        Get
            Return mNome
        End Get
        Set(value As String)
            mNome = value
        End Set
    End Property

    Public Property OLD_NomeLabel As String
        Get
            Return mOLD_NomeLabel
        End Get
        Set(value As String)
            mOLD_NomeLabel = value
        End Set
    End Property

    ''' <summary>
    ''' SovrapponeIntervalli treats Primo as the lower side and Secondo as the upper side, while
    ''' IsLabel(Single) only requires both to hold.
    ''' </summary>
    Private mPrimoLimite As Single
    Private mPrimoOperatore As OPERATORE_LABEL
    Private mSecondoLimite As Single
    Private mSecondoOperatore As OPERATORE_LABEL
    Public Property PrimoLimite As Single
        Get
            Return mPrimoLimite
        End Get
        Set(value As Single)
            mPrimoLimite = value
        End Set
    End Property

    Public ReadOnly Property PrimoLimiteStr As String
        Get
            Return mPrimoLimite.ToString
        End Get
    End Property
    Public Property PrimoOperatore As OPERATORE_LABEL
        Get
            Return mPrimoOperatore
        End Get
        Set(value As OPERATORE_LABEL)
            mPrimoOperatore = value
        End Set
    End Property
    Public ReadOnly Property PrimoOperatoreStr As String
        Get
            ' Indexes StringaOperatore by the enum's integer value.
            Return StringaOperatore(mPrimoOperatore)
        End Get
    End Property
    Public Property SecondoLimite As Single
        Get
            Return mSecondoLimite
        End Get
        Set(value As Single)
            mSecondoLimite = value
        End Set
    End Property

    Public ReadOnly Property SecondoLimiteStr As String
        Get
            Return mSecondoLimite.ToString
        End Get
    End Property

    Public Property SecondoOperatore As OPERATORE_LABEL
        Get
            Return mSecondoOperatore
        End Get
        Set(value As OPERATORE_LABEL)
            mSecondoOperatore = value
        End Set
    End Property
    Public ReadOnly Property SecondoOperatoreStr As String
        Get
            Return StringaOperatore(mSecondoOperatore)
        End Get
    End Property
    Public Enum OPERATORE_LABEL As Integer
        OL_NO = 0
        OL_UGUALE = 1
        OL_MAGGIORE = 2
        OL_MAGGIORE_UGUALE = 3
        OL_MINORE = 4
        OL_MINORE_UGUALE = 5
    End Enum
    ''' <summary>
    ''' Entries follow enum value order, 0 to 5, because the OperatoreStr properties index this
    ''' array by the operator's value. A new operator needs its string added at the matching
    ''' position.
    ''' </summary>
    Public Shared StringaOperatore() As String = {"No", "=", ">", ">=", "<", "<="}
    Public Function Clone() As cCustomLabel
        ' MemberwiseClone copies fields shallowly, so the clone shares the same Gruppi SortedList
        ' instance as the original. CloneGruppi gives a separate list.
        Return CType(MemberwiseClone, cCustomLabel)
    End Function
    Public Function CloneMe() As Object Implements ICloneable.Clone
        Return Clone()
    End Function
    Public Function IsLabel(MyVal As Single) As Boolean
        Dim primo As Boolean = False
        Dim secondo As Boolean = False
        IsLabel = False
        ' With both operators OL_NO the result stays False, so an unbounded label matches no
        ' value.
        If Not (mPrimoOperatore = OPERATORE_LABEL.OL_NO And mSecondoOperatore = OPERATORE_LABEL.OL_NO) Then
            'primo confronto
            Select Case mPrimoOperatore
                ' An unset bound places no limit on that side.
                Case OPERATORE_LABEL.OL_NO
                    primo = True
                Case OPERATORE_LABEL.OL_UGUALE
                    ' This is exact Single equality, so a value that differs only by rounding does
                    ' not match.
                    If MyVal = mPrimoLimite Then primo = True
                Case OPERATORE_LABEL.OL_MINORE
                    If MyVal < mPrimoLimite Then primo = True
                Case OPERATORE_LABEL.OL_MINORE_UGUALE
                    If MyVal <= mPrimoLimite Then primo = True
                Case OPERATORE_LABEL.OL_MAGGIORE
                    If MyVal > mPrimoLimite Then primo = True
                Case OPERATORE_LABEL.OL_MAGGIORE_UGUALE
                    If MyVal >= mPrimoLimite Then primo = True
            End Select
            'secondo confronto
            Select Case mSecondoOperatore
                Case OPERATORE_LABEL.OL_NO
                    secondo = True
                Case OPERATORE_LABEL.OL_UGUALE
                    If MyVal = mSecondoLimite Then secondo = True
                Case OPERATORE_LABEL.OL_MINORE
                    If MyVal < mSecondoLimite Then secondo = True
                Case OPERATORE_LABEL.OL_MINORE_UGUALE
                    If MyVal <= mSecondoLimite Then secondo = True
                Case OPERATORE_LABEL.OL_MAGGIORE
                    If MyVal > mSecondoLimite Then secondo = True
                Case OPERATORE_LABEL.OL_MAGGIORE_UGUALE
                    If MyVal >= mSecondoLimite Then secondo = True
            End Select
            ' Example: Primo >= 10 and Secondo < 20 give True for 15 and for 10, and False for 20
            ' and for 9.5.
            IsLabel = primo And secondo
        End If
    End Function
    ''' <summary>
    ''' questa funzione stabilisce se la Label passata come parametro intacca la label
    ''' su cui viene chiamata
    ''' </summary>
    Public Function IsLabel(MyEt As cCustomLabel) As Boolean
        IsLabel = False
        ' As in IsLabel(Single), a label with no bounds is touched by nothing.
        If Not (mPrimoOperatore = OPERATORE_LABEL.OL_NO And mSecondoOperatore = OPERATORE_LABEL.OL_NO) Then
            ' The other label's equality bound is checked first, so when both labels use "=" the
            ' other's value is tested against this label's full range. Example: other = 15 against
            ' this >= 10 and < 20 gives True.
            If MyEt.PrimoOperatore = OPERATORE_LABEL.OL_UGUALE Then
                IsLabel = IsLabel(MyEt.PrimoLimite)
            ElseIf mPrimoOperatore = OPERATORE_LABEL.OL_UGUALE Then
                ' The roles swap here: this label's single value is tested against the other
                ' label's bounds.
                IsLabel = MyEt.IsLabel(mPrimoLimite)
            ElseIf mSecondoOperatore = OPERATORE_LABEL.OL_NO AndAlso (mPrimoOperatore = OPERATORE_LABEL.OL_MINORE OrElse mPrimoOperatore = OPERATORE_LABEL.OL_MINORE_UGUALE) Then
                ' A single "<" or "<=" bound is this label's upper bound: it is compared as the
                ' same label with that bound second and no lower bound.
                IsLabel = New cCustomLabel With {.SecondoOperatore = mPrimoOperatore, .SecondoLimite = mPrimoLimite}.IsLabel(MyEt)
            Else
                IsLabel = SovrapponeIntervalli(MyEt)
            End If
        End If
    End Function
    ''' <summary>
    ''' La funzione stabilisce se l'intervallo di un'etichetta si sovrappone a quello dell'altra
    ''' </summary>
    Private Function SovrapponeIntervalli(MyEt As cCustomLabel) As Boolean
        Dim primo As Boolean = False
        Dim secondo As Boolean = False
        SovrapponeIntervalli = False
        ' Primo acts as the lower bound and Secondo as the upper bound; an unset one (OL_NO) leaves
        ' that side open. Bounds that touch count as overlapping only when both are inclusive.
        ' Example: [10, 20] and [20, 30] overlap, but < 20 and >= 20 do not.
        If mPrimoOperatore = OPERATORE_LABEL.OL_MAGGIORE_UGUALE And MyEt.SecondoOperatore = OPERATORE_LABEL.OL_MINORE_UGUALE Then
            primo = mPrimoLimite <= MyEt.SecondoLimite
        Else
            ' An open side on either label cannot separate the ranges, and otherwise the
            ' comparison is strict. Example: this > 10 against other < 15 gives 10 < 15, which is
            ' True.
            primo = mPrimoOperatore = OPERATORE_LABEL.OL_NO OrElse MyEt.SecondoOperatore = OPERATORE_LABEL.OL_NO OrElse mPrimoLimite < MyEt.SecondoLimite
        End If
        If mSecondoOperatore = OPERATORE_LABEL.OL_MINORE_UGUALE And MyEt.PrimoOperatore = OPERATORE_LABEL.OL_MAGGIORE_UGUALE Then
            secondo = mSecondoLimite >= MyEt.PrimoLimite
        Else
            ' This mirrors the lower-side test: this upper limit must exceed the other's lower
            ' limit unless both bounds are inclusive.
            secondo = mSecondoOperatore = OPERATORE_LABEL.OL_NO OrElse MyEt.PrimoOperatore = OPERATORE_LABEL.OL_NO OrElse mSecondoLimite > MyEt.PrimoLimite
        End If
        SovrapponeIntervalli = primo And secondo
    End Function


    Public Property Concurrency As Date Implements IMyCollObjPlusConcurr(Of Integer).Concurrency

    ''' <summary>
    ''' Labels belong to no group; the list stays empty.
    ''' </summary>
    Public Property Gruppi As New SortedList Implements IMyCollObjPlusConcurr(Of Integer).Gruppi

    Public Function CloneGruppi() As SortedList Implements IMyCollObjPlusConcurr(Of Integer).CloneGruppi
        ' Builds a new SortedList holding the same keys and values, so adding or removing entries
        ' on the copy leaves Gruppi unchanged.
        Return New SortedList(Gruppi)
    End Function
End Class
