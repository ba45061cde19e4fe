<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fInfoAttivazione
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(fInfoAttivazione))
        Me.lInfo = New System.Windows.Forms.Label()
        Me.bEsci = New System.Windows.Forms.Button()
        Me.bAttiva = New System.Windows.Forms.Button()
        Me.lNome = New System.Windows.Forms.Label()
        Me.lAzienda = New System.Windows.Forms.Label()
        Me.lLicenza = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lInfo
        '
        Me.lInfo.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lInfo.Location = New System.Drawing.Point(12, 110)
        Me.lInfo.Name = "lInfo"
        Me.lInfo.Size = New System.Drawing.Size(471, 44)
        Me.lInfo.TabIndex = 0
        Me.lInfo.Text = "L'attivazione di questo prodotto è già stata effettuata"
        Me.lInfo.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'bEsci
        '
        Me.bEsci.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.bEsci.Location = New System.Drawing.Point(16, 250)
        Me.bEsci.Name = "bEsci"
        Me.bEsci.Size = New System.Drawing.Size(75, 23)
        Me.bEsci.TabIndex = 1
        Me.bEsci.Text = "Continua"
        Me.bEsci.UseVisualStyleBackColor = True
        '
        'bAttiva
        '
        Me.bAttiva.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.bAttiva.Location = New System.Drawing.Point(371, 250)
        Me.bAttiva.Name = "bAttiva"
        Me.bAttiva.Size = New System.Drawing.Size(113, 23)
        Me.bAttiva.TabIndex = 2
        Me.bAttiva.Text = "Cambia Licenza"
        Me.bAttiva.UseVisualStyleBackColor = True
        '
        'lNome
        '
        Me.lNome.AutoSize = True
        Me.lNome.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lNome.Location = New System.Drawing.Point(138, 154)
        Me.lNome.Name = "lNome"
        Me.lNome.Size = New System.Drawing.Size(57, 13)
        Me.lNome.TabIndex = 4
        Me.lNome.Text = "Luca"
        '
        'lAzienda
        '
        Me.lAzienda.AutoSize = True
        Me.lAzienda.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lAzienda.Location = New System.Drawing.Point(138, 170)
        Me.lAzienda.Name = "lAzienda"
        Me.lAzienda.Size = New System.Drawing.Size(34, 13)
        Me.lAzienda.TabIndex = 5
        Me.lAzienda.Text = "Ralravik"
        '
        'lLicenza
        '
        Me.lLicenza.AutoSize = True
        Me.lLicenza.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lLicenza.Location = New System.Drawing.Point(138, 186)
        Me.lLicenza.Name = "lLicenza"
        Me.lLicenza.Size = New System.Drawing.Size(63, 13)
        Me.lLicenza.TabIndex = 6
        Me.lLicenza.Text = "Licenza: LT"
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.SystemColors.Control
        Me.PictureBox1.Image = Global.AttivazioneProdotti.My.Resources.Resources.Logo1
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(496, 66)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'fInfoAttivazione
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(496, 285)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lLicenza)
        Me.Controls.Add(Me.lAzienda)
        Me.Controls.Add(Me.lNome)
        Me.Controls.Add(Me.bAttiva)
        Me.Controls.Add(Me.bEsci)
        Me.Controls.Add(Me.lInfo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(504, 319)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(504, 319)
        Me.Name = "fInfoAttivazione"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Info Attivazione"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lInfo As System.Windows.Forms.Label
    Friend WithEvents bEsci As System.Windows.Forms.Button
    Friend WithEvents bAttiva As System.Windows.Forms.Button
    Friend WithEvents lNome As System.Windows.Forms.Label
    Friend WithEvents lAzienda As System.Windows.Forms.Label
    Friend WithEvents lLicenza As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
