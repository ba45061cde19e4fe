Imports CALRAVEL.Smart1.Wired.WrapperLib.DAL.Config

'''<summary>
''' Class used to display device types in the combobox of the configurations
''' </summary>
Public Class DevTypeSelector
    Public Property ID() As Byte = 0
    Public Property Descrizione() As String = ""

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Writes the auto-property backing fields directly; the parameterless constructor keeps ID
    ''' 0 and Descrizione empty.
    ''' </summary>
    Public Sub New(ByVal iID As Byte, ByVal iDescrizione As String)
        _ID = iID
        _Descrizione = iDescrizione
    End Sub
End Class
