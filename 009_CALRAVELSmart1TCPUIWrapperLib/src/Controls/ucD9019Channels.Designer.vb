Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucD9019Channels
    Inherits System.Windows.Forms.UserControl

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
        Me.dgwChannels = New System.Windows.Forms.DataGridView()
        Me.Channel = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ChName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.DeviceType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ST = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SensNumb = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.UM = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgwChannels
        '
        Me.dgwChannels.AllowUserToAddRows = False
        Me.dgwChannels.AllowUserToDeleteRows = False
        Me.dgwChannels.AllowUserToResizeColumns = False
        Me.dgwChannels.AllowUserToResizeRows = False
        Me.dgwChannels.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.dgwChannels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgwChannels.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.Channel, Me.ChName, Me.DeviceType, Me.ST, Me.SensNumb, Me.UM})
        Me.dgwChannels.Location = New System.Drawing.Point(14, 15)
        Me.dgwChannels.MultiSelect = False
        Me.dgwChannels.Name = "dgwChannels"
        Me.dgwChannels.ReadOnly = True
        Me.dgwChannels.RowHeadersVisible = False
        Me.dgwChannels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect
        Me.dgwChannels.Size = New System.Drawing.Size(501, 275)
        Me.dgwChannels.TabIndex = 40
        '
        'Channel
        '
        Me.Channel.HeaderText = "Ch."
        Me.Channel.Name = "Channel"
        Me.Channel.ReadOnly = True
        Me.Channel.Width = 40
        '
        'ChName
        '
        Me.ChName.HeaderText = "Channel Name"
        Me.ChName.Name = "ChName"
        Me.ChName.ReadOnly = True
        Me.ChName.Width = 120
        '
        'DeviceType
        '
        Me.DeviceType.HeaderText = "Sensor Type"
        Me.DeviceType.Name = "DeviceType"
        Me.DeviceType.ReadOnly = True
        Me.DeviceType.Width = 120
        '
        'ST
        '
        Me.ST.HeaderText = "Samp. Time"
        Me.ST.Name = "ST"
        Me.ST.ReadOnly = True
        '
        'SensNumb
        '
        Me.SensNumb.HeaderText = "Address"
        Me.SensNumb.Name = "SensNumb"
        Me.SensNumb.ReadOnly = True
        Me.SensNumb.Width = 60
        '
        'UM
        '
        Me.UM.HeaderText = "U.M."
        Me.UM.Name = "UM"
        Me.UM.ReadOnly = True
        Me.UM.Width = 50
        '
        'ucD9019Channels
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.dgwChannels)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.Name = "ucD9019Channels"
        Me.Size = New System.Drawing.Size(530, 304)
        CType(Me.dgwChannels, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents dgwChannels As System.Windows.Forms.DataGridView
    Friend WithEvents Channel As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ChName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents DeviceType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ST As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SensNumb As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents UM As System.Windows.Forms.DataGridViewTextBoxColumn

End Class
End Namespace
