<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSM1TCPD9019
    Inherits CALRAVEL.Nodes.Devices.DeviceWindow2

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
        Me.pData.SuspendLayout()
        Me.pBody.SuspendLayout()
        Me.SuspendLayout()
        '
        'pData
        '
        Me.pData.Controls.SetChildIndex(Me.ucLog, 0)
        '
        'tvMenu
        '
        Me.tvMenu.LineColor = System.Drawing.Color.Black
        '
        'fSM1TCPD9019
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(691, 398)
        Me.Name = "fSM1TCPD9019"
        Me.Text = "fSM1TCPD9019"
        Me.pData.ResumeLayout(False)
        Me.pBody.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
