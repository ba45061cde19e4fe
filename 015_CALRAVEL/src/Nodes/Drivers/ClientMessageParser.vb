' Splits a raw byte stream into frames that begin with one marker byte and end with another, and
' queues each complete frame. Init installs the default markers "#" and "@" and fresh buffers.
' AppendData buffers incoming bytes and extracts frames; callers poll DataReceived and then take
' frames with DequeueReceivedData. Buffer and marker access goes through the lock inherited from
' MessageParser.
Imports CALRAVEL.Tasks

Namespace Nodes.Drivers

    Public Class ClientMessageParser
        Inherits MessageParser

        Private _sStartChar As String
        Private _bStartChar As Byte
        Private _sStopChar As String
        Private _bStopChar As Byte
        Private _sReadCommandString As String
        Private _sWriteCommandString As String
        Private _expectedBytes As Integer

        Private _byteStream As New List(Of Byte)
        Private _dataReceived As New Queue(Of List(Of Byte))

        Property StartChar As String
            Get
                Return _sStartChar
            End Get
            Set(value As String)
                _oLock.EnterWriteLock()
                Try
                    _sStartChar = value
                    ' Only the first UTF-8 byte of the string is used as the marker, so a
                    ' multi-byte character matches on its lead byte alone. An empty string makes
                    ' the indexer throw.
                    _bStartChar = Text.Encoding.UTF8.GetBytes(_sStartChar)(0)
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Property StopChar As String
            Get
                Return _sStopChar
            End Get
            Set(value As String)
                _oLock.EnterWriteLock()
                Try
                    _sStopChar = value
                    _bStopChar = Text.Encoding.UTF8.GetBytes(_sStopChar)(0)
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Property ReadCommandString As String
            Get
                Return Me._sReadCommandString
            End Get
            Set(value As String)
                _oLock.EnterWriteLock()
                Try
                    _sReadCommandString = value
                Finally
                    _oLock.ExitWriteLock()
                End Try
            End Set
        End Property

        Public Overrides Sub AppendData(stream() As Byte)
            _oLock.EnterWriteLock()
            Try
                ' Exit Sub inside the Try still passes through Finally, so the lock is released.
                If stream.Length = 0 Then Exit Sub

                _byteStream.AddRange(stream)

                Do
                    ' Example: the buffer "ab#12@#3" gives iStart 2 and iStop 5, so "#12@" is
                    ' queued and bytes 0 to 5 are removed, including the "ab" before the start
                    ' marker; "#3" waits for more data. The stop search starts after iStart, so
                    ' when both markers are the same byte a frame still needs two of them.
                    Dim iStart As Integer = _byteStream.IndexOf(_bStartChar)
                    If iStart < 0 Then Exit Do
                    Dim iStop As Integer = _byteStream.IndexOf(_bStopChar, iStart + 1)
                    If iStop < 0 Then Exit Do
                    _dataReceived.Enqueue(_byteStream.GetRange(iStart, iStop - iStart + 1))
                    _byteStream.RemoveRange(0, iStop + 1)
                Loop

            Finally
                _oLock.ExitWriteLock()
            End Try
        End Sub

        Public Overrides Function DataReceived() As Boolean
            _oLock.EnterReadLock()
            Try
                Return _dataReceived.Count > 0
            Finally
                _oLock.ExitReadLock()
            End Try
        End Function
        Public Overrides Function DequeueReceivedData() As Byte()
            _oLock.EnterWriteLock()
            Try
                ' Dequeue throws on an empty queue, so check DataReceived first. The write lock is
                ' needed because dequeuing changes the queue.
                Return _dataReceived.Dequeue.ToArray
            Finally
                _oLock.ExitWriteLock()
            End Try
        End Function

        Public Overrides Sub Init(cmd As TaskCommand)
            _cmd = cmd

            StartChar = "#"
            StopChar = "@"
            ReadCommandString = "READ"

            ' The buffers are replaced, so bytes and frames left from an earlier command are
            ' dropped.
            _byteStream = New List(Of Byte)
            _dataReceived = New Queue(Of List(Of Byte))
        End Sub

        Protected Overrides Sub Terminate()
        End Sub

    End Class

End Namespace
