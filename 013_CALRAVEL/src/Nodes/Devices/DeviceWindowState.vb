Namespace Nodes.Devices
''' <summary>
''' The variables a device window watches, by name, in the order they were added.
''' </summary>
Public Class MonitoredVars
    Inherits KeyedList(Of String, MonitoredVar)

    ''' <summary>
    ''' True when every variable has been read and its last read succeeded.
    ''' </summary>
    Public ReadOnly Property AllValuesAreValid As Boolean
        Get
            For Each item As KeyValuePair(Of String, MonitoredVar) In Me
                If Not (item.Value.ValueIsAcquired AndAlso item.Value.ValueIsValid) Then Return False
            Next
            Return True
        End Get
    End Property
End Class

''' <summary>
''' State shared by a device window and its monitoring: while MonitorEnabled, every pass polls the
''' monitored variables through the window's IDeviceService and then raises UpdateUI, on the thread
''' that created the state (the window's). A pass does not start before the handlers of the last
''' one have returned.
''' </summary>
Public Class DeviceWindowState

    Private Const POLL_MSECS As Integer = 250

    Public Event UpdateUI()
    Public Event EnableCtls(flag As Boolean)

    Private WithEvents _timer As New Timer With {.Interval = POLL_MSECS}
    Private _monitorEnabled As Boolean
    Private _unloading As Boolean

    Public Property Title As String = ""

    ''' <summary>
    ''' Set by the window while it fills its controls from the values.
    ''' </summary>
    Public Property SettingControls As Boolean

    ''' <summary>
    ''' True during the first pass only, before any read has had time to finish (the C308 windows
    ''' keep showing "updating..." until it has gone).
    ''' </summary>
    Public Property FirstTime As Boolean = True

    Public ReadOnly Property Vars As New MonitoredVars

    Public Property MonitorEnabled As Boolean
        Get
            Return _monitorEnabled
        End Get
        Set(value As Boolean)
            _monitorEnabled = value AndAlso Not _unloading
            _timer.Enabled = _monitorEnabled
        End Set
    End Property

    ''' <summary>
    ''' Set when the window goes away; monitoring stops and cannot be started again.
    ''' </summary>
    Public Property Unloading As Boolean
        Get
            Return _unloading
        End Get
        Set(value As Boolean)
            _unloading = value
            If value Then MonitorEnabled = False
        End Set
    End Property

    Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
        _timer.Stop()
        Try
            If Not _monitorEnabled Then Exit Sub
            For Each v As MonitoredVar In Vars.Values.ToList()
                v.Poll()
            Next
            RaiseEvent UpdateUI()
            FirstTime = False
        Finally
            If _monitorEnabled Then _timer.Start()
        End Try
    End Sub

End Class
End Namespace
