Imports CALRAVEL.Exceptions

Namespace Nodes.Devices
''' <summary>
''' One variable a device window watches. Each read goes through the window's IDeviceService, and
''' its outcome (value or error) is kept until the next read is started.
''' </summary>
Public Class MonitoredVar

    Private ReadOnly _varName As String
    Private ReadOnly _address As String
    Private ReadOnly _service As IDeviceService
    Private _tar As TaskAsyncResult
    Private _readStarted As Boolean
    Private _value As Object
    Private _valueIsAcquired As Boolean
    Private _valueIsValid As Boolean
    Private _error As CALRAVELException

    Public Sub New(varName As String, address As String, service As IDeviceService)
        _varName = varName
        _address = address
        _service = service
    End Sub

    ''' <summary>
    ''' After a good read, the variable's current value, so a read made through the service since
    ''' (ExecuteVarRead, as the C308 windows do before reading this) shows here too.
    ''' </summary>
    Public ReadOnly Property Value As Object
        Get
            If _valueIsValid Then Return _service.Var_GetValue(_address, _varName)
            Return _value
        End Get
    End Property

    ''' <summary>
    ''' True once the last read has finished, whether it succeeded or not.
    ''' </summary>
    Public ReadOnly Property ValueIsAcquired As Boolean
        Get
            Return _valueIsAcquired
        End Get
    End Property

    Public ReadOnly Property ValueIsValid As Boolean
        Get
            Return _valueIsValid
        End Get
    End Property

    ''' <summary>
    ''' Set by the window once it has shown the value.
    ''' </summary>
    Public Property ValueIsInUI As Boolean

    ''' <summary>
    ''' Why the last read failed; Nothing after a good read.
    ''' </summary>
    Public ReadOnly Property [Error] As CALRAVELException
        Get
            Return _error
        End Get
    End Property

    ''' <summary>
    ''' Starts a new read unless one is still running. Until it finishes the value counts as not
    ''' acquired.
    ''' </summary>
    Public Sub ReadIfNotBusy()
        If _tar IsNot Nothing Then Exit Sub
        _readStarted = True
        _valueIsAcquired = False
        Try
            _tar = _service.ExecuteVarRead(_address, _varName)
            If _tar Is Nothing Then SetResult(Nothing, New CALRAVELException(CALRAVEL_ERR.ERR_UNSUPPORTED_VAR, _varName))
        Catch ex As Exception
            SetResult(Nothing, ex)
        End Try
    End Sub

    ''' <summary>
    ''' One pass of DeviceWindowState: starts the first read, and takes the outcome of a finished one.
    ''' </summary>
    Friend Sub Poll()
        If Not _readStarted Then ReadIfNotBusy()
        If _tar Is Nothing OrElse Not _tar.IsCompleted Then Exit Sub
        Dim tar As TaskAsyncResult = _tar
        _tar = Nothing
        Try
            If tar.Success Then
                SetResult(_service.Var_GetValue(_address, _varName), Nothing)
            Else
                SetResult(Nothing, If(tar.Error, New CALRAVELException(CALRAVEL_ERR.ERR_DRIVER_TIMEOUT, _varName)))
            End If
        Catch ex As Exception
            SetResult(Nothing, ex)
        End Try
    End Sub

    Private Sub SetResult(value As Object, ex As Exception)
        _tar = Nothing
        _value = value
        _valueIsValid = ex Is Nothing
        If ex Is Nothing OrElse TypeOf ex Is CALRAVELException Then
            _error = CType(ex, CALRAVELException)
        Else
            _error = New CALRAVELException(ex)
        End If
        _valueIsAcquired = True
    End Sub

End Class
End Namespace
