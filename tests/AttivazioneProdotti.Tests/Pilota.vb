Imports System.Reflection

''' <summary>
''' Drives the wizard's modal dialogs as a user would: each step waits for a dialog of its type,
''' then fills and clicks it. Message boxes met on the way are recorded by their text.
''' </summary>
Friend Class Pilota
    Implements IDisposable

    Private ReadOnly mPassi As New Queue(Of Tuple(Of String, Action(Of Form)))
    Private ReadOnly mTimer As New Timer With {.Interval = 150}
    Private ReadOnly mScadenza As Date = Now.AddSeconds(90)
    Public ReadOnly Messaggi As New List(Of String)

    Public Sub New()
        AddHandler mTimer.Tick, AddressOf Tick
        mTimer.Start()
    End Sub

    Public Function Passo(tipo As String, azione As Action(Of Form)) As Pilota
        mPassi.Enqueue(Tuple.Create(tipo, azione))
        Return Me
    End Function

    Public ReadOnly Property Finito As Boolean
        Get
            Return mPassi.Count = 0
        End Get
    End Property

    Private Sub Tick(sender As Object, e As EventArgs)
        Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
        If Now > mScadenza Then
            mTimer.Stop()
            For Each aperta As Form In Application.OpenForms.Cast(Of Form)().ToList()
                aperta.Dispose()
            Next
            Exit Sub
        End If
        If f Is Nothing OrElse mPassi.Count = 0 OrElse f.GetType().Name <> mPassi.Peek().Item1 Then Exit Sub
        ' Posted, so that a dialog the step opens runs after this tick has returned.
        Dim azione As Action(Of Form) = mPassi.Dequeue().Item2
        f.BeginInvoke(azione, f)
    End Sub

    Public Shared Sub Scrivi(f As Form, nome As String, testo As String)
        f.Controls.Find(nome, True)(0).Text = testo
    End Sub

    Public Shared Sub Clicca(f As Form, nome As String)
        CType(f.Controls.Find(nome, True)(0), Button).PerformClick()
    End Sub

    Public Shared Function Testo(f As Form, nome As String) As String
        Return f.Controls.Find(nome, True)(0).Text
    End Function

    ''' <summary>
    ''' A step that records the message box's text and answers it.
    ''' </summary>
    Public Function Messaggio(risposta As DialogResult) As Pilota
        Return Passo("MessageBoxForm", Sub(f)
                                          Dim campo As FieldInfo = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                                          Messaggi.Add(If(campo Is Nothing, f.Text, CStr(campo.GetValue(f))))
                                          f.DialogResult = risposta
                                      End Sub)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mTimer.Stop()
        mTimer.Dispose()
    End Sub
End Class
