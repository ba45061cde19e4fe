Imports System.Net

Public Interface IExtDriver
    Property Address As IPAddress
    Property Port As Integer
    Property TimeoutConn As Integer
    Property TimeoutRisp As Integer
    Property NumRetry As Integer
    Property WriteCompleteMsecs As Integer
    Property UseModbus As Boolean
    ReadOnly Property MyEx As Exception
    ''' <summary>
    ''' Sends strInv and returns success as a Boolean; the reply comes back through the ByRef
    ''' arguments.
    ''' </summary>
    Function MessageSendAndWait(strInv() As Byte, ByRef strRec() As Byte, ByRef DataRec As Integer) As Boolean
End Interface
