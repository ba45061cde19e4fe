''' <summary>
''' Serializable data holders for a temperature and humidity reading, timestamped table entries, and
''' a setup table that lists them.
''' </summary>
<Serializable()> _
Public Class RealTimePasticcone
    Public Temperature As Single
    Public Humidity As Single
End Class

<Serializable()> _
Public Class PasticconeTableItem
    Public Num As Byte
    Public day As Byte
    Public month As Byte
    Public hour As Byte
    Public min As Byte
    Public tc As Integer
    Public life As Integer

End Class

<Serializable()> _
Public Class PasticconeSetupTable
    ''' <summary>
    ''' Starts as an empty list, so entries can be added directly.
    ''' </summary>
    Public Mission As New List(Of PasticconeTableItem)
    Public NumberMission As Byte
    Public State As Byte
    Public NumberSamples As Integer

End Class
