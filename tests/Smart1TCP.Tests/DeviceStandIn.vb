''' <summary>
''' Runs stubs/Smart1TCPDevice/smart1tcp_device.py for a test: one device per model on consecutive
''' loopback addresses, stopped (by its process id) on Dispose, and in any case after two minutes.
''' </summary>
Public Class DeviceStandIn
    Implements IDisposable

    Private _process As Process
    ''' <summary>
    ''' Output and error lines arrive on the process's reader threads while the test thread counts
    ''' them, which is why the queue is concurrent; both streams feed the same queue.
    ''' </summary>
    Private ReadOnly _lines As New Concurrent.ConcurrentQueue(Of String)
    Public ReadOnly Base As String
    Public ReadOnly First As Integer

    Public Sub New(first As Integer, models As String, Optional extra As String = "")
        Me.First = first
        Base = "127.0.0"
        If IO.Directory.Exists(SdFolder(first)) Then IO.Directory.Delete(SdFolder(first), True)
        Dim script = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "Smart1TCPDevice", "smart1tcp_device.py"))
        ' With -u the script's output is not buffered, so each READY line reaches the handlers as
        ' soon as it is printed; the extra options are appended as given.
        Dim psi As New ProcessStartInfo("python3", String.Format("-u ""{0}"" --first {1} --models {2} --timeout 120 --sd-kb 4096 --sd ""{3}"" {4}", script, first, models, SdFolder(first), extra))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        ' One READY line is expected for each comma-separated model: "WD,METEO" gives 2.
        Dim count = models.Split(","c).Length
        ' A second start covers an address the system has not yet released.
        For attempt = 1 To 2
            _process = Process.Start(psi)
            AddHandler _process.OutputDataReceived, Sub(s, e) If e.Data IsNot Nothing Then _lines.Enqueue(e.Data)
            AddHandler _process.ErrorDataReceived, Sub(s, e) If e.Data IsNot Nothing Then _lines.Enqueue(e.Data)
            _process.BeginOutputReadLine()
            _process.BeginErrorReadLine()
            ' The wait ends either on all READY lines or on an early exit, and only the first
            ' case, with the process still running, counts as started.
            If WaitFor(Function() _lines.ToArray().Count(Function(l) l.StartsWith("READY")) >= count OrElse _process.HasExited, 10000) AndAlso Not _process.HasExited Then Exit For
            Dispose()
            ' The failure text carries the captured lines, which are read before the queue is
            ' cleared below.
            If attempt = 2 Then Assert.True(False, "stand-in did not start: " & String.Join(" | ", Lines))
            Threading.Thread.Sleep(1000)
            ' Clearing the queue keeps the failed start's READY lines from counting toward the
            ' second start.
            Do While _lines.TryDequeue(Nothing)
            Loop
        Next
    End Sub

    Public Shared Function SdFolder(first As Integer) As String
        Return IO.Path.Combine(IO.Path.GetTempPath(), "smart1tcp-test-sd-" & first)
    End Function

    Public ReadOnly Property Lines As String()
        Get
            Return _lines.ToArray()
        End Get
    End Property

    Public Function Ip(index As Integer) As String
        Return Base & "." & (First + index)
    End Function

    ''' <summary>
    ''' Polls every 50 ms. The condition is checked before the deadline, so a condition that already
    ''' holds returns True even with msecs 0.
    ''' </summary>
    Public Shared Function WaitFor(condition As Func(Of Boolean), msecs As Integer) As Boolean
        Dim until = Date.Now.AddMilliseconds(msecs)
        Do Until condition()
            If Date.Now > until Then Return False
            Threading.Thread.Sleep(50)
        Loop
        Return True
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            ' If the process exits between the check and Kill, Kill raises
            ' InvalidOperationException, which the Catch swallows. Dispose therefore also runs
            ' again from Using after a failed start.
            If Not _process.HasExited Then _process.Kill()
            _process.WaitForExit(5000)
        Catch ex As InvalidOperationException
        End Try
    End Sub
End Class
