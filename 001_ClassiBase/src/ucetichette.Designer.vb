<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucEtichette
    Inherits System.Windows.Forms.UserControl

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbEt = New System.Windows.Forms.GroupBox()
        Me.bElimina = New System.Windows.Forms.Button()
        Me.bModifica = New System.Windows.Forms.Button()
        Me.bNuovo = New System.Windows.Forms.Button()
        Me.dgwEtichette = New System.Windows.Forms.DataGridView()
        Me.Column6 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column2 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column3 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column4 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Column5 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.bImporta = New System.Windows.Forms.Button()
        Me.bEsporta = New System.Windows.Forms.Button()
        Me.SaveFileDialog1 = New System.Windows.Forms.SaveFileDialog()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        Me.gbEt.SuspendLayout()
        CType(Me.dgwEtichette, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbEt
        '
        Me.gbEt.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbEt.Controls.Add(Me.bEsporta)
        Me.gbEt.Controls.Add(Me.bImporta)
        Me.gbEt.Controls.Add(Me.bElimina)
        Me.gbEt.Controls.Add(Me.bModifica)
        Me.gbEt.Controls.Add(Me.bNuovo)
        Me.gbEt.Controls.Add(Me.dgwEtichette)
        Me.gbEt.Location = New System.Drawing.Point(3, 3)
        Me.gbEt.Name = "gbEt"
        Me.gbEt.Size = New System.Drawing.Size(336, 229)
        Me.gbEt.TabIndex = 0
        Me.gbEt.TabStop = False
        Me.gbEt.Text = "Etichette Personalizzate"
        '
        'bElimina
        '
        Me.bElimina.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bElimina.Location = New System.Drawing.Point(126, 199)
        Me.bElimina.Name = "bElimina"
        Me.bElimina.Size = New System.Drawing.Size(58, 23)
        Me.bElimina.TabIndex = 3
        Me.bElimina.Text = "Elimina"
        Me.bElimina.UseVisualStyleBackColor = True
        '
        'bModifica
        '
        Me.bModifica.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bModifica.Location = New System.Drawing.Point(66, 199)
        Me.bModifica.Name = "bModifica"
        Me.bModifica.Size = New System.Drawing.Size(58, 23)
        Me.bModifica.TabIndex = 2
        Me.bModifica.Text = "Modifica"
        Me.bModifica.UseVisualStyleBackColor = True
        '
        'bNuovo
        '
        Me.bNuovo.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bNuovo.Location = New System.Drawing.Point(6, 199)
        Me.bNuovo.Name = "bNuovo"
        Me.bNuovo.Size = New System.Drawing.Size(58, 23)
        Me.bNuovo.TabIndex = 1
        Me.bNuovo.Text = "Nuovo"
        Me.bNuovo.UseVisualStyleBackColor = True
        '
        'dgwEtichette
        '
        Me.dgwEtichette.AllowUserToAddRows = False
        Me.dgwEtichette.AllowUserToDeleteRows = False
        Me.dgwEtichette.AllowUserToResizeRows = False
        Me.dgwEtichette.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgwEtichette.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwEtichette.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Column6, Me.Column1, Me.Column2, Me.Column3, Me.Column4, Me.Column5})
        Me.dgwEtichette.Location = New System.Drawing.Point(6, 19)
        Me.dgwEtichette.MultiSelect = False
        Me.dgwEtichette.Name = "dgwEtichette"
        Me.dgwEtichette.ReadOnly = True
        Me.dgwEtichette.RowHeadersVisible = False
        Me.dgwEtichette.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwEtichette.Size = New System.Drawing.Size(323, 174)
        Me.dgwEtichette.TabIndex = 0
        '
        'Column6
        '
        Me.Column6.HeaderText = "ID"
        Me.Column6.Name = "Column6"
        Me.Column6.ReadOnly = True
        Me.Column6.Width = 30
        '
        'Column1
        '
        Me.Column1.HeaderText = "Nome"
        Me.Column1.Name = "Column1"
        Me.Column1.ReadOnly = True
        Me.Column1.Width = 70
        '
        'Column2
        '
        Me.Column2.HeaderText = "Op.1"
        Me.Column2.Name = "Column2"
        Me.Column2.ReadOnly = True
        Me.Column2.Width = 50
        '
        'Column3
        '
        Me.Column3.HeaderText = "Val.1"
        Me.Column3.Name = "Column3"
        Me.Column3.ReadOnly = True
        Me.Column3.Width = 50
        '
        'Column4
        '
        Me.Column4.HeaderText = "Op.2"
        Me.Column4.Name = "Column4"
        Me.Column4.ReadOnly = True
        Me.Column4.Width = 50
        '
        'Column5
        '
        Me.Column5.HeaderText = "Val.2"
        Me.Column5.Name = "Column5"
        Me.Column5.ReadOnly = True
        Me.Column5.Width = 50
        '
        'bImporta
        '
        Me.bImporta.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bImporta.Location = New System.Drawing.Point(186, 199)
        Me.bImporta.Name = "bImporta"
        Me.bImporta.Size = New System.Drawing.Size(58, 23)
        Me.bImporta.TabIndex = 4
        Me.bImporta.Text = "Importa"
        Me.bImporta.UseVisualStyleBackColor = True
        '
        'bEsporta
        '
        Me.bEsporta.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bEsporta.Location = New System.Drawing.Point(246, 199)
        Me.bEsporta.Name = "bEsporta"
        Me.bEsporta.Size = New System.Drawing.Size(58, 23)
        Me.bEsporta.TabIndex = 5
        Me.bEsporta.Text = "Esporta"
        Me.bEsporta.UseVisualStyleBackColor = True
        '
        'SaveFileDialog1
        '
        Me.SaveFileDialog1.FileName = "CustomLabels"
        Me.SaveFileDialog1.Filter = "File CVS|*.csv"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "CustomLabels"
        Me.OpenFileDialog1.Filter = "File CVS|*.csv"
        '
        'ucEtichette
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbEt)
        Me.Name = "ucEtichette"
        Me.Size = New System.Drawing.Size(342, 235)
        Me.gbEt.ResumeLayout(False)
        CType(Me.dgwEtichette, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbEt As System.Windows.Forms.GroupBox
    Friend WithEvents dgwEtichette As System.Windows.Forms.DataGridView
    Friend WithEvents bElimina As System.Windows.Forms.Button
    Friend WithEvents bModifica As System.Windows.Forms.Button
    Friend WithEvents bNuovo As System.Windows.Forms.Button
    Friend WithEvents Column6 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column2 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column3 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column4 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Column5 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents bEsporta As System.Windows.Forms.Button
    Friend WithEvents bImporta As System.Windows.Forms.Button
    Friend WithEvents SaveFileDialog1 As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

End Class
