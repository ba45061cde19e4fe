''' <summary>
''' Holds serializable mission settings: three text fields with matching enable flags, two display
''' flags, and four channel records that the constructor creates so no element starts as Nothing.
''' </summary>
<Serializable>
Public Class MissionParams
    ''' <summary>
    ''' Bounds 0 To 3 give exactly four elements, matching the constructor's loop.
    ''' </summary>
    Public channels(0 To 3) As Missionchannels
    Public targa As String
    Public ditta As String
    Public autista As String
    Public targa_enable As Boolean
    Public ditta_enable As Boolean
    Public autista_enable As Boolean
    Public autoscrool As Boolean
    Public allert As Boolean
    Public Sub New()
        For i As Integer = 0 To 3
            channels(i) = New Missionchannels
        Next
    End Sub
End Class

''' <summary>
''' Per-channel settings, also marked serializable; each high and low alarm threshold is paired with
''' its own enable flag.
''' </summary>
<Serializable>
Public Class Missionchannels
    Public enabled As Boolean
    Public description As String
    Public H_alarm_enabled As Boolean
    Public L_alarm_enabled As Boolean
    Public H_alarm As Single
    Public L_alarm As Single
End Class
