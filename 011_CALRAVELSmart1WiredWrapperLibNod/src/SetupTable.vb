''' <summary>
''' Holds a channel setup table. SetupTable carries the channel count, a sampling time and a list of
''' TableItem rows. Each row stores raw byte codes for channel, device type, address and probe type.
''' The two string properties map those codes to display text.
''' </summary>
<Serializable>
Public Class TableItem

    <Serializable> Public Enum DEV_TYPE As Integer
        DT_C202 = 2
    End Enum

    <Serializable> Public Enum PROBE_TYPE As Integer
        PT_MV = 1
        PT_PT100 = 2
        PT_RESISTENCE = 3
    End Enum

    Public Channel As Byte
    Public DeviceType As Byte
    Public Address As Byte
    Public ProbeType As Byte

    Public ReadOnly Property DeviceTypeStr As String
        Get
            ' The byte is cast to DEV_TYPE without validation. Only code 2 yields "C202", and
            ' every other value, including 0, gives an empty string.
            Select Case CType(DeviceType, DEV_TYPE)
                Case DEV_TYPE.DT_C202
                    Return "C202"
                Case Else
                    Return ""
            End Select
        End Get
    End Property

    Public ReadOnly Property ProbeTypeStr As String
        Get
            ' Codes 1 to 3 map to display text, and any other byte, including 0, returns an empty
            ' string.
            Select Case CType(ProbeType, PROBE_TYPE)
                Case PROBE_TYPE.PT_MV
                    Return "Millivolt"
                Case PROBE_TYPE.PT_PT100
                    Return "Temperature"
                Case PROBE_TYPE.PT_RESISTENCE
                    Return "Resistence"
                Case Else
                    Return ""
            End Select
        End Get
    End Property
End Class

<Serializable> Public Class SetupTable
    Public ChannelNumber As Byte
    Public SamplingTimeMin As Byte
    Public Channels As New List(Of TableItem)
End Class
