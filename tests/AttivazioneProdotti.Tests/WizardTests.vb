Imports System.Net.Sockets
Imports System.Reflection
Imports Microsoft.Win32

''' <summary>
''' The licence server stand-in (stubs/LicenceServer) on this machine, at the address of My.Settings.
''' </summary>
Public Class LicenceServer
    Implements IDisposable

    ''' <summary>
    ''' Richieste gets every line the server process writes to standard error. Tests lock it because
    ''' the output handler adds to it on another thread.
    ''' </summary>
    Public ReadOnly Processo As Process
    Public ReadOnly Richieste As New List(Of String)

    Public Sub New()
        ' The working directory is the parent of the test assembly's folder, and the relative
        ' script path is resolved from there.
        Dim radice As String = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), "..")
        Dim psi As New ProcessStartInfo("python3", "stubs/LicenceServer/licence_server.py 8731") With {
            .WorkingDirectory = radice, .UseShellExecute = False, .RedirectStandardError = True}
        Processo = Process.Start(psi)
        ' The handler is attached before BeginErrorReadLine starts raising events, so the first
        ' lines are not lost.
        AddHandler Processo.ErrorDataReceived, Sub(s, e)
                                                   If e.Data IsNot Nothing Then SyncLock Richieste : Richieste.Add(e.Data) : End SyncLock
                                               End Sub
        Processo.BeginErrorReadLine()
        ' Tries a TCP connection to the port passed to the script every 100 ms. Past 10 seconds it
        ' rethrows the SocketException, so a server that never listens fails the fixture instead
        ' of hanging it.
        Dim limite As Date = Now.AddSeconds(10)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", 8731)
                End Using
                Exit Do
            Catch ex As SocketException
                If Now > limite Then Throw
                Threading.Thread.Sleep(100)
            End Try
        Loop
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The process is killed only if it is still running, and the wait for it to exit is capped
        ' at 5 seconds.
        If Not Processo.HasExited Then Processo.Kill()
        Processo.WaitForExit(5000)
    End Sub
End Class

''' <summary>
''' One server process is shared by all tests of the class. Dispose runs per test and removes that
''' test's registry data.
''' </summary>
Public Class WizardTests
    Implements IClassFixture(Of LicenceServer), IDisposable

    Private ReadOnly mServer As LicenceServer
    Private ReadOnly mSoftwareKey As String = "TEST" & Guid.NewGuid().ToString("N")
    ''' <summary>
    ''' Set only when this test created ProductID, so Dispose deletes a value it added and never one
    ''' that was already there.
    ''' </summary>
    Private mProductIdAggiunto As Boolean

    Public Sub New(server As LicenceServer)
        mServer = server
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each radice As String In {"Software\Ralravik", "Software\Wow6432Node\Ralravik"}
            Dim k As RegistryKey = Registry.LocalMachine.OpenSubKey(radice, True)
            If k IsNot Nothing AndAlso k.GetSubKeyNames().Contains(mSoftwareKey, StringComparer.OrdinalIgnoreCase) Then k.DeleteSubKeyTree(mSoftwareKey)
        Next
        If mProductIdAggiunto Then Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion", True).DeleteValue("ProductID")
    End Sub

    <Fact>
    Public Sub Internet_EmptySerialRefused_StandInRefuses_EndsNotActivated()
        ' InstallTime = Now starts the product in an active trial, and the final assertion checks
        ' that the failed activation leaves it that way.
        Dim a As New cAttivazione With {.SoftwareKey = mSoftwareKey, .ProdName = "C308", .InstallTime = Now}
        Dim esito As String = ""
        Using p As New Pilota
            ' The steps must be queued in the order the dialogs appear. The first click on
            ' fSerialKey has an empty field and raises the message answered below. The same form
            ' then shows again and gets a serial.
            p.Passo("fSceltaAttivazione", Sub(f) Pilota.Clicca(f, "bAvanti")) _
             .Passo("fSerialKey", Sub(f) Pilota.Clicca(f, "bAvanti")) _
             .Messaggio(DialogResult.OK) _
             .Passo("fSerialKey", Sub(f)
                                      Pilota.Scrivi(f, "tbSK", "C308-0001")
                                      Pilota.Clicca(f, "bAvanti")
                                  End Sub) _
             .Passo("fDatiAzienda", Sub(f)
                                        Pilota.Scrivi(f, "tbNome", "Mario Rossi")
                                        Pilota.Scrivi(f, "tbAzienda", "Prove Srl")
                                        Pilota.Clicca(f, "bAvanti")
                                    End Sub) _
             .Passo("fFine", Sub(f)
                                 esito = Pilota.Testo(f, "lInfo")
                                 Pilota.Clicca(f, "bFine")
                             End Sub)
            ' AttivaProdotto shows the wizard's modal dialogs on this thread, while the Pilota
            ' timer fills them in between. It returns False here because the server refuses.
            Assert.False(a.AttivaProdotto(True, False, False))
            ' Finito is true only if every queued step found its dialog. A dialog that never
            ' appeared would leave steps in the queue.
            Assert.True(p.Finito)
            Assert.Equal({"Inserire la Serial Key"}, p.Messaggi)
        End Using
        Assert.StartsWith("Attivazione non riuscita", esito)
        ' The handler on the server's error stream may still be adding lines, so the list is read
        ' under the same lock.
        SyncLock mServer.Richieste
            Assert.Contains("licence server: AttivaLicenzaConProdotto refused", mServer.Richieste)
        End SyncLock
        Assert.Equal(cAttivazione.STATO_ATTIVAZIONE.SA_TRIAL_ACT, a.ControllaAttivazione())
    End Sub

    <Fact>
    Public Sub Telefono_WrongKeyRejected_DialogAgain()
        ' The machine password comes from Windows' ProductID; this machine gets the README's made-up one if it has none.
        Dim cv As RegistryKey = Registry.LocalMachine.CreateSubKey("Software\Microsoft\Windows NT\CurrentVersion")
        ' ProductID is written only when it is missing, and the flag makes Dispose undo exactly
        ' that.
        If cv.GetValue("ProductID") Is Nothing Then
            cv.SetValue("ProductID", "00000-TEST-00000-AAAAA")
            mProductIdAggiunto = True
        End If
        Dim a As New cAttivazione With {.SoftwareKey = mSoftwareKey, .ProdName = "C308", .InstallTime = Now}
        Dim secondo As String = ""
        Using p As New Pilota
            p.Passo("fSceltaAttivazione", Sub(f)
                                              CType(f.Controls.Find("rbTel", True)(0), RadioButton).Checked = True
                                              Pilota.Clicca(f, "bAvanti")
                                          End Sub) _
             .Passo("fSerialKey", Sub(f)
                                      Pilota.Scrivi(f, "tbSK", "C308-0001")
                                      Pilota.Clicca(f, "bAvanti")
                                  End Sub) _
             .Passo("fDatiAzienda", Sub(f)
                                        Pilota.Scrivi(f, "tbNome", "Mario Rossi")
                                        Pilota.Scrivi(f, "tbAzienda", "Prove Srl")
                                        Pilota.Clicca(f, "bAvanti")
                                    End Sub) _
             .Passo("fInsChiaveAttivazione", Sub(f)
                                                 ' A 20-character key that is not the right one. The
                                                 ' next step expects the same dialog again, with an
                                                 ' error in lInfo and the typed text kept.
                                                 Pilota.Scrivi(f, "tbKey1", "ABCDEFGHIJKLMNOPQRST")
                                                 Pilota.Clicca(f, "bAvanti")
                                             End Sub) _
             .Passo("fInsChiaveAttivazione", Sub(f)
                                                 ' The label and the field are joined with "|", so
                                                 ' one string carries both and the two asserts below
                                                 ' check each half.
                                                 secondo = Pilota.Testo(f, "lInfo") & "|" & Pilota.Testo(f, "tbKey1")
                                                 Pilota.Clicca(f, "bAnnulla")
                                             End Sub) _
             .Messaggio(DialogResult.Yes)
            Assert.False(a.AttivaProdotto(True, False, False))
            Assert.True(p.Finito)
        End Using
        Assert.StartsWith("Chiave di attivazione non corretta!", secondo)
        Assert.EndsWith("|ABCDEFGHIJKLMNOPQRST", secondo)
        ' After the cancel, nothing may exist for this software key under the 32-bit registry
        ' root.
        Assert.Null(Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Ralravik\" & mSoftwareKey))
    End Sub
End Class
