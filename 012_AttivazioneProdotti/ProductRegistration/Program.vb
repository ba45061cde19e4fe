''' <summary>
''' ProductRegistration.exe SoftwareKey= InstallTime=(DateTime.ToBinary) ProdName= Instrument= SaltaInizio=
''' [SerialNumber=] [Lang=(file in Lang\)]: runs the activation wizard of cAttivazione.
''' Exit code 0 when the product was activated, -1 otherwise.
''' </summary>
Module Program

    Function Main(args As String()) As Integer
        Dim arg As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        For Each a As String In args
            Dim i As Integer = a.IndexOf("="c)
            If i > 0 Then arg(a.Substring(0, i)) = a.Substring(i + 1)
        Next
        Dim valore = Function(k As String) If(arg.ContainsKey(k), arg(k), "")

        Dim att As New AttivazioneProdotti.cAttivazione
        att.SoftwareKey = valore("SoftwareKey")
        att.ProdName = valore("ProdName")
        Dim bin As Long
        If Long.TryParse(valore("InstallTime"), bin) Then att.InstallTime = DateTime.FromBinary(bin)
        att.SerialKey = valore("SerialNumber")
        If valore("Lang") <> "" Then
            Dim lang As New ClassiBase.cLanguage
            If lang.ReadLangFromXml(IO.Path.Combine(Application.StartupPath, "Lang", valore("Lang"))) Then att.UpdateLanguage(lang)
        End If

        Application.EnableVisualStyles()
        Return If(att.AttivaProdotto(valore("SaltaInizio").ToLower = "true", False, valore("Instrument").ToLower = "true"), 0, -1)
    End Function
End Module
