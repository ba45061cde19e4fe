Imports CALRAVEL.Tasks

Namespace Nodes.Drivers

    ''' <summary>
    ''' Base for framed-message parsers. Subclasses share _oLock for all buffer access.
    ''' </summary>
    Public MustInherit Class MessageParser
        Implements IDisposable

        Protected _cmd As TaskCommand
        Protected _disposed As Boolean = False
        Protected _disposeRequested As Boolean = False

        ' interfaccia per gestione concorrenza
        Protected _oLock As New Threading.ReaderWriterLockSlim

        Public MustOverride Sub Init(ByVal cmd As Tasks.TaskCommand)
        Public MustOverride Sub AppendData(stream() As Byte)
        Public MustOverride Function DequeueReceivedData() As Byte()
        Public MustOverride Function DataReceived() As Boolean
        Protected MustOverride Sub Terminate()

#Region "IDisposable Support"
        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Private Sub Dispose(ByVal disposing As Boolean)
            If Not Me._disposed Then
                If disposing Then
                    ' Dispose each managed resource.
                    Me._disposeRequested = True

                    Try
                        ' Terminate runs before _oLock is dropped, so an override may still lock.
                        ' Any exception it throws is swallowed.
                        Terminate()

                        ' After disposal the lock is Nothing, so locked subclass members cannot be
                        ' used any more.
                        _oLock.Dispose()
                        _oLock = Nothing

                    Catch ex As Exception

                    End Try
                End If

            End If
            Me._disposed = True
        End Sub

#End Region

        Protected Sub New()
        End Sub

    End Class
End Namespace
