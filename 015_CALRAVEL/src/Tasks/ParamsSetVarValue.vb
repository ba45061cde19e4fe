Namespace Tasks
''' <summary>
''' Parameters of a TA_SET_VAR task.
''' </summary>
Public Class ParamsSetVarValue
    Inherits ParamsBase

    ''' <summary>
    ''' The references are stored exactly as given with no check. OldV may be Nothing.
    ''' </summary>
    Public Sub New(ByVal NewV As Vars.Var, ByVal OldV As Vars.Var, ByVal _Value As Object)
        MyBase.New()

        m_Value = _Value
        m_NewVar = NewV
        m_OldVar = OldV
    End Sub

    ''' <summary>
    ''' Tipo dell'azione per il quale la task è abilitata
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property ActionType As TASK_ACTION
        Get
            Return TASK_ACTION.TA_SET_VAR
        End Get

    End Property

    ''' <summary>Il nuovo valore della variabile</summary>
    Public ReadOnly Property Value As Object
        Get
            Return m_Value
        End Get
    End Property

    ''' <summary>Il puntatore alla nuova var</summary>
    Public ReadOnly Property NewVar As Vars.Var
        Get
            Return m_NewVar
        End Get
    End Property

    ''' <summary>il puntatore al vecchio Var</summary>
    ''' <remarks>Potrebbe essere nothing</remarks>
    Public ReadOnly Property OldVar As Vars.Var
        Get
            Return m_OldVar
        End Get
    End Property

    ''' <summary>
    ''' Assigned only in the constructor, so an instance keeps the same values after it is created.
    ''' </summary>
    Private m_Value As Object
    Private m_NewVar As Vars.Var
    Private m_OldVar As Vars.Var

End Class
End Namespace
