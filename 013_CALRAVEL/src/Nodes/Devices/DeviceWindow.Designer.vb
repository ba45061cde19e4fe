Namespace Nodes.Devices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceWindow
	Inherits System.Windows.Forms.Form

	'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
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

	Private components As System.ComponentModel.IContainer

	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceWindow))
		Me.lblHeader = New System.Windows.Forms.Label()
		Me.pctHeader = New System.Windows.Forms.PictureBox()
		Me.pctLogo = New System.Windows.Forms.PictureBox()
		CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
		Me.SuspendLayout()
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
		'pctHeader
		'
		Me.pctHeader.Image = My.Resources.Resources.ButtonInterface32.ToBitmap
		Me.pctHeader.Location = New System.Drawing.Point(164, 12)
		Me.pctHeader.Name = "pctHeader"
		Me.pctHeader.Size = New System.Drawing.Size(32, 32)
		Me.pctHeader.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pctHeader.TabIndex = 3
		Me.pctHeader.TabStop = False
		'
		'pctLogo
		'
		Me.pctLogo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
		Me.pctLogo.Image = Global.CALRAVEL.My.Resources.Resources.LeftWizardplusLogo
		Me.pctLogo.Location = New System.Drawing.Point(-2, 0)
		Me.pctLogo.Name = "pctLogo"
		Me.pctLogo.Size = New System.Drawing.Size(160, 317)
		Me.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
		Me.pctLogo.TabIndex = 2
		Me.pctLogo.TabStop = False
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

	Protected WithEvents lblHeader As System.Windows.Forms.Label
	Protected WithEvents pctHeader As System.Windows.Forms.PictureBox
	Protected WithEvents pctLogo As PictureBox
End Class
End Namespace
