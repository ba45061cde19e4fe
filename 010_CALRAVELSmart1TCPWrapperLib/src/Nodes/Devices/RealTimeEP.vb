' Declares a serializable holder of weather-type readings (temperatures, humidity, rain, pressure,
' wind) and raw bytes, as public fields only.
Namespace Nodes.Devices

  <Serializable>
  Public Class RealTimeEP
    Public Temperature As Single
    Public Humidity As Single
    Public Temperature2 As Single
    Public First As Byte
    Public Sensornum As Byte
    Public b1 As Byte
    Public b2 As Byte
    Public b3 As Byte
    Public Rain As Single
    Public Pressure As Single
    Public WindSpeed As Single
    Public WindDir As Byte
    Public s1 As Single
  End Class

End Namespace
