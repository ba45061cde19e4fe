' Serializable holder for one set of weather readings, exposed as public fields with a
' parameterless constructor.
Namespace Nodes.Devices
    <Serializable()> _
    Public Class RealTimeMeteo
        Public Temperature As Single
        Public Humidity As Single
        Public Rain As Single
        Public Pressure As Single
        Public WindSpeed As Single
        Public WindDir As Byte
        Public First As Byte
        Public Sensornum As Byte
        Public Sub New()
        End Sub

    End Class
End Namespace
