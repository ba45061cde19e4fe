Imports CALRAVEL.Nodes
Imports ZabutLegacy.Calcara

''' <summary>
''' One job per device family, run as the program runs it: Nodes.Add loads the Smart1 Wired driver
''' by file name, the node's worker sends the frames to the device stand-in over loopback TCP.
''' </summary>
Public Class DeviceJobsTests
    Private Shared Function Done(r As TaskAsyncResult) As TaskAsyncResult
        Assert.NotNull(r)
        Assert.True(r.WaitForComplete(20000), "task did not complete")
        Assert.True(r.Success, If(r.Error Is Nothing, "failed", r.Error.Message))
        Return r
    End Function

    <Fact>
    Public Sub C825SerialNumberIsReadAndWritten()
        Using dev As New DeviceStandIn("--device 5:C825:SN00000005:1.02"), nodes As New Nodes
            Dim v = nodes.Add(dev.Address(5, "DM_C825", "VAR_SERIAL_NUMBER"))
            nodes.Online = True
            Done(v.Read(New ArrayList))
            Assert.Equal("SN00000005", CStr(v.Value))
            Done(v.Write(New ArrayList({"SN12345678"})))
            Done(v.Read(New ArrayList))
            Assert.Equal("SN12345678", CStr(v.Value))
            nodes.Online = False
        End Using
    End Sub
End Class
