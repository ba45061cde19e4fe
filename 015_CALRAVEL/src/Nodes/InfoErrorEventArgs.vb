Imports CALRAVEL.Exceptions

Namespace Nodes
Public Class InfoErrorEventArgs
  Inherits EventArgs

  Private _ex As CALRAVELException

  Public ReadOnly Property Ex As CALRAVELException
    Get
      Return _ex
    End Get
  End Property

  Public Sub New(ex As CALRAVELException)
    _ex = ex
  End Sub

  ''' <summary>
  ''' Wraps any exception so Ex is always a CALRAVELException.
  ''' </summary>
  Public Sub New(ex As Exception)
    _ex = New CALRAVELException(ex)
  End Sub


End Class
End Namespace
