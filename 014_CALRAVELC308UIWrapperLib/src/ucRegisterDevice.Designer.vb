<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucRegisterDevice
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
    'Non modificarla nell'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.bRegKey = New System.Windows.Forms.Button()
        Me.lRegisterStatus = New System.Windows.Forms.Label()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.lSerialNumberReg = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'bRegKey
        '
        Me.bRegKey.Location = New System.Drawing.Point(93, 144)
        Me.bRegKey.Name = "bRegKey"
        Me.bRegKey.Size = New System.Drawing.Size(228, 23)
        Me.bRegKey.TabIndex = 22
        Me.bRegKey.Text = "Register Device"
        Me.bRegKey.UseVisualStyleBackColor = True
        '
        'lRegisterStatus
        '
        Me.lRegisterStatus.AutoSize = True
        Me.lRegisterStatus.ForeColor = System.Drawing.Color.Red
        Me.lRegisterStatus.Location = New System.Drawing.Point(123, 97)
        Me.lRegisterStatus.Name = "lRegisterStatus"
        Me.lRegisterStatus.Size = New System.Drawing.Size(168, 13)
        Me.lRegisterStatus.TabIndex = 24
        Me.lRegisterStatus.Text = "This device is not registered"
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(76, 56)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(94, 13)
        Me.Label18.TabIndex = 21
        Me.Label18.Text = "Serial Number:"
        '
        'lSerialNumberReg
        '
        Me.lSerialNumberReg.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lSerialNumberReg.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.lSerialNumberReg.Location = New System.Drawing.Point(176, 56)
        Me.lSerialNumberReg.Name = "lSerialNumberReg"
        Me.lSerialNumberReg.ReadOnly = True
        Me.lSerialNumberReg.Size = New System.Drawing.Size(169, 14)
        Me.lSerialNumberReg.TabIndex = 30
        Me.lSerialNumberReg.Text = "updating..."
        '
        'ucRegisterDevice
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lSerialNumberReg)
        Me.Controls.Add(Me.bRegKey)
        Me.Controls.Add(Me.lRegisterStatus)
        Me.Controls.Add(Me.Label18)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Margin = New System.Windows.Forms.Padding(0)
        Me.Name = "ucRegisterDevice"
        Me.Size = New System.Drawing.Size(405, 236)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents bRegKey As Button
    Friend WithEvents lRegisterStatus As Label
    Friend WithEvents Label18 As Label
    Friend WithEvents lSerialNumberReg As TextBox
End Class
