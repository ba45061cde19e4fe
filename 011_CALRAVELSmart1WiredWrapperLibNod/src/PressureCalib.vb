''' <summary>
''' Serializable holder of a pressure range (PMin, PMax) and a filter setting, with no logic.
''' </summary>
<Serializable>
Public Class PressureCalib
    Public PMin As Single
    Public PMax As Single
    Public Filter As Short
End Class
