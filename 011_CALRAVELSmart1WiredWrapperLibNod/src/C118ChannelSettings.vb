''' <summary>
''' Holds the settings of one input channel: its index, sensor type (no sensor by default), physical
''' input number, name and two min/max pairs.
''' </summary>
<Serializable()>
Public Class C118ChannelSettings
    Public canale As Byte                       'Indice del canale
    Public type As SENSOR_TYPE_C118 = SENSOR_TYPE_C118.NO_SENSOR

    Public inputNumber As Byte              'numero dell'ingresso fisico
    Public name As String = ""
    Public minValue As Single
    Public maxValue As Single
    Public minValueRid As Single
    Public maxValueRid As Single
    Public ana_input As Byte


End Class
