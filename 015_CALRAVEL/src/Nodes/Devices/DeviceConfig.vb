' Plain data classes for device configuration. A device has sampling and download intervals and a
' list of inputs, and each input has its own interval and list of alerts.
Namespace Nodes.Devices
''' <summary>
''' Config of devices
''' </summary>
Public Class DeviceConfig
    ''' <summary>
    ''' Defaults to Integer.MinValue rather than 0, so an unset interval can be told apart from
    ''' zero.
    ''' </summary>
    Public Property samplingInterval As Integer = Integer.MinValue
    Public Property downloadInterval As Integer = Integer.MinValue
    ''' <summary>
    ''' Initialised empty, so a new instance never holds Nothing here.
    ''' </summary>
    Public Property inputs As New List(Of Input)
End Class

Public Class Input
    Public Property ID As String
    Public Property samplingInterval As Integer = Integer.MinValue
    Public Property alerts As New List(Of Alert)
End Class

Public Class Alert
    Public Property type As String
    Public Property value As Single
    Public Property delay As Integer
    Public Property timeSlot As Integer
End Class
End Namespace
