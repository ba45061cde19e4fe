Namespace Nodes.Devices
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DeviceWindow2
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DeviceWindow2))
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(_strLogin)
        Me.pHeader = New System.Windows.Forms.Panel()
        Me.pLabels = New System.Windows.Forms.Panel()
        Me.lblHeader = New System.Windows.Forms.Label()
        Me.lRalravik = New System.Windows.Forms.Label()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.pBody = New System.Windows.Forms.Panel()
        Me.pData = New System.Windows.Forms.Panel()
        Me.ucLog = New CALRAVEL.Controls.ucLogin()
        Me.tvMenu = New System.Windows.Forms.TreeView()
        Me.pHeader.SuspendLayout()
        Me.pLabels.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pBody.SuspendLayout()
        Me.pData.SuspendLayout()
        Me.SuspendLayout()
        '
        'pHeader
        '
        Me.pHeader.Controls.Add(Me.pLabels)
        Me.pHeader.Controls.Add(Me.PictureBox1)
        Me.pHeader.Dock = System.Windows.Forms.DockStyle.Top
        Me.pHeader.Location = New System.Drawing.Point(0, 0)
        Me.pHeader.Name = "pHeader"
        Me.pHeader.Size = New System.Drawing.Size(691, 106)
        Me.pHeader.TabIndex = 0
        '
        'pLabels
        '
        Me.pLabels.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.pLabels.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.pLabels.Controls.Add(Me.lblHeader)
        Me.pLabels.Controls.Add(Me.lRalravik)
        Me.pLabels.Location = New System.Drawing.Point(0, 79)
        Me.pLabels.Name = "pLabels"
        Me.pLabels.Size = New System.Drawing.Size(691, 22)
        Me.pLabels.TabIndex = 1
        '
        'lblHeader
        '
        Me.lblHeader.Dock = System.Windows.Forms.DockStyle.Right
        Me.lblHeader.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblHeader.ForeColor = System.Drawing.Color.White
        Me.lblHeader.Location = New System.Drawing.Point(264, 0)
        Me.lblHeader.Name = "lblHeader"
        Me.lblHeader.Size = New System.Drawing.Size(427, 22)
        Me.lblHeader.TabIndex = 6
        Me.lblHeader.Text = "Device"
        Me.lblHeader.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lRalravik
        '
        Me.lRalravik.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lRalravik.Dock = System.Windows.Forms.DockStyle.Left
        Me.lRalravik.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lRalravik.ForeColor = System.Drawing.Color.White
        Me.lRalravik.Location = New System.Drawing.Point(0, 0)
        Me.lRalravik.Name = "lRalravik"
        Me.lRalravik.Size = New System.Drawing.Size(110, 22)
        Me.lRalravik.TabIndex = 7
        Me.lRalravik.Text = "Ralravik Group"
        Me.lRalravik.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = CType(resources.GetObject("PictureBox1.InitialImage"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(274, 75)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 0
        Me.PictureBox1.TabStop = False
        '
        'pBody
        '
        Me.pBody.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pBody.Controls.Add(Me.pData)
        Me.pBody.Controls.Add(Me.tvMenu)
        Me.pBody.Location = New System.Drawing.Point(0, 104)
        Me.pBody.Name = "pBody"
        Me.pBody.Size = New System.Drawing.Size(691, 294)
        Me.pBody.TabIndex = 1
        '
        'pData
        '
        Me.pData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pData.Controls.Add(Me.ucLog)
        Me.pData.Location = New System.Drawing.Point(161, 0)
        Me.pData.Name = "pData"
        Me.pData.Size = New System.Drawing.Size(530, 291)
        Me.pData.TabIndex = 1
        '
        'ucLog
        '
        Me.ucLog.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ucLog.Font = New System.Drawing.Font("Verdana", 8.25!)
        Me.ucLog.Location = New System.Drawing.Point(0, 0)
        Me.ucLog.Name = "ucLog"
        Me.ucLog.Size = New System.Drawing.Size(530, 291)
        Me.ucLog.TabIndex = 0
        '
        'tvMenu
        '
        Me.tvMenu.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.tvMenu.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(102, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tvMenu.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tvMenu.ForeColor = System.Drawing.Color.White
        Me.tvMenu.HideSelection = False
        Me.tvMenu.Location = New System.Drawing.Point(0, 0)
        Me.tvMenu.Name = "tvMenu"
        TreeNode1.Name = _strLogin
        TreeNode1.Text = _strLogin
        Me.tvMenu.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1})
        Me.tvMenu.Size = New System.Drawing.Size(160, 294)
        Me.tvMenu.TabIndex = 0
        '
        'DeviceWindow2
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(9.0!, 17.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(691, 398)
        Me.Controls.Add(Me.pBody)
        Me.Controls.Add(Me.pHeader)
        Me.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "DeviceWindow2"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "DeviceWindow2"
        Me.pHeader.ResumeLayout(False)
        Me.pLabels.ResumeLayout(False)
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pBody.ResumeLayout(False)
        Me.pData.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pHeader As Panel
    Friend WithEvents PictureBox1 As PictureBox
    Protected WithEvents lblHeader As Label
    Protected WithEvents lRalravik As Label
    Friend WithEvents pLabels As Panel
    Protected Friend WithEvents pData As Panel
    Protected Friend WithEvents tvMenu As TreeView
    Protected Friend WithEvents pBody As Panel
    Protected Friend WithEvents ucLog As CALRAVEL.Controls.ucLogin
End Class
End Namespace
