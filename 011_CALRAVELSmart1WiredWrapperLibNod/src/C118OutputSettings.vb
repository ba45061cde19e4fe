''' <summary>
''' Holds the settings of one output: which output and channel, input range, mA output range,
''' overflow and underflow currents, filter sample count and cut-off.
''' </summary>
<Serializable()>
Public Class C118OutputSettings
    Public nOutput As Byte
    Public nCh As Byte
    Public minValueIn As Single
    Public maxValueIn As Single
    Public minValueOut_mA As Single
    Public maxValueOut_mA As Single
    Public overflow_mA As Single
    Public underflow_mA As Single
    Public nCampFiltro As Short
    Public cutOff As Single
End Class
