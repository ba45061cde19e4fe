Imports Microsoft.Win32
Imports STATO = AttivazioneProdotti.cAttivazione.STATO_ATTIVAZIONE

Public Class AttivazioneTests
    Implements IDisposable

    ''' <summary>
    ''' Each test instance gets its own random subkey name, so stored keys and serials from one test
    ''' are never seen by another.
    ''' </summary>
    Private ReadOnly mSoftwareKey As String = "TEST" & Guid.NewGuid().ToString("N")

    Private Function Nuova() As cAttivazione
        Return New cAttivazione With {.SoftwareKey = mSoftwareKey, .ProdName = "C308"}
    End Function

    ''' <summary>
    ''' xUnit builds a new instance for every test, so this runs after each one and deletes its
    ''' subkey under whichever of the two roots holds it.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each radice As String In {"Software\Ralravik", "Software\Wow6432Node\Ralravik"}
            Dim k As RegistryKey = Registry.LocalMachine.OpenSubKey(radice, True)
            If k IsNot Nothing AndAlso k.GetSubKeyNames().Contains(mSoftwareKey, StringComparer.OrdinalIgnoreCase) Then k.DeleteSubKeyTree(mSoftwareKey)
        Next
    End Sub

    <Fact>
    Public Sub NoKey_TrialWithin30Days_ExpiredAfter()
        Dim a As cAttivazione = Nuova()
        a.InstallTime = Now.AddDays(-29)
        Assert.Equal(STATO.SA_TRIAL_ACT, a.ControllaAttivazione())
        Assert.Equal("TRIAL 30 DAYS", a.Licenza)
        ' 29 days ago is inside the 30-day trial and 31 days ago is past it; the fresh instance
        ' below has no InstallTime set and also reads as expired.
        a.InstallTime = Now.AddDays(-31)
        Assert.Equal(STATO.SA_TRIAL_NO, a.ControllaAttivazione())
        Assert.Equal(STATO.SA_TRIAL_NO, Nuova().ControllaAttivazione())
    End Sub

    <Fact>
    Public Sub StoredKey_NoSerial_Or_NotDecoding_NotActivated()
        Dim a As cAttivazione = Nuova()
        a.ActKey = "NOT-A-KEY"
        Assert.True(a.SetActKeyToReg(), a.ExMessage)
        a.InstallTime = Now
        ' A fresh instance reads what was written to the registry, so the check sees the stored
        ' key and not the fields of a.
        Assert.Equal(STATO.SA_NO, Nuova().ControllaAttivazione())

        a.SerialKey = "C308-0001"
        Assert.True(a.SetSerialKeyToReg(), a.ExMessage)
        Assert.Equal(STATO.SA_NO, Nuova().ControllaAttivazione())
    End Sub

    <Theory>
    <InlineData("NOT-A-KEY")>
    <InlineData("QUJDREVGR0hJSktMTU5PUA==")>
    <InlineData("")>
    Public Sub MalformedKey_NotDecoded_NotAccepted(chiave As String)
        Dim a As cAttivazione = Nuova()
        Dim s As String = "", p As String = "", prod As String = "", lic As String = ""
        ' Each of these keys must fail decoding and leave a message in ExMessage. The overload
        ' that takes a serial and a key must then refuse the same key.
        Assert.False(a.DecodificaChiaveAttivazione(s, p, prod, lic, chiave))
        Assert.NotEqual("", a.ExMessage)
        Assert.False(a.ControllaAttivazione("C308-0001", chiave))
    End Sub
End Class
