''' <summary>
''' SystemStatus.status_mode: 0 while the C312 is in download mode (no mission running).
''' </summary>
Public Enum STATUS_MODE As Byte
    STATUS_DOWNLOAD = 0
End Enum
