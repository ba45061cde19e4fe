''' <summary>
''' Base window for editing a collection: it routes each toolbar button and menu item to an
''' overridable hook, so a derived form supplies the behaviour for New, Edit, Delete, Copy, Save,
''' Import, Export, XML Import/Export and Exit. A button and a menu item for the same action both
''' call the same hook, so an override covers both. Public properties write straight to the controls
''' to set tooltips, the menu caption and the visibility of optional action groups. Load and
''' FormClosing are forwarded to BaseFormLoad and BaseFormClosing, so subclasses override those
''' instead of handling the events.
''' </summary>
Public Class fBaseColl

    ''' <summary>
    ''' Has no backing field: it reads and writes MyToolStripMenuItem.Text directly, so the value is
    ''' always what the menu currently shows.
    ''' </summary>
    Public Property MenuText() As String
        Get
            Return Me.MyToolStripMenuItem.Text
        End Get
        Set(ByVal value As String)
            Me.MyToolStripMenuItem.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Each tooltip property wraps one toolbar button's ToolTipText. Only the button is affected,
    ''' not the matching menu item.
    ''' </summary>
    Public Property NuovoToolTip() As String
        Get
            Return Me.NuovoToolStripButton.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.NuovoToolStripButton.ToolTipText = value
        End Set
    End Property

    ''' <summary>
    ''' ToolStripButton1 is the button whose click runs Modifica, so this sets the edit button's
    ''' tooltip despite the generic control name.
    ''' </summary>
    Public Property ModificaToolTip() As String
        Get
            Return Me.ToolStripButton1.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.ToolStripButton1.ToolTipText = value
        End Set
    End Property

    Public Property CopiaToolTip() As String
        Get
            Return Me.CopiaToolStripButton.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.CopiaToolStripButton.ToolTipText = value
        End Set
    End Property

    ''' <summary>
    ''' ToolStripButton2 is the button wired to Elimina.
    ''' </summary>
    Public Property EliminaToolTip() As String
        Get
            Return Me.ToolStripButton2.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.ToolStripButton2.ToolTipText = value
        End Set
    End Property

    Public Property SalvaToolTip() As String
        Get
            Return Me.SalvaToolStripButton.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.SalvaToolStripButton.ToolTipText = value
        End Set
    End Property

    Public Property ImportaToolTip() As String
        Get
            Return Me.tsbImport.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.tsbImport.ToolTipText = value
        End Set
    End Property

    Public Property EsportaToolTip() As String
        Get
            Return Me.tsbExport.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.tsbExport.ToolTipText = value
        End Set
    End Property

    Public Property ImportaXMLToolTip() As String
        Get
            Return Me.tsbImportXML.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.tsbImportXML.ToolTipText = value
        End Set
    End Property

    Public Property EsportaXMLToolTip() As String
        Get
            Return Me.tsbExportXML.ToolTipText
        End Get
        Set(ByVal value As String)
            Me.tsbExportXML.ToolTipText = value
        End Set
    End Property

    ''' <summary>
    ''' The setter changes the button and the menu item together so both entry points stay in step.
    ''' The getter reads only the button, so a change made to the menu item elsewhere is not
    ''' reported.
    ''' </summary>
    Public Property CopiaVisible() As Boolean
        Get
            Return Me.CopiaToolStripButton.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.CopiaToolStripButton.Visible = value
            Me.CopiaToolStripMenuItem.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Hides or shows the whole plain Import/Export group: two buttons, the toolbar separator, two
    ''' menu items and the menu separator. Both separators are included so no stray divider is left
    ''' when the group is hidden. The getter reflects only tsbExport.
    ''' </summary>
    Public Property ImportExportVisible() As Boolean
        Get
            Return Me.tsbExport.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.tsbExport.Visible = value
            Me.tsbImport.Visible = value
            Me.tssImportExport.Visible = value
            Me.tsmiImporta.Visible = value
            Me.tsmiEsporta.Visible = value
            Me.mssImportExport.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Same grouping as ImportExportVisible, for the XML buttons, menu items and separators. The
    ''' getter reads tsbExportXML alone.
    ''' </summary>
    Public Property ImportExportXMLVisible() As Boolean
        Get
            Return Me.tsbExportXML.Visible
        End Get
        Set(ByVal value As Boolean)
            Me.tsbExportXML.Visible = value
            Me.tsbImportXML.Visible = value
            Me.tssImportExportXML.Visible = value
            Me.tsmiImportaXML.Visible = value
            Me.tsmiEsportaXML.Visible = value
            Me.mssImportExportXML.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' The action hooks are empty in the base class, so an action a subclass does not override does
    ''' nothing when clicked. The click's EventArgs are passed through unchanged.
    ''' </summary>
    Protected Overridable Sub Nuovo(ByVal e As System.EventArgs)
        'Solo quanto deve essere implementato
    End Sub
    Protected Overridable Sub Modifica(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Elimina(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Copia(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Salva(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Importa(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub Esporta(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub ImportaXML(ByVal e As System.EventArgs)

    End Sub
    Protected Overridable Sub EsportaXML(ByVal e As System.EventArgs)

    End Sub
    ''' <summary>
    ''' The only hook with a default: it closes the form. That raises FormClosing and therefore
    ''' BaseFormClosing, where an override can set e.Cancel to keep the window open.
    ''' </summary>
    Protected Overridable Sub Esci(ByVal e As System.EventArgs)
        Me.Close()
    End Sub
    ''' <summary>
    ''' The click handlers below hold no logic. Each one only forwards to its hook, so behaviour
    ''' changes belong in the overrides, not here.
    ''' </summary>
    Private Sub NuovoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NuovoToolStripMenuItem.Click
        Call Nuovo(e)
    End Sub
    Private Sub ModificaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModificaToolStripMenuItem.Click
        Call Modifica(e)
    End Sub
    Private Sub EliminaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EliminaToolStripMenuItem.Click
        Call Elimina(e)
    End Sub
    Private Sub NuovoToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles NuovoToolStripButton.Click
        Call Nuovo(e)
    End Sub
    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        Call Modifica(e)
    End Sub
    Private Sub ToolStripButton2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton2.Click
        Call Elimina(e)
    End Sub
    Private Sub SalvaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalvaToolStripMenuItem.Click
        Call Salva(e)
    End Sub
    Private Sub EsciToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EsciToolStripMenuItem.Click
        Call Esci(e)
    End Sub
    ''' <summary>
    ''' Passes the FormClosingEventArgs itself, so an override of BaseFormClosing can read
    ''' CloseReason or cancel the close. This applies both to Exit and to closing the window another
    ''' way.
    ''' </summary>
    Private Sub fBaseColl_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Call BaseFormClosing(e)
    End Sub
    ''' <summary>
    ''' Runs once when the form loads. Derived forms put their setup, such as hiding action groups
    ''' or filling data, in BaseFormLoad.
    ''' </summary>
    Private Sub fBaseColl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call BaseFormLoad(e)
    End Sub

    Protected Overridable Sub BaseFormClosing(ByVal e As System.Windows.Forms.FormClosingEventArgs)

    End Sub
    Protected Overridable Sub BaseFormLoad(ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Returns the status label control itself rather than its text, so callers can set Text or
    ''' other properties directly.
    ''' </summary>
    Public Function StatusLabel() As ToolStripStatusLabel
        Return Me.sl
    End Function

    Private Sub SalvaToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalvaToolStripButton.Click
        Call Salva(e)
    End Sub

    Private Sub CopiaToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiaToolStripMenuItem.Click
        Call Copia(e)
    End Sub

    Private Sub CopiaToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CopiaToolStripButton.Click
        Call Copia(e)
    End Sub

    Private Sub tsbImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbImport.Click
        Call Importa(e)
    End Sub

    Private Sub tsbExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsbExport.Click
        Call Esporta(e)
    End Sub

    Private Sub tsmiImporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiImporta.Click
        Call Importa(e)
    End Sub

    Private Sub tsmiEsporta_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tsmiEsporta.Click
        Call Esporta(e)
    End Sub

    ''' <summary>
    ''' The XML handlers call their hooks without the Call keyword. The effect is the same as in the
    ''' handlers above.
    ''' </summary>
    Private Sub tsbImportXML_Click(sender As Object, e As EventArgs) Handles tsbImportXML.Click
        ImportaXML(e)
    End Sub

    Private Sub tsbExportXML_Click(sender As Object, e As EventArgs) Handles tsbExportXML.Click
        EsportaXML(e)
    End Sub

    Private Sub tsmiImportaXML_Click(sender As Object, e As EventArgs) Handles tsmiImportaXML.Click
        ImportaXML(e)
    End Sub

    Private Sub tsmiEsportaXML_Click(sender As Object, e As EventArgs) Handles tsmiEsportaXML.Click
        EsportaXML(e)
    End Sub
End Class
