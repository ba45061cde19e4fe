Imports CALRAVEL.Nodes
Imports CALRAVEL.Exceptions

''' <summary>
''' The core driven as the program drives it: Nodes.Add loads the driver library by file name, the
''' node's worker runs the queued tasks through the driver.
''' </summary>
Public Class CoreTests
    ''' <summary>
    ''' Builds a var address aimed at the test driver library in the test output folder. Every test
    ''' passes a different port string, and one NetConfig maps to one node, so no two tests share a
    ''' node.
    ''' </summary>
    Private Shared Function Address(port As String, device As String, id As String, Optional simulating As Boolean = False) As VarAddress
        Dim nc As NetConfig
        ' TrimEnd then append leaves exactly one trailing backslash, so "C:\out\" and "C:\out"
        ' both become "C:\out\" and FilePath & FileName forms the library's path.
        nc.Assembly.FilePath = AppDomain.CurrentDomain.BaseDirectory.TrimEnd("/"c, "\"c) & "\"
        nc.Assembly.FileName = "Core.TestDriver.dll"
        nc.Port.Type = PORT_TYPE.PT_TCP
        nc.Port.Address = port
        nc.Simulating = simulating
        Dim va As New VarAddress
        va.DeviceModel = "TEST"
        va.DeviceAddress = device
        va.ID = id
        va.NetConfig = nc
        Return va
    End Function

    ''' <summary>
    ''' Reaches the driver's shared Registers dictionary by reflection. It is keyed "device/ID" (for
    ''' example "1/VALUE"), so a test can seed what the driver returns and check what it was sent.
    ''' The write check relies on this being the dictionary the running driver uses.
    ''' </summary>
    Private Shared Function Registers() As Concurrent.ConcurrentDictionary(Of String, Object)
        Dim asm = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Core.TestDriver.dll"))
        Return CType(asm.GetType("CoreTestDriver.TestDriver").GetField("Registers").GetValue(Nothing), Concurrent.ConcurrentDictionary(Of String, Object))
    End Function

    ''' <summary>
    ''' Sets the driver's shared LinkUp flag the same way. The flag outlives a test, so the
    ''' link-down test puts it back in its Finally.
    ''' </summary>
    Private Shared Sub SetLinkUp(value As Boolean)
        Dim asm = Reflection.Assembly.LoadFrom(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Core.TestDriver.dll"))
        asm.GetType("CoreTestDriver.TestDriver").GetField("LinkUp").SetValue(Nothing, value)
    End Sub

    <Fact>
    Public Sub ReadAndWriteRunThroughTheDriverOnTheNodeThread()
        ' Seeded before Add so the first read already finds 21.5.
        Registers()("1/VALUE") = 21.5
        Using nodes As New Nodes
            Dim v = nodes.Add(Address("port-rw", "1", "VALUE"), New VarGenericParameters)
            nodes.Online = True
            ' Read returns an async result at once. WaitForComplete bounds the wait at 10 s, so a
            ' stuck task fails the assert instead of hanging the run.
            Dim r = v.Read(New ArrayList)
            Assert.True(r.WaitForComplete(10000))
            Assert.True(r.Success)
            Assert.Equal(21.5, CDbl(v.Value))

            ' The new value travels in an ArrayList. After completion both the register and the
            ' var's Value hold 42, so a write updates the var without another read.
            Dim w = v.Write(New ArrayList({42}))
            Assert.True(w.WaitForComplete(10000))
            Assert.True(w.Success)
            Assert.Equal(42, Registers()("1/VALUE"))
            Assert.Equal(42, CInt(v.Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AMonitoredVarIsPolledAgainAfterEachPoll()
        Registers()("6/VALUE") = 1
        Using nodes As New Nodes
            Dim v = nodes.Add(Address("port-poll", "6", "VALUE"), New VarGenericParameters)
            ' No read is queued by the test: the changing values below only reach v.Value if the
            ' node polls the var again after each poll.
            v.VarMon = VAR_MON.VM_INT
            nodes.Online = True
            ' For each value, the test changes the register and then checks every 50 ms for up to
            ' 10 s. If the deadline passes, the loop falls through and the Assert reports the
            ' stale value.
            For Each expected In {1, 2, 3}
                Registers()("6/VALUE") = expected
                Dim until = Date.Now.AddSeconds(10)
                ' ValueIsValid is tested first so CInt never runs on a Value that has not been
                ' read yet.
                Do Until (v.ValueIsValid AndAlso CInt(v.Value) = expected) OrElse Date.Now > until
                    Threading.Thread.Sleep(50)
                Loop
                Assert.Equal(expected, CInt(v.Value))
            Next
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AReadOfAMissingRegisterFailsWithTheDriversError()
        Using nodes As New Nodes
            ' "9/SETPOINT" is never seeded, so the driver rejects it. The failure arrives in
            ' r.Error as a CALRAVELException carrying the driver's code.
            Dim v = nodes.Add(Address("port-err", "9", "SETPOINT"), New VarGenericParameters)
            nodes.Online = True
            Dim r = v.Read(New ArrayList)
            Assert.True(r.WaitForComplete(10000))
            Assert.False(r.Success)
            Assert.Equal(CALRAVEL_ERR.ERR_UNSUPPORTED_VAR, CType(r.Error, CALRAVELException).ErrCode)
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub AReadQueuedWhileOfflineFailsAsDisconnected()
        Registers()("4/VALUE") = 1
        Using nodes As New Nodes
            ' Online is never set here. The queued read still completes, as a failure with
            ' ERR_DEVICE_DISCONNECTED, rather than waiting in the queue.
            Dim v = nodes.Add(Address("port-off", "4", "VALUE"), New VarGenericParameters)
            Dim r = v.Read(New ArrayList)
            Assert.True(r.WaitForComplete(10000))
            Assert.False(r.Success)
            Assert.Equal(CALRAVEL_ERR.ERR_DEVICE_DISCONNECTED, CType(r.Error, CALRAVELException).ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub ALinkThatCannotConnectFailsTheTasksAndRecovers()
        Registers()("5/VALUE") = 7
        ' With LinkUp False the driver cannot connect, so the first read fails and DriverConnected
        ' stays False. Later reads after the flag flips must succeed with no help from the test.
        SetLinkUp(False)
        Try
            Using nodes As New Nodes
                Dim v = nodes.Add(Address("port-down", "5", "VALUE"), New VarGenericParameters)
                ' NodeGetAddress turns the NetConfig into the key Nodes indexes its nodes by,
                ' giving the test the node whose DriverConnected and Status it checks.
                Dim node = nodes.Item(CALRAVEL.Globals.Lang.NodeGetAddress(v.Address.NetConfig))
                nodes.Online = True
                Dim r = v.Read(New ArrayList)
                Assert.True(r.WaitForComplete(10000))
                Assert.False(r.Success)
                Assert.False(node.DriverConnected)

                SetLinkUp(True)
                Dim ok As ZabutLegacy.Calcara.TaskAsyncResult = Nothing
                Dim until = Date.Now.AddSeconds(15)
                ' Each attempt waits up to 5 s, and retries continue for 15 s overall. Only the
                ' last attempt's Success is asserted.
                Do
                    ok = v.Read(New ArrayList)
                    ok.WaitForComplete(5000)
                Loop Until ok.Success OrElse Date.Now > until
                Assert.True(ok.Success)
                Assert.Equal(CNN_STAT.CNN_STAT_CONNECTED, node.Status)
                nodes.Online = False
            End Using
        Finally
            ' Restoring the flag in Finally keeps a failed assert from leaving the shared link
            ' down for the other tests.
            SetLinkUp(True)
        End Try
    End Sub

    <Fact>
    Public Sub ASimulatedNodeGeneratesValues()
        Using nodes As New Nodes
            ' The last argument sets Simulating, and nothing is seeded in Registers for "3/VALUE",
            ' yet values must appear.
            Dim v = nodes.Add(Address("port-sim", "3", "VALUE", True), New VarGenericParameters)
            ' Interval 0 with VM_CHANGED keeps the var polled closely enough for three different
            ' values to show up inside 10 s.
            v.Interval = 0
            v.VarMon = VAR_MON.VM_CHANGED
            nodes.Online = True
            Dim seen As New HashSet(Of Double)
            Dim until = Date.Now.AddSeconds(10)
            ' The HashSet counts only distinct values, so one value seen repeatedly never ends the
            ' loop.
            Do While seen.Count < 3 AndAlso Date.Now < until
                If v.ValueIsValid Then seen.Add(CDbl(v.Value))
                Threading.Thread.Sleep(50)
            Loop
            nodes.Online = False
            Assert.True(seen.Count >= 3, "simulated values: " & seen.Count)
        End Using
    End Sub

    <Fact>
    Public Sub ADataloggerBlockQueuedByTheDriverComesOutOfTheVar()
        Registers()("DL1/VALUE") = 3.25
        Using nodes As New Nodes
            Dim v = nodes.Add(Address("port-dl", "DL1", "VALUE"), New VarGenericParameters)
            nodes.Online = True
            ' One completed read is enough for the var's datalogger to hold a block. Block.Read
            ' reports whether an entry is waiting, and Dequeue yields the seeded 3.25.
            Assert.True(v.Read(New ArrayList).WaitForComplete(10000))
            Dim block = v.Datalogger.Blocks.Dequeue()
            Assert.NotNull(block)
            Assert.True(block.Read())
            Assert.Equal(3.25, CDbl(block.Dequeue().Value))
            nodes.Online = False
        End Using
    End Sub

    <Fact>
    Public Sub TheSameNetConfigReusesItsNodeAndVarsAreFoundByAddressAndID()
        Using nodes As New Nodes
            Dim a = nodes.Add(Address("port-reuse", "1", "VALUE"), New VarGenericParameters)
            Dim b = nodes.Add(Address("port-reuse", "2", "SETPOINT"), New VarGenericParameters)
            ' Three Parent steps up from a var is its node. Both vars reach the same one, and it
            ' now holds two devices because the device addresses differ ("1" and "2").
            Assert.Same(a.Parent.Parent.Parent, b.Parent.Parent.Parent)
            Assert.Equal(2, a.Parent.Parent.Parent.Devices.Cast(Of Object).Count)
            Assert.Same(b, nodes.Vars(b.Address.FullAddress))
            Assert.Same(a, a.Parent.Vars.ItemFromID("VALUE"))
            ' Both an unknown ID lookup and an Add naming an ID the device does not have throw
            ' CALRAVELException instead of returning Nothing.
            Assert.Throws(Of CALRAVELException)(Function() a.Parent.Vars.ItemFromID("NOPE"))
            Assert.Throws(Of CALRAVELException)(Function() nodes.Add(Address("port-reuse", "1", "NOPE"), New VarGenericParameters))
        End Using
    End Sub

    <Fact>
    Public Sub TwoThreadsAddingTheSameNetConfigShareOneNode()
        Using nodes As New Nodes
            ' The Barrier(2) releases both tasks together, so their Add calls overlap. Assert.Same
            ' then requires a single node for the shared NetConfig.
            Dim start As New Threading.Barrier(2)
            Dim adds = Enumerable.Range(0, 2).Select(Function(i) Threading.Tasks.Task.Run(Function()
                                                                                            Dim nc = Address("port-race", "1", "VALUE").NetConfig
                                                                                            start.SignalAndWait()
                                                                                            Return nodes.Add(nc)
                                                                                        End Function)).ToArray()
            Assert.Same(adds(0).Result, adds(1).Result)
        End Using
    End Sub

    <Fact>
    Public Sub AnUnknownDriverFileIsAnUnsupportedDriver()
        Using nodes As New Nodes
            Dim va = Address("port-x", "1", "VALUE")
            Dim nc = va.NetConfig
            ' Only the file name changes, to one absent from the output folder. Add then throws
            ' with ERR_UNSUPPORTED_DRIVER instead of returning a node.
            nc.Assembly.FileName = "Missing.Driver.dll"
            Dim ex = Assert.Throws(Of CALRAVELException)(Function() nodes.Add(nc))
            Assert.Equal(CALRAVEL_ERR.ERR_UNSUPPORTED_DRIVER, ex.ErrCode)
        End Using
    End Sub

    <Fact>
    Public Sub TheFullAddressNamesDriverPortDeviceAndVar()
        ' FullAddress must match what VarGetFullAddress builds from driver file, port type, port,
        ' model, device and ID. The friendly form must not carry the colon: "host:502" appears as
        ' "host-502".
        Dim va = Address("host:502", "7", "VALUE")
        Assert.Equal(CALRAVEL.Globals.Lang.VarGetFullAddress("Core.TestDriver.dll", PORT_TYPE.PT_TCP, "host:502", "TEST", "7", "VALUE"), va.FullAddress)
        Assert.Contains("host-502", va.FullFriendlyAddress)
        Assert.DoesNotContain("host:502", va.FullFriendlyAddress)
    End Sub
End Class
