''' <summary>
''' Errors the C312 raises while polling, as the core codes they stand for.
''' </summary>
Public NotInheritable Class DevError
    Public Const ERR_NO_DATA_YET As CALRAVEL.Exceptions.CALRAVEL_ERR = CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_DEVICE_NOT_READY
    Public Const ERR_INTERNAL_ERROR As CALRAVEL.Exceptions.CALRAVEL_ERR = CALRAVEL.Exceptions.CALRAVEL_ERR.ERR_INTERNAL
End Class
