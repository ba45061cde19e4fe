' Base form for a node window. It keeps the node given to Init, records why it is closing, and
' re-raises closing and disposal through its own events. The close reason is fixed at the first
' close: ApplicationExitCall when the window is closed through Close, otherwise the reason the
' system reports.
Imports CALRAVEL.Nodes.Devices

Namespace Nodes
''' <summary>
''' base class per la window di un nodo
''' </summary>
''' <remarks></remarks>
Public Class NodeWindow
    Inherits Windows.Forms.Form
    Implements iNodeWindow


    Protected _node As Node
    Private _closeReason As CloseReason
    Private Event DisposedEx As iNodeWindow.DisposedEventHandler Implements iNodeWindow.Disposed
    Public Event FormClosing(ByVal sender As Object, ByRef e As FormClosingEventArgs)

    Protected ReadOnly Property CloseReason() As System.Windows.Forms.CloseReason
        Get
            Return _closeReason
        End Get
    End Property

    ''' <summary>
    ''' Resets the reason to None so that the next FormClosing can record it.
    ''' </summary>
    Public Sub Init(ByVal node As Node) Implements iNodeWindow.Init
        _node = node
        _closeReason = System.Windows.Forms.CloseReason.None
    End Sub

    Public Overloads Sub Show() Implements iNodeWindow.Show
        MyBase.Show()
        Me.Activate()
    End Sub
    Public Overloads Sub Show(ByVal owner As System.Windows.Forms.IWin32Window) Implements iNodeWindow.Show
        MyBase.Show(owner)
    End Sub
    Public Overloads Sub ShowDialog() Implements iNodeWindow.ShowDialog
        MyBase.ShowDialog()
    End Sub
    Public Overloads Sub ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) Implements iNodeWindow.ShowDialog
        MyBase.ShowDialog(owner)
    End Sub

    Private Sub NodeWindow_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.DrawDefault()
    End Sub

#Region " close"
    Public Overloads Sub Close() Implements iNodeWindow.Close
        ' Set before the base close so that the FormClosing handler keeps this reason instead of
        ' the one the form reports.
        _closeReason = System.Windows.Forms.CloseReason.ApplicationExitCall
        MyBase.Close()
    End Sub
    Private Sub NodeWindow_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        If Me._closeReason = Windows.Forms.CloseReason.None Then
            Me._closeReason = e.CloseReason
        End If

        ' Listeners get new arguments that hold the stored reason. Copying Cancel back lets any of
        ' them stop the close.
        Dim eEx As New FormClosingEventArgs(Me._closeReason, e.Cancel)
        RaiseEvent FormClosing(sender, eEx)
        e.Cancel = eEx.Cancel
    End Sub
#End Region

    ''' <summary>
    ''' Exposes disposal to callers through iNodeWindow.Disposed.
    ''' </summary>
    Private Sub NodeWindow_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        RaiseEvent DisposedEx()
    End Sub
    Private Sub NodeWindow_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Me.DrawDefault()
    End Sub


    Private Sub DrawDefault()
    End Sub
End Class
End Namespace
