''' <summary>
''' Where device data comes from: the field or a file.
''' </summary>
Public Enum DEVICE_ORIGIN_SM1W As Short
    DO_FIELD
    DO_FILE
End Enum
