Namespace Exceptions
Public Enum CALRAVEL_ERR As Long
    ''' <summary>
    ''' ERR_FIRST_ITEM and ERR_LAST_ITEM bracket the real codes, so new codes go between them and
    ''' ERR_LAST_ITEM moves up.
    ''' </summary>
    ERR_SUCCESS = 0
    ''' <summary>
    ''' The hex literal is an Integer, so the sum is negative when held in the Long. For example,
    ''' &amp;H80040000 + 512 + 1000 is &amp;H800405E8 in 32 bits.
    ''' </summary>
    ERR_FIRST_ITEM = &H80040000 + 512 + 1000
    ERR_DOTNET = &H80040000 + 512 + 1001
    ERR_INTERNAL = &H80040000 + 512 + 1002
    ERR_INVALID_FIELD_VAL = &H80040000 + 512 + 1003
    ERR_DEVICE_DISCONNECTED = &H80040000 + 512 + 1004
    ERR_DEVICE_NOT_READY = &H80040000 + 512 + 1005
    ERR_UNSUPPORTED_DEVICE = &H80040000 + 512 + 1006
    ERR_UNSUPPORTED_NODE = &H80040000 + 512 + 1007
    ERR_UNSUPPORTED_DRIVER = &H80040000 + 512 + 1008
    ERR_UNSUPPORTED_VAR = &H80040000 + 512 + 1009
    ERR_DRIVER_CONNECTION = &H80040000 + 512 + 1010
    ERR_DRIVER_TIMEOUT = &H80040000 + 512 + 1011
    ERR_DRIVER_RECEIVE = &H80040000 + 512 + 1012
    ERR_NETWORK = &H80040000 + 512 + 1013
    ERR_DRIVER_CUSTOM = &H80040000 + 512 + 1014
    ERR_CONNECTION_TIMEOUT = &H80040000 + 512 + 1015
    ERR_UNSUPPORTED_VALUE = &H80040000 + 512 + 1016
    ERR_LAST_ITEM = &H80040000 + 512 + 1017

End Enum
End Namespace
