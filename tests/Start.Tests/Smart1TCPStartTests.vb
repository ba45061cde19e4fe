Partial Public Class StartTests

    ''' <summary>
    ''' The Smart1 TCP scan lists the D9019 and a model the scan does not know; each opens its own
    ''' window from the list.
    ''' </summary>
    <Fact>
    Public Sub Scan_Smart1TCP_OpensTheD9019AndAnUnknownModel()
        Using standIn As New DeviceStandIn(175, "D9019,C999")
            Dim f = NewWindow("SMART1_TCP", "TCPIP_PORT")
            Try
                Assert.Equal({"Smart1 D9019@127.0.0.175", "Unknown Smart1 Model@127.0.0.176"}, ScanFound(f, 175, 176))
                Dim windows As New List(Of String)
                For Each item As ListViewItem In f.lvDevices.Items
                    Dim device = f.OpenDevice(CType(item.Tag, CALRAVEL.NetScanLibrary.ScanResults))
                    Assert.True(device IsNot Nothing, f.txtInfo.Text)
                    Dim w = CType(device.DeviceWindow, Form)
                    Assert.True(w.Visible)
                    windows.Add(w.GetType().Name)
                Next
                Assert.Equal({"fSM1TCPD9019", "fSM1TCPUnknown"}, windows)
            Finally
                f.Close()
            End Try
        End Using
    End Sub
End Class
