Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucD9019Manufacturer
    Inherits CALRAVEL.Controls.ucManufacturer

    'UserControl esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.nudSDMemDelTresh = New System.Windows.Forms.NumericUpDown()
        Me.nudSDMaxFileTresh = New System.Windows.Forms.NumericUpDown()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.bSet = New System.Windows.Forms.Button()
        CType(Me.nudSDMemDelTresh, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudSDMaxFileTresh, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'uctManufacturer1
        '
        Me.uctManufacturer1.Location = New System.Drawing.Point(280, 182)
        Me.uctManufacturer1.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(69, 46)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(198, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "SD Memory Delete Treshold (%):"
        '
        'nudSDMemDelTresh
        '
        Me.nudSDMemDelTresh.Location = New System.Drawing.Point(273, 44)
        Me.nudSDMemDelTresh.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSDMemDelTresh.Name = "nudSDMemDelTresh"
        Me.nudSDMemDelTresh.Size = New System.Drawing.Size(78, 21)
        Me.nudSDMemDelTresh.TabIndex = 7
        Me.nudSDMemDelTresh.Value = New Decimal(New Integer() {25, 0, 0, 0})
        '
        'nudSDMaxFileTresh
        '
        Me.nudSDMaxFileTresh.Location = New System.Drawing.Point(273, 71)
        Me.nudSDMaxFileTresh.Maximum = New Decimal(New Integer() {100000000, 0, 0, 0})
        Me.nudSDMaxFileTresh.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSDMaxFileTresh.Name = "nudSDMaxFileTresh"
        Me.nudSDMaxFileTresh.Size = New System.Drawing.Size(78, 21)
        Me.nudSDMaxFileTresh.TabIndex = 9
        Me.nudSDMaxFileTresh.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(89, 73)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(178, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "SD Max Files Delete Treshold:"
        '
        'bSet
        '
        Me.bSet.Location = New System.Drawing.Point(365, 56)
        Me.bSet.Name = "bSet"
        Me.bSet.Size = New System.Drawing.Size(75, 23)
        Me.bSet.TabIndex = 10
        Me.bSet.Text = "Set"
        Me.bSet.UseVisualStyleBackColor = True
        '
        'ucD9019Manufacturer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.bSet)
        Me.Controls.Add(Me.nudSDMaxFileTresh)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.nudSDMemDelTresh)
        Me.Controls.Add(Me.Label1)
        Me.Name = "ucD9019Manufacturer"
        Me.Controls.SetChildIndex(Me.uctManufacturer1, 0)
        Me.Controls.SetChildIndex(Me.Label1, 0)
        Me.Controls.SetChildIndex(Me.nudSDMemDelTresh, 0)
        Me.Controls.SetChildIndex(Me.Label2, 0)
        Me.Controls.SetChildIndex(Me.nudSDMaxFileTresh, 0)
        Me.Controls.SetChildIndex(Me.bSet, 0)
        CType(Me.nudSDMemDelTresh, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudSDMaxFileTresh, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nudSDMemDelTresh As System.Windows.Forms.NumericUpDown
    Friend WithEvents nudSDMaxFileTresh As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents bSet As System.Windows.Forms.Button

End Class
End Namespace
