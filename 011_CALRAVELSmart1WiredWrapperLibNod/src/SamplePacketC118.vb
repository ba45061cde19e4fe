''' <summary>
''' Holds one sample: per-channel data values plus two outputs with validity flags.
''' </summary>
<Serializable()>
Public Class SamplePacketC118
    Public NumCanali As Byte
    Public Data As Single()
    Public Out1 As Single
    Public Out2 As Single
    Public Out1Valid As Boolean
    Public Out2Valid As Boolean
End Class
