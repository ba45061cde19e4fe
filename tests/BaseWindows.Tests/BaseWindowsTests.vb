Imports System.Threading
Imports CALRAVEL.Nodes
Imports CALRAVEL.Nodes.Drivers
Imports CALRAVEL.Vars

''' <summary>
''' A Smart1 TCP D9050 (the driver part loaded by file name, as the program loads it) over the
''' device stand-in stubs/Smart1TCPDevice, online for the tests of one class.
''' </summary>
Public Class D9050Fixture
    Implements IDisposable

    ''' <summary>
    ''' Ip is 127.0.0.N, where N is the same number that is passed to the script as --first.
    ''' </summary>
    Public ReadOnly Ip As String
    Private ReadOnly _standIn As Process
    Private ReadOnly _nodes As New Nodes
    Public ReadOnly Device As Device

    Public Sub New()
        Me.New(131, True)
    End Sub

    ''' <summary>
    ''' The D9050 at 127.0.0.first; without its stand-in nothing answers there.
    ''' </summary>
    Friend Sub New(first As Integer, standIn As Boolean)
        Ip = "127.0.0." & first
        If standIn Then
            ' The script path is taken from the parent of the test output folder, then made
            ' absolute.
            Dim script = IO.Path.GetFullPath(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "stubs", "Smart1TCPDevice", "smart1tcp_device.py"))
            ' -u makes Python's output unbuffered, so the READY line reaches the pipe at once and
            ' is not held until the buffer fills.
            Dim psi As New ProcessStartInfo("python3", String.Format("-u ""{0}"" --first {1} --models D9050 --timeout 120", script, first))
            psi.UseShellExecute = False
            psi.RedirectStandardOutput = True
            _standIn = Process.Start(psi)
        End If
        Try
            ' ReadLine blocks until the process writes its first line, so the connection below is
            ' attempted only after the script reports READY.
            If standIn Then Assert.StartsWith("READY", _standIn.StandardOutput.ReadLine())
            Dim nc As NetConfig
            ' FilePath must end with exactly one backslash. Trimming either separator first keeps
            ' it from being doubled.
            nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
            nc.Assembly.FileName = "CALRAVEL.Smart1.TCP.WrapperLib.dll"
            nc.Port.Type = PORT_TYPE.PT_TCP
            nc.Port.Address = Ip & ":1001"
            Dim va As New VarAddress
            va.DeviceModel = "DM_D9050"
            va.DeviceAddress = Ip
            va.ID = "VAR_SERIAL_NUMBER"
            va.NetConfig = nc
            ' Adding the var builds its device from the VarAddress. Parent is that device, which
            ' the windows and Read use.
            Device = _nodes.Add(va).Parent
            _nodes.Online = True
        Catch
            Dispose()
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The device's value of the var, read again over the wire.
    ''' </summary>
    Public Function Read(name As String) As Object
        ' The read goes over the connection and is waited on for up to 20 s. The value is then
        ' taken from the device's var, which the completed read has filled.
        Dim r = Device.ExecuteVarRead(name)
        Assert.True(r.WaitForComplete(20000) AndAlso r.Success)
        Return Device.Vars.ItemFromID(name).Value
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The nodes go offline before they are disposed. _standIn is Nothing for the silent
        ' fixture, which has no process to stop.
        _nodes.Online = False
        _nodes.Dispose()
        If _standIn Is Nothing Then Exit Sub
        If Not _standIn.HasExited Then _standIn.Kill()
        _standIn.WaitForExit(5000)
    End Sub
End Class

''' <summary>
''' The base windows of 013 opened on the device, as the UI libraries derive them.
''' </summary>
Public Class BaseWindowsTests
    Implements IClassFixture(Of D9050Fixture)

    Private ReadOnly _fixture As D9050Fixture

    Public Sub New(fixture As D9050Fixture)
        _fixture = fixture
    End Sub

    ''' <summary>
    ''' Closes the message boxes the windows open, keeping their captions.
    ''' </summary>
    Private Class MessageBoxCloser
        Implements IDisposable
        ''' <summary>
        ''' A Windows Forms timer ticks on the UI thread only while messages are pumped. That
        ''' happens in WaitFor's DoEvents loop or inside a message box's own modal loop, so open
        ''' boxes still get closed.
        ''' </summary>
        Private WithEvents _timer As New Windows.Forms.Timer With {.Interval = 50}
        Public ReadOnly Captions As New List(Of String)
        Public Sub New()
            _timer.Start()
        End Sub
        Private Sub _timer_Tick(sender As Object, e As EventArgs) Handles _timer.Tick
            ' The list is copied because closing a form changes OpenForms during the loop.
            For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                If f.GetType().Name = "MessageBoxForm" Then
                    Captions.Add(f.Text)
                    f.Close()
                End If
            Next
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            _timer.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' Pumps the window's messages until the condition holds or the time is up.
    ''' </summary>
    Private Shared Function WaitFor(condition As Func(Of Boolean), Optional msecs As Integer = 30000) As Boolean
        ' DoEvents lets the window handle device replies and timer ticks on this same thread. The
        ' 10 ms sleep keeps the loop from spinning, and the default limit is 30 s.
        Dim limit = Date.Now.AddMilliseconds(msecs)
        Do Until condition()
            If Date.Now > limit Then Return False
            Application.DoEvents()
            Thread.Sleep(10)
        Loop
        Return True
    End Function

    Private Shared Function Text(w As Form, name As String) As String
        Return w.Controls.Find(name, True)(0).Text
    End Function

    ''' <summary>
    ''' A DeviceWindowPlus as the device windows derive it: it shows the model the base has read.
    ''' </summary>
    Private Class InfoWindow
        Inherits DeviceWindowPlus
        Protected Overrides Sub LoadAfterModelDetecting()
            ' This override is the hook the base window calls once it has the model. It copies the
            ' model into lModel so the test can compare it.
            lModel.Text = _model
        End Sub
        ''' <summary>
        ''' These properties expose the base window's non-public controls to the tests.
        ''' </summary>
        Public ReadOnly Property Tabs As TabControl
            Get
                Return ctlTabs
            End Get
        End Property
        Public ReadOnly Property ManufacturerPanel As ctlProtectedPanel
            Get
                Return ctlPPManufacturer
            End Get
        End Property
        Public ReadOnly Property Manufacturer As uctManufacturer
            Get
                Return uctManufacturer1
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Opens the window on the device and waits until it has shown the serial number.
    ''' </summary>
    Private Function OpenInfoWindow() As InfoWindow
        ' The serial is read straight from the device first, so the test knows which value the
        ' window must show.
        Dim serial = _fixture.Read("VAR_SERIAL_NUMBER").ToString.Trim
        Dim w As New InfoWindow
        w.Init(_fixture.Ip, _fixture.Device, _fixture.Device)
        w.Show()
        Assert.True(WaitFor(Function() Text(w, "lSN") = serial), "serial not shown")
        Return w
    End Function

    <Fact>
    Public Sub TheWindowShowsTheDeviceAndWritesTheSerialThroughTheManufacturerPanel()
        ' The window is declared after the closer, so it is disposed first while the closer is
        ' still catching message boxes.
        Using closer As New MessageBoxCloser, w = OpenInfoWindow()
            Assert.Equal(_fixture.Device.GetLogVar("DeviceModel").ToString, Text(w, "lModel"))
            Assert.Equal("0.2.0", Text(w, "lFirmwareVersion"))
            Assert.True(w.Tabs.TabPages("tpManufacturer").Enabled)

            w.Tabs.SelectedTab = w.Tabs.TabPages("tpManufacturer")
            ' Logging on with the panel's own PPPassword must authenticate it and make the
            ' manufacturer control visible.
            w.ManufacturerPanel.PPLogOn(w.ManufacturerPanel.PPPassword)
            Assert.True(w.ManufacturerPanel.PPIsAuthenticated)
            Assert.True(w.Manufacturer.Visible)
            Assert.Equal("0.2.0", w.Manufacturer.MFFirmwareVersion)

            w.Manufacturer.MFSerialNumber = "AB12345678"
            CType(w.Manufacturer.Controls.Find("btnSet", True)(0), Button).PerformClick()
            ' Waits until the label shows the new serial and at least one message box has been
            ' closed. The read that follows confirms the device itself holds the value.
            Assert.True(WaitFor(Function() Text(w, "lSN") = "AB12345678" AndAlso closer.Captions.Count > 0))
            Assert.Equal("AB12345678", _fixture.Read("VAR_SERIAL_NUMBER").ToString.Trim)
            w.Close()
        End Using
    End Sub

    <Fact>
    Public Sub TheProtectedPanelRefusesAWrongPassword()
        Using closer As New MessageBoxCloser, w = OpenInfoWindow()
            Dim logons = 0
            ' Counts the PPOnLogon events raised; a wrong password must raise none.
            AddHandler w.ManufacturerPanel.PPOnLogon, Sub() logons += 1
            w.Tabs.SelectedTab = w.Tabs.TabPages("tpManufacturer")
            w.ManufacturerPanel.PPLogOn(w.ManufacturerPanel.PPPassword & "x")
            Assert.False(w.ManufacturerPanel.PPIsAuthenticated)
            Assert.False(w.Manufacturer.Visible)
            Assert.Equal(0, logons)
            ' The refusal is reported in a message box whose caption is the window's Name.
            Assert.Contains(w.Name, closer.Captions)
            w.Close()
        End Using
    End Sub

    <Fact>
    Public Sub AReadTheDeviceDoesNotAnswerIsShownAndFreesTheWindow()
        ' A second fixture at .132 with no process, so reads to that address are never answered.
        ' It is listed first in the Using, so it is disposed after the window.
        Using silent As New D9050Fixture(132, False), closer As New MessageBoxCloser, w As New InfoWindow
            w.Init(silent.Ip, silent.Device, silent.Device)
            w.Show()
            ' Allows 60 s, longer than the default, for the unanswered read to fail and its
            ' message box to appear.
            Assert.True(WaitFor(Function() closer.Captions.Count > 0, 60000))
            Assert.Contains(w.Text, closer.Captions)
            ' After the failure the window must be usable again, not left disabled.
            Assert.True(w.Enabled)
            w.Close()
        End Using
    End Sub

    Private Class MenuWindow
        Inherits DeviceWindow2
        Public ReadOnly Property Menu As TreeView
            Get
                Return tvMenu
            End Get
        End Property
    End Class

    <Fact>
    Public Sub TheUserLoginOpensTheOverview()
        Using closer As New MessageBoxCloser, w As New MenuWindow
            w.Init(_fixture.Ip, _fixture.Device, _fixture.Device)
            w.Show()
            ' The password "user" logs on at user level. The menu must then hold exactly the Login
            ' and Overview nodes.
            w.Controls.Find("txtPassword", True)(0).Text = "user"
            CType(w.Controls.Find("btnLogin", True)(0), Button).PerformClick()
            Assert.True(WaitFor(Function() Text(w, "lFirmRev") = "0.2.0"))
            Assert.Equal(_fixture.Read("VAR_SERIAL_NUMBER").ToString.Trim, Text(w, "lSerialNumber"))
            Assert.Equal({"Login", "Overview"}, w.Menu.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
            w.Close()
        End Using
    End Sub

End Class
