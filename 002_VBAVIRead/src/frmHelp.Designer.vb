Partial Class frmHelp
    Inherits System.Windows.Forms.Form

    ' Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ' Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ' NOTE: The following procedure is required by the Windows Form Designer
    ' It can be modified using the Windows Form Designer.  
    ' Do not modify it using the code editor.
    Friend WithEvents txtHelp As System.Windows.Forms.TextBox
    Friend WithEvents tvHelp As System.Windows.Forms.TreeView
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tvHelp = New System.Windows.Forms.TreeView()
        Me.txtHelp = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'tvHelp
        '
        Me.tvHelp.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvHelp.ImageIndex = -1
        Me.tvHelp.Name = "tvHelp"
        Me.tvHelp.Nodes.AddRange(New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("Getting Start"), New System.Windows.Forms.TreeNode("Controlling", New System.Windows.Forms.TreeNode() {New System.Windows.Forms.TreeNode("BaseForm"), New System.Windows.Forms.TreeNode("AVIControl"), New System.Windows.Forms.TreeNode("About"), New System.Windows.Forms.TreeNode("ChangeFrameRate"), New System.Windows.Forms.TreeNode("ChunkTree"), New System.Windows.Forms.TreeNode("Help"), New System.Windows.Forms.TreeNode("InfoChunk"), New System.Windows.Forms.TreeNode("InsertDropFrameInConstantRatio"), New System.Windows.Forms.TreeNode("InsertDropFrameUsingScriptFile"), New System.Windows.Forms.TreeNode("RemoveDropFrame"), New System.Windows.Forms.TreeNode("ViewAVIHeader")}), New System.Windows.Forms.TreeNode("Troubleshooting"), New System.Windows.Forms.TreeNode("Other")})
        Me.tvHelp.SelectedImageIndex = -1
        Me.tvHelp.Size = New System.Drawing.Size(121, 349)
        Me.tvHelp.TabIndex = 1
        '
        'txtHelp
        '
        Me.txtHelp.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtHelp.Location = New System.Drawing.Point(121, 0)
        Me.txtHelp.Multiline = True
        Me.txtHelp.Name = "txtHelp"
        Me.txtHelp.ReadOnly = True
        Me.txtHelp.Size = New System.Drawing.Size(263, 349)
        Me.txtHelp.TabIndex = 2
        Me.txtHelp.Text = ""
        '
        'frmHelp
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.ClientSize = New System.Drawing.Size(384, 349)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtHelp, Me.tvHelp})
        Me.Name = "frmHelp"
        Me.Text = "frmHelp"
        Me.ResumeLayout(False)

    End Sub

End Class
