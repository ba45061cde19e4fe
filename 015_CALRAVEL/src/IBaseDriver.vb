''' <summary>
''' Members every external driver offers, whatever its transport: the last error, the wait after a
''' write, and the log file with its switch. IExtDriver adds the TCP and file-transfer members.
''' </summary>
Public Interface IBaseDriver
    ReadOnly Property MyEx As Exception
    Property WriteCompleteMsecs As Integer
    Property FileLog As String
    Property Log As Boolean
End Interface
