Imports CALRAVEL.Nodes
Imports System.Windows.Forms.DataVisualization.Charting

''' <summary>
''' The C308 windows opened as the program opens them (the device's DeviceWindow loads them from
''' CALRAVEL.C308.UI.WrapperLib.dll), over the 1-Wire stand-in. Buttons are pressed by calling their
''' Click handlers; a message box left open fails the test with its text.
''' </summary>
Public Class C308WindowTests
    ''' <summary>
    ''' Each constant serves as the button list written for a port and as the device address of the
    ''' window. The first test also expects B21 back in lSerialNumber.
    ''' </summary>
    Private Const B21 As String = "00000000C3082121"
    Private Const B22 As String = "00000000C3082241"

    ''' <summary>
    ''' Runs once before the first test of the class. The variable is set for the whole process, so
    ''' every node and window these tests open reads the same value.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("ONEWIRE_TIMESCALE", "60")
        ' The devices look for the window library in the directory part of the program's folder,
        ' which ends with a separator in the program but not in the test runner's domain.
#Disable Warning BC40000
        ' AppendPrivatePath is obsolete, which is why the warning is silenced. Trimming first and
        ' then adding "/" leaves exactly one separator, so both "C:\bin\" and "C:\bin" become
        ' "C:\bin/".
        AppDomain.CurrentDomain.AppendPrivatePath(AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "/")
#Enable Warning BC40000
    End Sub

    ''' <summary>
    ''' Opens a device window the way the program does. The port's button list goes into a per-port
    ''' environment variable, a var address for the model and device is added to nodes, the node
    ''' goes online, and the var's device supplies the window. Each test passes its own port, so
    ''' button lists never mix between tests. Passing savedFile turns on simulation from that file.
    ''' </summary>
    Private Shared Function Open(nodes As Nodes, port As Integer, buttons As String, model As String, device As String, Optional savedFile As String = Nothing) As Form
        Environment.SetEnvironmentVariable("ONEWIRE_BUTTONS_COM" & port, buttons)
        Dim nc As NetConfig
        ' The folder is given with exactly one trailing backslash, whatever BaseDirectory ends
        ' with.
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "CALRAVEL.C308.WrapperLib.dll"
        nc.Port.Type = PORT_TYPE.ASYMETRIC_SERIAL_PORT
        nc.Port.Address = "COM" & port
        nc.Simulating = savedFile IsNot Nothing
        nc.SimulatingSettings = savedFile
        Dim va As New VarAddress
        va.DeviceModel = model
        va.DeviceAddress = device
        va.ID = "VAR_SETUP_PARAMS"
        va.NetConfig = nc
        Dim v = nodes.Add(va)
        nodes.Online = True
        Dim w = v.Parent.DeviceWindow
        ' Showing the window creates its controls and handles before the caller looks them up.
        w.Show()
        Return CType(w, Form)
    End Function

    ''' <summary>
    ''' Searches child controls recursively. A missing name throws on index 0 and a wrong type
    ''' throws on the cast, so either one fails the test.
    ''' </summary>
    Private Shared Function Ctl(Of T As Control)(f As Form, name As String) As T
        Return CType(f.Controls.Find(name, True)(0), T)
    End Function

    ''' <summary>Runs the window until cond holds; an open message box fails the test.</summary>
    Private Shared Sub WaitFor(cond As Func(Of Boolean), what As String)
        ' The 20-second deadline is fixed when WaitFor is called, so each call gets its own
        ' budget.
        Dim until = Date.Now.AddSeconds(20)
        Do Until cond()
            ' DoEvents lets the window's timers and callbacks run on this thread between checks.
            Application.DoEvents()
            ' Any open form that is not a device window is treated as a message box.
            Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) Not TypeOf x Is CALRAVEL.Nodes.Devices.DeviceWindow)
            If box IsNot Nothing Then
                Dim text = String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text))
                ' The box is closed before failing so it does not stay open into the next test.
                box.Close()
                Assert.Fail(box.Text & ": " & text)
            End If
            ' The deadline is checked after the box, so an error box is reported with its text
            ' rather than as a timeout.
            Assert.True(Date.Now < until, "timed out waiting for " & what)
            Threading.Thread.Sleep(20)
        Loop
    End Sub

    ''' <summary>
    ''' Calls a window's private Click handler by name. If the handler opened a modal box, the call
    ''' would never return. A Forms timer still ticks inside the box's modal loop, so after 3
    ''' seconds it records the box's text and closes it, and the test then fails with that text.
    ''' </summary>
    Private Shared Sub Press(f As Form, handler As String)
        Dim closer As New Timer With {.Interval = 3000}
        Dim shown As String = Nothing
        AddHandler closer.Tick, Sub()
                                    Dim box = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) Not TypeOf x Is CALRAVEL.Nodes.Devices.DeviceWindow)
                                    If box IsNot Nothing Then
                                        shown = box.Text & ": " & String.Join(" ", box.Controls.Cast(Of Control).Select(Function(c) c.Text))
                                        box.Close()
                                    End If
                                End Sub
        closer.Start()
        Try
            ' GetMethod returns Nothing for a wrong or public handler name, which makes this line
            ' throw. The handler runs synchronously, so the window's state is final when Invoke
            ' returns.
            f.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, New Object() {f, EventArgs.Empty})
        Finally
            ' Disposed in Finally so the timer cannot fire later, during another test.
            closer.Dispose()
        End Try
        Assert.True(shown Is Nothing, shown)
    End Sub

    <Fact>
    Public Sub TheB21WindowShowsTheButtonsSetup()
        Using nodes As New Nodes
            Dim f = Open(nodes, 51, B21, "DM_C308_B21", B21)
            Try
                Assert.Equal("fC308B21", f.GetType().Name)
                ' The status reading Stopped is taken as the sign that the button's setup has been
                ' read.
                WaitFor(Function() Ctl(Of Control)(f, "lMissionStatus").Text = "Stopped", "the setup")
                Assert.Equal(B21, Ctl(Of Control)(f, "lSerialNumber").Text)
                ' The clock is parsed with the invariant culture, so the day/month order does not
                ' depend on the machine. The window must show a time within five minutes of now.
                Dim rtc = Date.ParseExact(Ctl(Of Control)(f, "lRTC").Text, "dd/MM/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                Assert.InRange(rtc, Now.AddMinutes(-5), Now.AddMinutes(5))
            Finally
                ' Because these run in Finally, the window closes and the node goes offline even
                ' after a failed assertion, and before Using disposes nodes.
                f.Close()
                nodes.Online = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub TheB22WindowShowsTheBatteryFlag()
        Using nodes As New Nodes
            ' The only difference from the other B22 opens is the "!" appended to the button list,
            ' which this test pairs with the battery alarm reading YES.
            Dim f = Open(nodes, 52, B22 & "!", "DM_C308_B22", B22)
            Try
                Assert.Equal("fC308B22", f.GetType().Name)
                WaitFor(Function() Ctl(Of Control)(f, "lBatteryAlarm").Text = "YES", "the battery flag")
            Finally
                f.Close()
                nodes.Online = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub AMissionStartedAndStoppedInTheB22WindowDownloadsItsLog()
        Using nodes As New Nodes
            Dim f = Open(nodes, 53, B22, "DM_C308_B22", B22)
            Try
                WaitFor(Function() Ctl(Of Control)(f, "lMissionStatus").Text = "Stopped", "the setup")
                ' The rate is set before the first press, which starts the mission.
                Ctl(Of NumericUpDown)(f, "nudRate").Value = 10
                Press(f, "bStartMission_Click")
                ' No WaitFor is needed here because Press returns only after the handler has run.
                Assert.Equal("In Progress", Ctl(Of Control)(f, "lMissionStatus").Text)
                ' The mission runs for one second before the same button stops it and the log is
                ' downloaded.
                Threading.Thread.Sleep(1000)
                Press(f, "bStartMission_Click")
                Assert.Equal("Stopped", Ctl(Of Control)(f, "lMissionStatus").Text)
                Dim rows = Ctl(Of DataGridView)(f, "dgwLogData").Rows.Count
                ' At least two logged rows are required, and the chart's first series must hold
                ' one point per grid row.
                Assert.True(rows >= 2, "rows: " & rows)
                Assert.Equal(rows, Ctl(Of Chart)(f, "chLog").Series(0).Points.Count)
                ' A new mission clears the last one's log from the grid and the chart.
                Press(f, "bStartMission_Click")
                Assert.Equal(0, Ctl(Of DataGridView)(f, "dgwLogData").Rows.Count)
                Assert.Equal(0, Ctl(Of Chart)(f, "chLog").Series(0).Points.Count)
            Finally
                f.Close()
                nodes.Online = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub DisablingTheClockInTheB21WindowStopsTheButtonsClock()
        Using nodes As New Nodes
            Dim f = Open(nodes, 54, B21, "DM_C308_B21", B21)
            Try
                WaitFor(Function() Ctl(Of Control)(f, "lMissionStatus").Text = "Stopped", "the setup")
                Press(f, "bDisableClock_Click")
                WaitFor(Function() Ctl(Of Control)(f, "lRTC").Text = "Disabled", "the stopped clock")
            Finally
                f.Close()
                nodes.Online = False
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ASavedMissionOpensFromFileWithItsLogAndAlarmLines()
        ' Runs once with three samples and once with none. The port is 55 + samples, so the two
        ' rounds use ports 58 and 55.
        For Each samples In {3, 0}
            Dim file = IO.Path.GetTempFileName()
            Try
                Dim saved As New CALRAVEL.C308.Nodes.Devices.ButtonContainer21New
                saved.SerialNumber = B21
                saved.Description = "cold room"
                saved.StatusData.Mission.Rate = 5
                saved.StatusData.Mission.FirstSampleDate = New Date(2024, 3, 1, 8, 0, 0)
                saved.StatusData.Mission.MissionSamples = samples
                ' With three samples the log holds 4, 5 and 6.
                saved.LogData = Enumerable.Range(0, samples).Select(Function(i) CSng(4 + i)).ToList()
                ' The container is written as bytes to a temp file and passed as savedFile, so the
                ' window reads it in simulation mode.
                IO.File.WriteAllBytes(file, BinSerializeEx.ObjectToBytes(saved))
                Using nodes As New Nodes
                    Dim f = Open(nodes, 55 + samples, B21, "DM_C308_B21", B21, file)
                    Try
                        Assert.Equal("Saved", Ctl(Of Control)(f, "lMissionStatus").Text)
                        Assert.Equal("cold room", Ctl(Of TextBox)(f, "tbDescription").Text)
                        Assert.Equal(samples, Ctl(Of DataGridView)(f, "dgwLogData").Rows.Count)
                        Dim high = Ctl(Of Chart)(f, "chLog").Series("High Alarm").Points
                        Dim start = saved.StatusData.Mission.FirstSampleDate
                        ' The chart stores X values as OLE Automation dates, so the expected dates
                        ' are converted the same way.
                        Assert.Equal(start.ToOADate(), high(0).XValue)
                        ' The second High Alarm point sits at start + rate × (samples − 1)
                        ' minutes, which is 5 × 2 = 10 minutes for three samples. With no samples,
                        ' Max keeps the offset at 0, so both points fall on the start.
                        Assert.Equal(start.AddMinutes(5 * Math.Max(samples - 1, 0)).ToOADate(), high(1).XValue)
                    Finally
                        f.Close()
                        nodes.Online = False
                    End Try
                End Using
            Finally
                ' The temp file is deleted even when an assertion fails.
                IO.File.Delete(file)
            End Try
        Next
    End Sub
End Class
