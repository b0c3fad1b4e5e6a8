Partial Class frmChunkTree
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.tvChunk = New System.Windows.Forms.TreeView
        Me.txtChunk = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'tvChunk
        '
        Me.tvChunk.Dock = System.Windows.Forms.DockStyle.Left
        Me.tvChunk.ImageIndex = -1
        Me.tvChunk.Name = "tvChunk"
        Me.tvChunk.SelectedImageIndex = -1
        Me.tvChunk.Size = New System.Drawing.Size(144, 373)
        Me.tvChunk.TabIndex = 0
        '
        'txtChunk
        '
        Me.txtChunk.Dock = System.Windows.Forms.DockStyle.Fill
        Me.txtChunk.Location = New System.Drawing.Point(144, 0)
        Me.txtChunk.Multiline = True
        Me.txtChunk.Name = "txtChunk"
        Me.txtChunk.ReadOnly = True
        Me.txtChunk.Size = New System.Drawing.Size(392, 373)
        Me.txtChunk.TabIndex = 1
        Me.txtChunk.Text = ""
        '
        'frmChunkTree
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.ClientSize = New System.Drawing.Size(536, 373)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtChunk, Me.tvChunk})
        Me.Name = "frmChunkTree"
        Me.ShowInTaskbar = False
        Me.Text = "Chunk Tree"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents tvChunk As System.Windows.Forms.TreeView
    Friend WithEvents txtChunk As System.Windows.Forms.TextBox

End Class
