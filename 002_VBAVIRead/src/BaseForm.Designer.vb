Partial Class BaseForm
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
        Me.mnuAVIRead = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuOpen = New System.Windows.Forms.MenuItem
        Me.mnuOpenOld = New System.Windows.Forms.MenuItem
        Me.mnuScript = New System.Windows.Forms.MenuItem
        Me.mnuExit = New System.Windows.Forms.MenuItem
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.mnuTileH = New System.Windows.Forms.MenuItem
        Me.mnuTileV = New System.Windows.Forms.MenuItem
        Me.mnuCascade = New System.Windows.Forms.MenuItem
        Me.mnuHelp = New System.Windows.Forms.MenuItem
        Me.mnuAbout = New System.Windows.Forms.MenuItem
        Me.pbPercent = New System.Windows.Forms.PictureBox
        Me.mnuOperation = New System.Windows.Forms.MainMenu
        Me.mnuJob = New System.Windows.Forms.MenuItem
        Me.mnuJobStop = New System.Windows.Forms.MenuItem
        Me.mnuPSSADPCM = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'mnuAVIRead
        '
        Me.mnuAVIRead.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuHelp})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MdiList = True
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOpen, Me.mnuOpenOld, Me.mnuPSSADPCM, Me.mnuScript, Me.mnuExit, Me.MenuItem1, Me.mnuTileH, Me.mnuTileV, Me.mnuCascade})
        Me.mnuFile.MergeOrder = 15
        Me.mnuFile.Text = "&Window"
        '
        'mnuOpen
        '
        Me.mnuOpen.Index = 0
        Me.mnuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOpen.Text = "&Open File"
        '
        'mnuOpenOld
        '
        Me.mnuOpenOld.Index = 1
        Me.mnuOpenOld.Text = "O&pen File (Old Method)"
        '
        'mnuScript
        '
        Me.mnuScript.Index = 3
        Me.mnuScript.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftS
        Me.mnuScript.Text = "&Script Editor"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 4
        Me.mnuExit.Text = "Close all and E&xit"
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 5
        Me.MenuItem1.Text = "-"
        '
        'mnuTileH
        '
        Me.mnuTileH.Index = 6
        Me.mnuTileH.Text = "&Tile Horizontal"
        '
        'mnuTileV
        '
        Me.mnuTileV.Index = 7
        Me.mnuTileV.Text = "T&ile Vertical"
        '
        'mnuCascade
        '
        Me.mnuCascade.Index = 8
        Me.mnuCascade.Text = "&Cascade"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuAbout})
        Me.mnuHelp.MergeOrder = 16
        Me.mnuHelp.Text = "&Help"
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 0
        Me.mnuAbout.Text = "&About..."
        '
        'pbPercent
        '
        Me.pbPercent.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pbPercent.Location = New System.Drawing.Point(0, 479)
        Me.pbPercent.Name = "pbPercent"
        Me.pbPercent.Size = New System.Drawing.Size(632, 28)
        Me.pbPercent.TabIndex = 3
        Me.pbPercent.TabStop = False
        '
        'mnuOperation
        '
        Me.mnuOperation.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuJob})
        '
        'mnuJob
        '
        Me.mnuJob.Index = 0
        Me.mnuJob.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuJobStop})
        Me.mnuJob.Text = "&Job"
        '
        'mnuJobStop
        '
        Me.mnuJobStop.Index = 0
        Me.mnuJobStop.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mnuJobStop.Text = "&Stop"
        '
        'mnuPSSADPCM
        '
        Me.mnuPSSADPCM.Index = 2
        Me.mnuPSSADPCM.Text = "I&mport PSS ADPCM Stream"
        '
        'BaseForm
        '
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(632, 507)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pbPercent})
        Me.IsMdiContainer = True
        Me.Menu = Me.mnuAVIRead
        Me.Name = "BaseForm"
        Me.Text = "AVIRead"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOperation As System.Windows.Forms.MainMenu
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPSSADPCM As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenOld As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJobStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuJob As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpen As System.Windows.Forms.MenuItem
    Friend WithEvents pbPercent As System.Windows.Forms.PictureBox
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCascade As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTileV As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTileH As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAVIRead As System.Windows.Forms.MainMenu
    Friend WithEvents mnuScript As System.Windows.Forms.MenuItem

End Class
