Imports System.Windows.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class fSM1TCPD9018
    Inherits CALRAVEL.Nodes.Devices.DeviceWindowPlus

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
        Me.lMicResCountTit = New System.Windows.Forms.Label()
        Me.lMicResCount = New System.Windows.Forms.Label()
        Me.lResTimCount = New System.Windows.Forms.Label()
        Me.lResTimCountTit = New System.Windows.Forms.Label()
        Me.lResTimMinsTit = New System.Windows.Forms.Label()
        Me.nusResTimMins = New System.Windows.Forms.NumericUpDown()
        Me.bSetTimeout = New System.Windows.Forms.Button()
        Me.bResetTimeoutCount = New System.Windows.Forms.Button()
        Me.bResetCount = New System.Windows.Forms.Button()
        Me.ctlTabs.SuspendLayout()
        Me.tpInfo.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.ctlPPManufacturer.SuspendLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nusResTimMins, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'ctlPPManufacturer
        '
        Me.ctlPPManufacturer.Controls.Add(Me.bResetCount)
        Me.ctlPPManufacturer.Controls.Add(Me.bResetTimeoutCount)
        Me.ctlPPManufacturer.Controls.Add(Me.bSetTimeout)
        Me.ctlPPManufacturer.Controls.Add(Me.nusResTimMins)
        Me.ctlPPManufacturer.Controls.Add(Me.lResTimMinsTit)
        Me.ctlPPManufacturer.Controls.Add(Me.lResTimCountTit)
        Me.ctlPPManufacturer.Controls.Add(Me.lResTimCount)
        Me.ctlPPManufacturer.Controls.Add(Me.lMicResCount)
        Me.ctlPPManufacturer.Controls.Add(Me.lMicResCountTit)
        '
        'lMicResCountTit
        '
        Me.lMicResCountTit.AutoSize = True
        Me.lMicResCountTit.Location = New System.Drawing.Point(52, 151)
        Me.lMicResCountTit.Name = "lMicResCountTit"
        Me.lMicResCountTit.Size = New System.Drawing.Size(128, 13)
        Me.lMicResCountTit.TabIndex = 4
        Me.lMicResCountTit.Text = "Micro Reset Counter:"
        '
        'lMicResCount
        '
        Me.lMicResCount.AutoSize = True
        Me.lMicResCount.Location = New System.Drawing.Point(186, 151)
        Me.lMicResCount.Name = "lMicResCount"
        Me.lMicResCount.Size = New System.Drawing.Size(14, 13)
        Me.lMicResCount.TabIndex = 5
        Me.lMicResCount.Text = "0"
        '
        'lResTimCount
        '
        Me.lResTimCount.AutoSize = True
        Me.lResTimCount.Location = New System.Drawing.Point(186, 179)
        Me.lResTimCount.Name = "lResTimCount"
        Me.lResTimCount.Size = New System.Drawing.Size(14, 13)
        Me.lResTimCount.TabIndex = 7
        Me.lResTimCount.Text = "0"
        '
        'lResTimCountTit
        '
        Me.lResTimCountTit.AutoSize = True
        Me.lResTimCountTit.Location = New System.Drawing.Point(36, 179)
        Me.lResTimCountTit.Name = "lResTimCountTit"
        Me.lResTimCountTit.Size = New System.Drawing.Size(144, 13)
        Me.lResTimCountTit.TabIndex = 6
        Me.lResTimCountTit.Text = "Reset Timeout Counter:"
        '
        'lResTimMinsTit
        '
        Me.lResTimMinsTit.AutoSize = True
        Me.lResTimMinsTit.Location = New System.Drawing.Point(47, 206)
        Me.lResTimMinsTit.Name = "lResTimMinsTit"
        Me.lResTimMinsTit.Size = New System.Drawing.Size(133, 13)
        Me.lResTimMinsTit.TabIndex = 8
        Me.lResTimMinsTit.Text = "Reset Timeout (Mins):"
        '
        'nusResTimMins
        '
        Me.nusResTimMins.Location = New System.Drawing.Point(186, 204)
        Me.nusResTimMins.Maximum = New Decimal(New Integer() {65535, 0, 0, 0})
        Me.nusResTimMins.Name = "nusResTimMins"
        Me.nusResTimMins.Size = New System.Drawing.Size(80, 21)
        Me.nusResTimMins.TabIndex = 9
        '
        'bSetTimeout
        '
        Me.bSetTimeout.Location = New System.Drawing.Point(272, 202)
        Me.bSetTimeout.Name = "bSetTimeout"
        Me.bSetTimeout.Size = New System.Drawing.Size(60, 23)
        Me.bSetTimeout.TabIndex = 10
        Me.bSetTimeout.Text = "Set"
        Me.bSetTimeout.UseVisualStyleBackColor = True
        '
        'bResetTimeoutCount
        '
        Me.bResetTimeoutCount.Location = New System.Drawing.Point(272, 174)
        Me.bResetTimeoutCount.Name = "bResetTimeoutCount"
        Me.bResetTimeoutCount.Size = New System.Drawing.Size(60, 23)
        Me.bResetTimeoutCount.TabIndex = 11
        Me.bResetTimeoutCount.Text = "Reset"
        Me.bResetTimeoutCount.UseVisualStyleBackColor = True
        '
        'bResetCount
        '
        Me.bResetCount.Location = New System.Drawing.Point(272, 146)
        Me.bResetCount.Name = "bResetCount"
        Me.bResetCount.Size = New System.Drawing.Size(60, 23)
        Me.bResetCount.TabIndex = 12
        Me.bResetCount.Text = "Reset"
        Me.bResetCount.UseVisualStyleBackColor = True
        '
        'fSM1TCPD9018
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(573, 316)
        Me.Name = "fSM1TCPD9018"
        Me.Text = "fSM1TCPD9018"
        Me.ctlTabs.ResumeLayout(False)
        Me.tpInfo.ResumeLayout(False)
        Me.Panel3.ResumeLayout(False)
        Me.ctlPPManufacturer.ResumeLayout(False)
        Me.ctlPPManufacturer.PerformLayout()
        CType(Me.pctHeader, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pctLogo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nusResTimMins, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lMicResCountTit As System.Windows.Forms.Label
    Friend WithEvents lMicResCount As System.Windows.Forms.Label
    Friend WithEvents lResTimCountTit As System.Windows.Forms.Label
    Friend WithEvents lResTimCount As System.Windows.Forms.Label
    Friend WithEvents nusResTimMins As System.Windows.Forms.NumericUpDown
    Friend WithEvents lResTimMinsTit As System.Windows.Forms.Label
    Friend WithEvents bResetCount As System.Windows.Forms.Button
    Friend WithEvents bResetTimeoutCount As System.Windows.Forms.Button
    Friend WithEvents bSetTimeout As System.Windows.Forms.Button
End Class
