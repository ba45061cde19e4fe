''' <summary>
''' Dialog contract that holds a CustomObj of type T, is shown through MyShowDialog and inherits
''' ILanguage; the group variant adds ListaGruppi and Utente.
''' </summary>
Public Interface IMyDlgForm(Of T)
    Inherits ILanguage

    Property CustomObj As T

    Function MyShowDialog(ByVal iNuovo As Boolean) As DialogResult
End Interface

Public Interface IMyDlgFormGroup(Of T1, T2, T3)
    Inherits IMyDlgForm(Of T1)
    Property ListaGruppi As T2

    Property Utente As T3

End Interface
