Namespace Controls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucManufacturer
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        uctManufacturer1 = New CALRAVEL.Controls.uctManufacturer()
        SuspendLayout()
        ' 
        ' uctManufacturer1
        ' 
        uctManufacturer1.BackColor = Color.White
        uctManufacturer1.Location = New Point(127, 70)
        uctManufacturer1.MFFirmwareVersion = ""
        uctManufacturer1.MFSerialNumber = ""
        uctManufacturer1.Name = "uctManufacturer1"
        uctManufacturer1.Size = New Size(250, 109)
        uctManufacturer1.TabIndex = 5
        ' 
        ' ucManufacturer
        ' 
        AutoScaleDimensions = New SizeF(7F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        Controls.Add(uctManufacturer1)
        Font = New Font("Verdana", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        Name = "ucManufacturer"
        Size = New Size(530, 291)
        ResumeLayout(False)
    End Sub

    Public WithEvents uctManufacturer1 As CALRAVEL.Controls.uctManufacturer

End Class
End Namespace
