''' <summary>
''' Errors the C309P raises, as the core codes they stand for: E_COM_OFF when no data has come in time.
''' </summary>
Public NotInheritable Class SM1WC309_ERR
    Public Const E_COM_OFF As CALRAVEL.Exceptions.CALRAVEL_ERR = CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED
End Class
