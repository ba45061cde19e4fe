''' <summary>
''' Starts stubs/Smart1WiredDevice/smart1_wired_device.py on a free loopback port for one test and
''' builds the var addresses the program would hand to Nodes.Add for the Smart1 Wired driver.
''' </summary>
Public NotInheritable Class DeviceStandIn
    Implements IDisposable

    Private ReadOnly _process As Process
    Public ReadOnly Port As Integer

    Public Sub New(ParamArray args As String())
        Dim script = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "Smart1WiredDevice", "smart1_wired_device.py"))
        Dim psi As New ProcessStartInfo("python3", """" & script & """ --port 0 " & String.Join(" ", args))
        psi.UseShellExecute = False
        psi.RedirectStandardOutput = True
        _process = Process.Start(psi)
        Dim first = Threading.Tasks.Task.Run(Function() _process.StandardOutput.ReadLine())
        If Not first.Wait(10000) OrElse first.Result Is Nothing Then Throw New TimeoutException("device stand-in did not start")
        Port = CInt(first.Result.Split(" "c)(1))
    End Sub

    Public Function Address(device As Integer, model As String, id As String) As VarAddress
        Dim nc As NetConfig
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "CALRAVEL.Smart1.Wired.WrapperLib.dll"
        nc.Port.Type = PORT_TYPE.I_NETSCAN1
        nc.Port.Address = "127.0.0.1:" & Port
        Dim va As New VarAddress
        va.DeviceModel = model
        va.DeviceAddress = device.ToString
        va.ID = id
        va.NetConfig = nc
        Return va
    End Function

    ''' <summary>
    ''' The core looks for the window library in the directory part of the program folder's path,
    ''' which ends with a separator in the program; the test runner's folder path lacks it.
    ''' </summary>
    Public Shared Sub LetTheCoreFindTheWindows()
        If String.IsNullOrEmpty(AppDomain.CurrentDomain.RelativeSearchPath) AndAlso Not AppDomain.CurrentDomain.BaseDirectory.EndsWith("/") Then
#Disable Warning BC40000
            AppDomain.CurrentDomain.AppendPrivatePath(AppDomain.CurrentDomain.BaseDirectory & "/")
#Enable Warning BC40000
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            If Not _process.HasExited Then _process.Kill()
            _process.WaitForExit(5000)
        Catch ex As InvalidOperationException
        End Try
        _process.Dispose()
    End Sub
End Class
