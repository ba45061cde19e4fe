Namespace Nodes
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class NodeWindow
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(NodeWindow))
        Me.pctHeader = New System.Windows.Forms.PictureBox()
        Me.pctLogo = New System.Windows.Forms.PictureBox()
        Me.lblHeader = New System.Windows.Forms.Label()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'pctHeader
        '
        Me.pctHeader.Image = Global.CALRAVEL.My.Resources.Resources.ButtonInterface32
        Me.pctHeader.Location = New System.Drawing.Point(164, 12)
        Me.pctHeader.Name = "pctHeader"
        Me.pctHeader.Size = New System.Drawing.Size(32, 32)
        Me.pctHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pctHeader.TabIndex = 3
        Me.pctHeader.TabStop = False
        '
        'pctLogo
        '
        Me.pctLogo.Image = Global.CALRAVEL.My.Resources.Resources.LeftWizardplusLogo
        Me.pctLogo.Location = New System.Drawing.Point(-2, 0)
        Me.pctLogo.Name = "pctLogo"
        Me.pctLogo.Size = New System.Drawing.Size(160, 317)
        Me.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pctLogo.TabIndex = 2
        Me.pctLogo.TabStop = False
        '
        'lblHeader
        '
        Me.lblHeader.AutoSize = True
        Me.lblHeader.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.Location = New System.Drawing.Point(202, 21)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(51, 13)
        Me.lblHeader.TabIndex = 4
        Me.lblHeader.Text = "Device"
        '
        'DeviceWindow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(573, 316)
        Me.Controls.Add(Me.lblHeader)
        Me.Controls.Add(Me.pctHeader)
        Me.Controls.Add(Me.pctLogo)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DeviceWindow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DeviceWindow"
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents pctLogo As System.Windows.Forms.PictureBox
    Protected WithEvents lblHeader As System.Windows.Forms.Label
    Protected WithEvents pctHeader As System.Windows.Forms.PictureBox

End Class
End Namespace
