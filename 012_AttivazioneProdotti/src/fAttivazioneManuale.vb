' Lets an operator check a serial number against the AttProdotti table, compute an activation key,
' and record the activation with a name and company. ControllaProdotto runs the lookup and leaves
' its results in the shared fields mEsiste, mAttivato, mVersione and mProdotto, which bAK_Click
' and bControlla_Click read right after the call. The activation key is built from the serial, a
' 20-character password typed in four boxes, and the product and licence read from the row.
' mCalcolata is set once a key is shown and cleared after registration, and while it is set,
' closing the form asks for confirmation. mExMessage carries the exception text from a failed
' database call into the error message box.
Imports System.Data.Common
Imports ClassiBase.DbFactory

Public Class fAttivazioneManuale
    ''' <summary>
    ''' Each database method opens and disposes its own connection with this string.
    ''' </summary>
    Dim ConnStr As String = "Data Source=db-server.example;Initial Catalog=AttivazioneProdotti;User ID=appuser;Password=YOUR_PASSWORD"
    ''' <summary>
    ''' Only overwritten on failure, so its text is meaningful only when ControllaProdotto or
    ''' RegistraAttivazione has just returned False.
    ''' </summary>
    Dim mExMessage As String
    ''' <summary>
    ''' ControllaProdotto resets this to False and mAttivato to True before each lookup. A serial
    ''' whose only rows are activated therefore reads as already activated.
    ''' </summary>
    Dim mEsiste As Boolean = False
    Dim mAttivato As Boolean = True
    ''' <summary>
    ''' True from the moment a key is shown until bReg_Click registers it, and drives the prompt in
    ''' FormClosing.
    ''' </summary>
    Private mCalcolata As Boolean = False
    ''' <summary>
    ''' ControllaProdotto assigns this and mProdotto only when it finds a row that is not yet
    ''' activated.
    ''' </summary>
    Private mVersione As String = ""
    Private mProdotto As String = ""
    Private Sub besci_Click(sender As Object, e As EventArgs) Handles besci.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Checks run in a fixed order: empty serial, database error, missing serial, already
    ''' activated, empty licence, empty product, and finally password length. The first failing
    ''' check shows its message and stops.
    ''' </summary>
    Private Sub bAK_Click(sender As Object, e As EventArgs) Handles bAK.Click
        If tbSK.Text.Trim.Length = 0 Then
            MsgBox("Inserire la Serial Key.", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If
        If Not ControllaProdotto(tbSK.Text.Trim) Then
            MsgBox("Errore nel controllo del numero di serie e della versione. " + mExMessage, MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If Not mEsiste Then
            MsgBox("Numero di serie inesistente.", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If mAttivato Then
            MsgBox("Numero di serie già attivato.", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If mVersione = "" Then
            MsgBox("Versione non valida", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If mProdotto = "" Then
            MsgBox("Prodotto non valido", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        ' Each group is trimmed before joining, so four 5-character groups give the required 20.
        ' The TextChanged handlers move focus at that group size.
        Dim PA As String = tbPA1.Text.Trim + tbPA2.Text.Trim + tbPA3.Text.Trim + tbPA4.Text.Trim
        If PA.Length <> 20 Then
            MsgBox("La password di attivazione deve essere di 20 caratteri", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If

        Dim Att As New cAttivazione
        Dim AK As String
        ' The password is upper-cased before key generation, so lower-case input gives the same
        ' key.
        AK = Att.GeneraChiaveAttivazione(tbSK.Text.Trim, PA.ToUpper, mProdotto, mVersione)
        lAK.Text = AK
        mCalcolata = True
    End Sub

    Private Sub fAttivazioneManuale_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If mCalcolata Then
            If MsgBox("L'attivazione non è stata registrata. Uscire comunque?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Attenzione") = MsgBoxResult.No Then
                e.Cancel = True
            End If
        End If
    End Sub

    Private Sub fAttivazioneManuale_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lAK.Text = ""
    End Sub

    ''' <summary>
    ''' Returns False only when opening the connection or querying fails. Whether the serial exists
    ''' and its activation state are reported through the fields instead. With several matching
    ''' rows, mEsiste becomes True if any row exists, and mAttivato becomes False if any row is
    ''' unactivated. In that case, the last unactivated row sets the licence and product.
    ''' </summary>
    Private Function ControllaProdotto(NumSerie As String) As Boolean
        Dim strSQL As String
        Dim Ris As Boolean = True
        mEsiste = False
        mAttivato = True
        Using MyDb As DbConnection = GetConnection(ConnStr)
            Try
                MyDb.Open()
            Catch ex As Exception
                mExMessage = ex.Message
                Ris = False
                Exit Function
            End Try
            Try
                Dim ds As New DataSet
                Dim adapter As DbDataAdapter = GetDataAdapter()
                ' Single quotes are doubled so the serial stays inside the SQL string literal.
                strSQL = "Select * from AttProdotti where NumSerie='" + NumSerie.Replace("'", "''") + "'"
                adapter.SelectCommand = GetCommand(strSQL, MyDb)
                adapter.Fill(ds, "Attiva")
                For Each dr As DataRow In ds.Tables("Attiva").Rows
                    mEsiste = True
                    ' A null Attivato makes CBool throw, which lands in the Catch and makes the
                    ' function return False.
                    If Not CBool(dr.Item("Attivato")) Then
                        mAttivato = False
                        mVersione = dr.Item("Licenza").ToString
                        mProdotto = dr.Item("Prodotto").ToString
                    End If
                Next
            Catch ex As Exception
                mExMessage = ex.Message
                Ris = False
                Exit Function
            End Try

        End Using
        Return Ris
    End Function
    ''' <summary>
    ''' Runs the same checks as bAK_Click up to the activation state, without computing a key.
    ''' </summary>
    Private Sub bControlla_Click(sender As Object, e As EventArgs) Handles bControlla.Click
        If tbSK.Text.Trim.Length = 0 Then
            MsgBox("Inserire la Serial Key.", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If

        If Not ControllaProdotto(tbSK.Text.Trim) Then
            MsgBox("Errore nel controllo del numero di serie. " + mExMessage, MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If Not mEsiste Then
            MsgBox("Numero di serie inesistente.", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        If mAttivato Then
            MsgBox("Numero di serie già attivato.", MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        MsgBox("Numero di serie corretto e da attivare.", MsgBoxStyle.Information, "Attiva Prodotto")
    End Sub

    ''' <summary>
    ''' Does not call ControllaProdotto and relies on the Attivato=0 filter inside
    ''' RegistraAttivazione.
    ''' </summary>
    Private Sub bReg_Click(sender As Object, e As EventArgs) Handles bReg.Click
        If tbSK.Text.Trim.Length = 0 Then
            MsgBox("Inserire la Serial Key.", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If

        If tbNome.Text.Trim.Length = 0 Then
            MsgBox("Inserire il campo Nome.", MsgBoxStyle.Information, "Attenzione")
            Exit Sub
        End If

        If Not RegistraAttivazione(tbSK.Text.Trim, tbNome.Text.Trim, tbAzienda.Text.Trim) Then
            MsgBox("Errore nella registrazione dell'attivazione. " + mExMessage, MsgBoxStyle.Exclamation, "Attenzione")
            Exit Sub
        End If

        MsgBox("Registrazione effettuata.", MsgBoxStyle.Information, "Attiva Prodotto")
        ' Clearing the flag lets the form close without the confirmation prompt.
        mCalcolata = False
    End Sub

    ''' <summary>
    ''' Returns True even when no unactivated row matches, because the loop then simply does not
    ''' run. On the first match, a single UPDATE runs, and the loop exits.
    ''' </summary>
    Private Function RegistraAttivazione(NumSerie As String, Nome As String, Azienda As String) As Boolean
        Dim strSQL As String
        Dim DataAtt As String = ""
        Dim Ris As Boolean = True
        Using MyDb As DbConnection = GetConnection(ConnStr)
            Try
                MyDb.Open()
            Catch ex As Exception
                mExMessage = ex.Message
                Ris = False
                Exit Function
            End Try
            Try
                Dim ds As New DataSet
                Dim adapter As DbDataAdapter = GetDataAdapter()
                strSQL = "Select * from AttProdotti where NumSerie='" + NumSerie.Replace("'", "''") + "' and Attivato=0"
                adapter.SelectCommand = GetCommand(strSQL, MyDb)
                adapter.Fill(ds, "Attiva")
                For Each dr As DataRow In ds.Tables("Attiva").Rows
                    ' The timestamp is written year, day, month, then 24-hour time. The Replace
                    ' turns any '.' time separator from the current culture into ':'.
                    DataAtt = Now.ToString("yyyy-dd-MM HH:mm:ss").Replace(".", ":")
                    ' Repeating Attivato=0 in the WHERE means a row activated since the SELECT is
                    ' left untouched. Every unactivated row with this serial gets the same name,
                    ' company and timestamp.
                    strSQL = "Update AttProdotti set Nome='" + Nome.Replace("'", "''") + "', Azienda='" + Azienda.Replace("'", "''") + "', Attivato=1, DataAttivazione='" + DataAtt + "' where NumSerie='" + NumSerie.Replace("'", "''") + "' and Attivato=0"
                    Dim comm As DbCommand = GetCommand(strSQL, MyDb)
                    comm.CommandType = CommandType.Text
                    comm.ExecuteNonQuery()
                    Exit For
                Next
            Catch ex As Exception
                mExMessage = ex.Message
                Ris = False
                Exit Function
            End Try

        End Using
        Return Ris
    End Function

    ''' <summary>
    ''' Typing a fifth character moves focus to the next group. tbPA4 has no such handler, so input
    ''' simply stays there.
    ''' </summary>
    Private Sub tbPA1_TextChanged(sender As Object, e As EventArgs) Handles tbPA1.TextChanged
        If tbPA1.Text.Length = 5 Then
            tbPA2.Focus()
        End If
    End Sub

    Private Sub tbPA3_TextChanged(sender As Object, e As EventArgs) Handles tbPA3.TextChanged
        If tbPA3.Text.Length = 5 Then
            tbPA4.Focus()
        End If
    End Sub

    Private Sub tbPA2_TextChanged(sender As Object, e As EventArgs) Handles tbPA2.TextChanged
        If tbPA2.Text.Length = 5 Then
            tbPA3.Focus()
        End If
    End Sub
End Class
