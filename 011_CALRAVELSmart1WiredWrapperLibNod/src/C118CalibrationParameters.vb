''' <summary>
''' A new instance has K = M = 1 and P = Q = 0. rawData, uncalData and calData start at 0 and
''' CalParamsModified starts False.
''' </summary>
<Serializable()>
Public Class C118CalibrationParameters
    Public Canale As Byte
    Public K As Single = 1
    Public P As Single = 0
    Public M As Single = 1
    Public Q As Single = 0
    Public rawData As Single
    Public uncalData As Single
    Public calData As Single
    'variabile di memorizzazione se siano stati modificati o meno i parametri di taratura successivamente ad una lettura(o all'invio di una letura fallita)
    Public CalParamsModified As Boolean = False
End Class
