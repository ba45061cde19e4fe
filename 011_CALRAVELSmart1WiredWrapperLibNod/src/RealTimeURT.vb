''' <summary>
''' Serializable plain record of temperature, humidity and CO2 as Single values plus four byte-sized
''' status fields.
''' </summary>
<Serializable>
Public Class RealTimeURT
    Public Temperature As Single
    Public Humidity As Single
    Public Co2 As Single
    Public InOut As Byte
    Public State As Byte
    Public First As Byte
    Public Type As Byte
End Class
