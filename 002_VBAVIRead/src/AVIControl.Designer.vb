Partial Class AVIControl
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
    Friend WithEvents mnuExportVideo As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExportFL As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveScript120 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom4x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAudio As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom1x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom2x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom3x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom5x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRemoveDrop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuChgFrameRate As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMainZoom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAVIh As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEdit As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInsDropCR As System.Windows.Forms.MenuItem
    Friend WithEvents mnuChunkTree As System.Windows.Forms.MenuItem
    Friend WithEvents mnuInfoChunk As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDropScript60 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDropScript As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom8x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMain As System.Windows.Forms.MainMenu
    Friend WithEvents mnuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPicRight As System.Windows.Forms.ContextMenu
    Friend WithEvents mnuZoom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom3 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom5 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom7x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuZoom8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRecons As System.Windows.Forms.MenuItem
    Friend WithEvents pbMain As System.Windows.Forms.PictureBox
    Friend WithEvents hsbPosition As System.Windows.Forms.HScrollBar
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMMZoom6x As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.mnuMain = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuSaveAs = New System.Windows.Forms.MenuItem
        Me.mnuExportVideo = New System.Windows.Forms.MenuItem
        Me.mnuSaveScript120 = New System.Windows.Forms.MenuItem
        Me.mnuExportFL = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuAVIh = New System.Windows.Forms.MenuItem
        Me.mnuChunkTree = New System.Windows.Forms.MenuItem
        Me.mnuInfoChunk = New System.Windows.Forms.MenuItem
        Me.mnuAudio = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuMainZoom = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom1x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom2x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom3x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom4x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom5x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom6x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom7x = New System.Windows.Forms.MenuItem
        Me.mnuMMZoom8x = New System.Windows.Forms.MenuItem
        Me.mnuEdit = New System.Windows.Forms.MenuItem
        Me.mnuInsDropCR = New System.Windows.Forms.MenuItem
        Me.mnuDropScript = New System.Windows.Forms.MenuItem
        Me.mnuDropScript60 = New System.Windows.Forms.MenuItem
        Me.mnuRemoveDrop = New System.Windows.Forms.MenuItem
        Me.mnuChgFrameRate = New System.Windows.Forms.MenuItem
        Me.mnuZoom1 = New System.Windows.Forms.MenuItem
        Me.mnuZoom2 = New System.Windows.Forms.MenuItem
        Me.mnuZoom3 = New System.Windows.Forms.MenuItem
        Me.mnuZoom4 = New System.Windows.Forms.MenuItem
        Me.mnuZoom5 = New System.Windows.Forms.MenuItem
        Me.mnuZoom6 = New System.Windows.Forms.MenuItem
        Me.mnuZoom7 = New System.Windows.Forms.MenuItem
        Me.mnuZoom8 = New System.Windows.Forms.MenuItem
        Me.pbMain = New System.Windows.Forms.PictureBox
        Me.mnuPicRight = New System.Windows.Forms.ContextMenu
        Me.mnuZoom = New System.Windows.Forms.MenuItem
        Me.hsbPosition = New System.Windows.Forms.HScrollBar
        Me.mnuRecons = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'mnuMain
        '
        Me.mnuMain.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuView, Me.mnuEdit})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaveAs, Me.mnuExportVideo, Me.mnuSaveScript120, Me.mnuExportFL, Me.mnuExit})
        Me.mnuFile.Text = "&File"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Index = 0
        Me.mnuSaveAs.Shortcut = System.Windows.Forms.Shortcut.F12
        Me.mnuSaveAs.Text = "Save &As..."
        '
        'mnuExportVideo
        '
        Me.mnuExportVideo.Index = 1
        Me.mnuExportVideo.Text = "Export &Video Stream"
        '
        'mnuSaveScript120
        '
        Me.mnuSaveScript120.Index = 2
        Me.mnuSaveScript120.Text = "&Export Script File (120fps)"
        '
        'mnuExportFL
        '
        Me.mnuExportFL.Index = 3
        Me.mnuExportFL.Text = "Export F&rame List"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 4
        Me.mnuExit.Text = "&Close"
        '
        'mnuView
        '
        Me.mnuView.Index = 1
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAVIh, Me.mnuChunkTree, Me.mnuInfoChunk, Me.mnuAudio, Me.MenuItem1, Me.mnuMainZoom})
        Me.mnuView.Text = "&View"
        '
        'mnuAVIh
        '
        Me.mnuAVIh.Index = 0
        Me.mnuAVIh.Text = "&AVI Header"
        '
        'mnuChunkTree
        '
        Me.mnuChunkTree.Index = 1
        Me.mnuChunkTree.Text = "&Chunk Tree"
        '
        'mnuInfoChunk
        '
        Me.mnuInfoChunk.Index = 2
        Me.mnuInfoChunk.Text = "&INFO Chunk"
        '
        'mnuAudio
        '
        Me.mnuAudio.Index = 3
        Me.mnuAudio.Text = "A&udio Streams"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 4
        Me.MenuItem1.Text = "-"
        '
        'mnuMainZoom
        '
        Me.mnuMainZoom.Index = 5
        Me.mnuMainZoom.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuMMZoom1x, Me.mnuMMZoom2x, Me.mnuMMZoom3x, Me.mnuMMZoom4x, Me.mnuMMZoom5x, Me.mnuMMZoom6x, Me.mnuMMZoom7x, Me.mnuMMZoom8x})
        Me.mnuMainZoom.Text = "&Zoom"
        '
        'mnuMMZoom1x
        '
        Me.mnuMMZoom1x.Index = 0
        Me.mnuMMZoom1x.Text = "&1x"
        '
        'mnuMMZoom2x
        '
        Me.mnuMMZoom2x.Index = 1
        Me.mnuMMZoom2x.Text = "&2x"
        '
        'mnuMMZoom3x
        '
        Me.mnuMMZoom3x.Index = 2
        Me.mnuMMZoom3x.Text = "&3x"
        '
        'mnuMMZoom4x
        '
        Me.mnuMMZoom4x.Index = 3
        Me.mnuMMZoom4x.Text = "&4x"
        '
        'mnuMMZoom5x
        '
        Me.mnuMMZoom5x.Index = 4
        Me.mnuMMZoom5x.Text = "&5x"
        '
        'mnuMMZoom6x
        '
        Me.mnuMMZoom6x.Index = 5
        Me.mnuMMZoom6x.Text = "&6x"
        '
        'mnuMMZoom7x
        '
        Me.mnuMMZoom7x.Index = 6
        Me.mnuMMZoom7x.Text = "&7x"
        '
        'mnuMMZoom8x
        '
        Me.mnuMMZoom8x.Index = 7
        Me.mnuMMZoom8x.Text = "&8x"
        '
        'mnuEdit
        '
        Me.mnuEdit.Index = 2
        Me.mnuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuInsDropCR, Me.mnuDropScript, Me.mnuDropScript60, Me.mnuRemoveDrop, Me.mnuChgFrameRate, Me.mnuRecons})
        Me.mnuEdit.Text = "&Edit"
        '
        'mnuInsDropCR
        '
        Me.mnuInsDropCR.Index = 0
        Me.mnuInsDropCR.Text = "&Insert Drop Frames in constant ratio"
        '
        'mnuDropScript
        '
        Me.mnuDropScript.Index = 1
        Me.mnuDropScript.Text = "I&nsert Drop Frames using script file (120fps)"
        '
        'mnuDropScript60
        '
        Me.mnuDropScript60.Index = 2
        Me.mnuDropScript60.Text = "Insert Drop Frames using script file (&60fps)"
        '
        'mnuRemoveDrop
        '
        Me.mnuRemoveDrop.Index = 3
        Me.mnuRemoveDrop.Text = "&Remove drop frames"
        '
        'mnuChgFrameRate
        '
        Me.mnuChgFrameRate.Index = 4
        Me.mnuChgFrameRate.Text = "&Change Frame Rate"
        '
        'mnuZoom1
        '
        Me.mnuZoom1.Index = 0
        Me.mnuZoom1.Text = "&1x"
        '
        'mnuZoom2
        '
        Me.mnuZoom2.Index = 1
        Me.mnuZoom2.Text = "&2x"
        '
        'mnuZoom3
        '
        Me.mnuZoom3.Index = 2
        Me.mnuZoom3.Text = "&3x"
        '
        'mnuZoom4
        '
        Me.mnuZoom4.Index = 3
        Me.mnuZoom4.Text = "&4x"
        '
        'mnuZoom5
        '
        Me.mnuZoom5.Index = 4
        Me.mnuZoom5.Text = "&5x"
        '
        'mnuZoom6
        '
        Me.mnuZoom6.Index = 5
        Me.mnuZoom6.Text = "&6x"
        '
        'mnuZoom7
        '
        Me.mnuZoom7.Index = 6
        Me.mnuZoom7.Text = "&7x"
        '
        'mnuZoom8
        '
        Me.mnuZoom8.Index = 7
        Me.mnuZoom8.Text = "&8x"
        '
        'pbMain
        '
        Me.pbMain.ContextMenu = Me.mnuPicRight
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(584, 337)
        Me.pbMain.TabIndex = 0
        Me.pbMain.TabStop = False
        '
        'mnuPicRight
        '
        Me.mnuPicRight.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoom})
        '
        'mnuZoom
        '
        Me.mnuZoom.Index = 0
        Me.mnuZoom.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuZoom1, Me.mnuZoom2, Me.mnuZoom3, Me.mnuZoom4, Me.mnuZoom5, Me.mnuZoom6, Me.mnuZoom7, Me.mnuZoom8})
        Me.mnuZoom.Text = "&Zoom"
        '
        'hsbPosition
        '
        Me.hsbPosition.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.hsbPosition.Location = New System.Drawing.Point(0, 348)
        Me.hsbPosition.Name = "hsbPosition"
        Me.hsbPosition.Size = New System.Drawing.Size(632, 18)
        Me.hsbPosition.TabIndex = 1
        '
        'mnuRecons
        '
        Me.mnuRecons.Index = 5
        Me.mnuRecons.Text = "R&econstruct Streams"
        '
        'AVIControl
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(632, 366)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.hsbPosition, Me.pbMain})
        Me.Menu = Me.mnuMain
        Me.MinimumSize = New System.Drawing.Size(240, 180)
        Me.Name = "AVIControl"
        Me.Text = "AVIControl"
        Me.ResumeLayout(False)

    End Sub

End Class
