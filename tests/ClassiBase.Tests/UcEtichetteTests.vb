Imports System.Reflection
Imports OP = ClassiBase.cCustomLabel.OPERATORE_LABEL

<Collection("Postgres")>
Public Class UcEtichetteTests

    ''' <summary>
    ''' Runs before each test and empties the shared table.
    ''' </summary>
    Public Sub New(db As PostgresLabels)
        PostgresLabels.Esegui("DELETE FROM etichette")
    End Sub

    ''' <summary>
    ''' Calls a private click handler of the control with no sender. A wrong name makes GetMethod
    ''' return Nothing, and the call throws.
    ''' </summary>
    Private Shared Sub Clicca(uc As ucEtichette, handler As String)
        GetType(ucEtichette).GetMethod(handler, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(uc, {Nothing, EventArgs.Empty})
    End Sub

    ''' <summary>
    ''' Answers the control's next file dialog with the given file, as a user typing it and pressing the button.
    ''' </summary>
    Private Shared Sub RispondiDialogo(dlg As FileDialog, file As String)
        ' The dialog opens in the file's folder: Mono's default folder (the Desktop) may not exist.
        dlg.InitialDirectory = Path.GetDirectoryName(file)
        ' The timer keeps ticking inside the dialog's modal loop, so this method must be called
        ' before the click that opens the dialog.
        Dim t As New Timer With {.Interval = 200}

        AddHandler t.Tick, Sub()
                               Dim fdType As Type = GetType(FileDialog)
                               ' Reads private members of FileDialog by name. If they are absent,
                               ' GetField or GetMethod returns Nothing and the tick throws.
                               Dim combo = CType(fdType.GetField("fileNameComboBox", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dlg), ComboBox)
                               ' Until the dialog is shown, its file name box is missing or
                               ' hidden, and the tick waits for the next one.
                               If combo Is Nothing OrElse Not combo.Visible Then Exit Sub
                               ' Stopped first so the answer is given only once.
                               t.Stop()
                               combo.Text = file
                               fdType.GetMethod("OnClickOpenSaveButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dlg, {Nothing, EventArgs.Empty})
                           End Sub
        t.Start()
    End Sub

    ''' <summary>
    ''' Reads a non-public property of the control, such as SaveFileDialog1, to get its dialog.
    ''' </summary>
    Private Shared Function Dialogo(uc As ucEtichette, nome As String) As FileDialog
        Return CType(GetType(ucEtichette).GetProperty(nome, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(uc), FileDialog)
    End Function

    <Fact>
    Public Sub Elimina_LabelNotYetSaved_SaveSucceeds()
        Dim lista As cListaLabel = PostgresLabels.NuovaLista()
        Dim uc As New ucEtichette With {.ListaEtichette = lista}
        ' CreateControl builds the control's handles without a form.
        uc.CreateControl()
        lista.Inserisci(EtichetteTests.Lab(1, "Nuova", OP.OL_UGUALE, 1), True)
        ' The label is inserted after the list is bound, so the grid is refreshed to show it.
        uc.RefreshGrid()
        CType(uc.Controls.Find("dgwEtichette", True)(0), DataGridView).Rows(0).Selected = True
        Clicca(uc, "bElimina_Click")
        Assert.Empty(lista.Tipi)
        ' Deleting a label that was only queued must still leave a save that succeeds.
        Assert.True(lista.SalvaDati(), lista.ExMessage)
    End Sub

    <Fact>
    Public Sub Modifica_SecondLabel_ThenElimina_RemovesTheEditedOne()
        Dim lista As cListaLabel = PostgresLabels.NuovaLista()
        lista.Inserisci(EtichetteTests.Lab(1, "Basso", OP.OL_UGUALE, 5), True)
        lista.Inserisci(EtichetteTests.Lab(2, "Alto", OP.OL_MAGGIORE_UGUALE, 10, OP.OL_MINORE, 20), True)
        ' The control sits in a shown form so the grid can hold a current cell.
        Using f As New Form
            Dim uc As New ucEtichette With {.ListaEtichette = lista, .Dock = DockStyle.Fill}
            f.Controls.Add(uc)
            f.Show()
            uc.RefreshGrid()
            Dim griglia As DataGridView = CType(uc.Controls.Find("dgwEtichette", True)(0), DataGridView)
            ' The second row, key 2, is made current, so both edit and delete act on it.
            griglia.CurrentCell = griglia.Rows(1).Cells(0)
            ' The edit dialog is answered as a user renaming the label and pressing OK.
            Dim t As New Timer With {.Interval = 200}
            ' Answers the fNuovaEtichetta dialog that bModifica opens, renaming the label and
            ' pressing OK.
            AddHandler t.Tick, Sub()
                                   Dim dlg As fNuovaEtichetta = Application.OpenForms.OfType(Of fNuovaEtichetta)().FirstOrDefault()
                                   If dlg Is Nothing OrElse Not dlg.Visible Then Exit Sub
                                   t.Stop()
                                   dlg.Controls.Find("tbNome", True)(0).Text = "Altissimo"
                                   CType(dlg.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                               End Sub
            t.Start()
            ' Returns once the dialog is closed, with the rename applied to key 2.
            Clicca(uc, "bModifica_Click")
            Assert.Equal("Altissimo", lista.Tipi(2).Nome)
            Clicca(uc, "bElimina_Click")
            Assert.Equal({"Basso"}, lista.Tipi.Values.Select(Function(l) l.Nome).ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub Csv_ExportThenImport_SameLabels_SavedOverStoredOnes()
        Dim lista As cListaLabel = PostgresLabels.NuovaLista()
        lista.Inserisci(EtichetteTests.Lab(1, "Basso", OP.OL_MINORE, 10.5), True)
        lista.Inserisci(EtichetteTests.Lab(2, "Alto", OP.OL_MAGGIORE_UGUALE, 10.5, OP.OL_MINORE_UGUALE, 99), True)
        ' The labels are saved and reloaded so both are stored rows before the export.
        Assert.True(lista.SalvaDati(), lista.ExMessage)
        Assert.True(lista.CaricaDati(), lista.ExMessage)

        Dim uc As New ucEtichette With {.ListaEtichette = lista}
        uc.CreateControl()
        ' A fresh GUID in the name keeps the file apart from any other run.
        Dim csv As String = Path.Combine(Path.GetTempPath(), "etichette_" & Guid.NewGuid().ToString("N") & ".csv")
        RispondiDialogo(Dialogo(uc, "SaveFileDialog1"), csv)
        Clicca(uc, "bEsporta_Click")
        ' The export writes a header row first.
        Assert.StartsWith("ID;NOME;OP.1;VAL.1;OP.2;VAL.2", IO.File.ReadAllText(csv))

        Dim altra As cListaLabel = PostgresLabels.NuovaLista()
        Assert.True(altra.CaricaDati(), altra.ExMessage)
        ' The control is pointed at a second list loaded from the same rows, so the import lands
        ' on labels that are already stored.
        uc.ListaEtichette = altra
        RispondiDialogo(Dialogo(uc, "OpenFileDialog1"), csv)
        Clicca(uc, "bImporta_Click")
        Assert.True(altra.SalvaDati(), altra.ExMessage)
        IO.File.Delete(csv)

        Dim riletta As cListaLabel = PostgresLabels.NuovaLista()
        Assert.True(riletta.CaricaDati(), riletta.ExMessage)
        ' After saving and reloading, the same two keys remain, with limits 10.5 and 99 and the
        ' second operator kept. 3 is below 10.5, so it is labelled Basso.
        Assert.Equal({1, 2}, riletta.Tipi.Keys.ToArray())
        Dim alto As cCustomLabel = riletta.Tipi(2)
        Assert.Equal({"Alto", "10.5", "99"}, {alto.Nome, alto.PrimoLimiteStr, alto.SecondoLimiteStr})
        Assert.Equal(OP.OL_MINORE_UGUALE, alto.SecondoOperatore)
        Assert.Equal("Basso", riletta.Etichetta(3))
    End Sub
End Class
