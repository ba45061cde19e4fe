''' <summary>
''' Serializable record pairing a serial number with temperature and humidity block lists, both
''' empty at creation, and a trigger value.
''' </summary>
<System.Serializable()> Public Class C310_Container
    Public SerialNumber As String = ""
    Public LogTemp As New List(Of StruttureDati.Datalogger.DLBlock)
    Public LogHum As New List(Of StruttureDati.Datalogger.DLBlock)
    Public Trigger As Double
End Class
