' Declares the contract for a driver reached over IP. The address, port, connect and reply
' timeouts, retry count and Modbus switch configure it. Connect opens the link, then message
' exchanges and file transfers run, and Disconnect ends it.
Imports System.Net

Public Interface IExtDriver
    Inherits IBaseDriver

    Property Address As IPAddress
    Property Port As Integer
    Property TimeoutConn As Integer
    Property TimeoutRisp As Integer
    Property NumRetry As Integer
    Property UseModbus As Boolean
    ''' <summary>
    ''' Sends strInv and returns the reply through the ByRef strRec and DataRec; the Boolean reports
    ''' whether the exchange succeeded.
    ''' </summary>
    Function MessageSendAndWait(strInv() As Byte, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
    Function Connect() As Boolean
    Sub Disconnect()
    Function DownloadFile(filename As String, ByRef stream As String) As Boolean
    Function DownloadFile(filename As String, saveOnDisk As Boolean, ByRef stream As String) As Boolean
    Function DownloadLastRecords(ResetPTR As Boolean, ByRef stream As String) As Boolean
    Function UploadFile(filename As String, stream As String) As Boolean
    Property DownloadProgress As Single
End Interface
