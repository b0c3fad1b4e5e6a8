Partial Class WAVControl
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

    Friend WithEvents pbMain As System.Windows.Forms.PictureBox
    Friend WithEvents hsbPosition As System.Windows.Forms.HScrollBar
    Friend WithEvents mnuView As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveAs As System.Windows.Forms.MenuItem
    Friend WithEvents mnuTrim As System.Windows.Forms.MenuItem
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents mnuClose As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFormat As System.Windows.Forms.MenuItem
    Friend WithEvents mnuIntegral As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilter As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFilterList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLPCMRead As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDiffiential As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLPCM24Write As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLPCM16Write As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLPCM20Write As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLPCM8Write As System.Windows.Forms.MenuItem
    Friend WithEvents mnuNormalize As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDRFilter As System.Windows.Forms.MenuItem
    Friend WithEvents mnuDRCFilter As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.mnuFile = New System.Windows.Forms.MenuItem
        Me.mnuSaveAs = New System.Windows.Forms.MenuItem
        Me.mnuClose = New System.Windows.Forms.MenuItem
        Me.mnuView = New System.Windows.Forms.MenuItem
        Me.mnuFormat = New System.Windows.Forms.MenuItem
        Me.mnuFilterList = New System.Windows.Forms.MenuItem
        Me.mnuFilter = New System.Windows.Forms.MenuItem
        Me.mnuLPCMRead = New System.Windows.Forms.MenuItem
        Me.mnuLPCM24Write = New System.Windows.Forms.MenuItem
        Me.mnuLPCM20Write = New System.Windows.Forms.MenuItem
        Me.mnuLPCM16Write = New System.Windows.Forms.MenuItem
        Me.mnuLPCM8Write = New System.Windows.Forms.MenuItem
        Me.mnuDRFilter = New System.Windows.Forms.MenuItem
        Me.mnuDRCFilter = New System.Windows.Forms.MenuItem
        Me.mnuNormalize = New System.Windows.Forms.MenuItem
        Me.mnuDiffiential = New System.Windows.Forms.MenuItem
        Me.mnuIntegral = New System.Windows.Forms.MenuItem
        Me.hsbPosition = New System.Windows.Forms.HScrollBar
        Me.pbMain = New System.Windows.Forms.PictureBox
        Me.mnuTrim = New System.Windows.Forms.MenuItem
        Me.SuspendLayout()
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFile, Me.mnuView, Me.mnuFilter})
        '
        'mnuFile
        '
        Me.mnuFile.Index = 0
        Me.mnuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSaveAs, Me.mnuClose})
        Me.mnuFile.Text = "&File"
        '
        'mnuSaveAs
        '
        Me.mnuSaveAs.Index = 0
        Me.mnuSaveAs.Text = "&Save As"
        '
        'mnuClose
        '
        Me.mnuClose.Index = 1
        Me.mnuClose.Text = "&Close"
        '
        'mnuView
        '
        Me.mnuView.Index = 1
        Me.mnuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuFormat, Me.mnuFilterList})
        Me.mnuView.Text = "&View"
        '
        'mnuFormat
        '
        Me.mnuFormat.Index = 0
        Me.mnuFormat.Text = "&Audio Format"
        '
        'mnuFilterList
        '
        Me.mnuFilterList.Index = 1
        Me.mnuFilterList.Text = "&Filter List"
        '
        'mnuFilter
        '
        Me.mnuFilter.Index = 2
        Me.mnuFilter.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuLPCMRead, Me.mnuLPCM24Write, Me.mnuLPCM20Write, Me.mnuLPCM16Write, Me.mnuLPCM8Write, Me.mnuDRFilter, Me.mnuDRCFilter, Me.mnuNormalize, Me.mnuDiffiential, Me.mnuIntegral, Me.mnuTrim})
        Me.mnuFilter.Text = "&Filter"
        '
        'mnuLPCMRead
        '
        Me.mnuLPCMRead.Index = 0
        Me.mnuLPCMRead.Text = "&LPCM Audio Reader"
        '
        'mnuLPCM24Write
        '
        Me.mnuLPCM24Write.Index = 1
        Me.mnuLPCM24Write.Text = "LPCM Audio 2&4 bit Writer"
        '
        'mnuLPCM20Write
        '
        Me.mnuLPCM20Write.Index = 2
        Me.mnuLPCM20Write.Text = "LPCM Audio &20 bit Writer"
        '
        'mnuLPCM16Write
        '
        Me.mnuLPCM16Write.Index = 3
        Me.mnuLPCM16Write.Text = "LPCM Audio &16 bit Writer"
        '
        'mnuLPCM8Write
        '
        Me.mnuLPCM8Write.Index = 4
        Me.mnuLPCM8Write.Text = "LPCM Audio &8 bit Writer"
        '
        'mnuDRFilter
        '
        Me.mnuDRFilter.Index = 5
        Me.mnuDRFilter.Text = "&Dynamic Range Filter"
        '
        'mnuDRCFilter
        '
        Me.mnuDRCFilter.Index = 6
        Me.mnuDRCFilter.Text = "D&ynamic Range Control"
        '
        'mnuNormalize
        '
        Me.mnuNormalize.Index = 7
        Me.mnuNormalize.Text = "&Normalization Filter"
        '
        'mnuDiffiential
        '
        Me.mnuDiffiential.Index = 8
        Me.mnuDiffiential.Text = "D&iffiential Filter"
        '
        'mnuIntegral
        '
        Me.mnuIntegral.Index = 9
        Me.mnuIntegral.Text = "&Integraion Filter"
        '
        'hsbPosition
        '
        Me.hsbPosition.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.hsbPosition.Location = New System.Drawing.Point(0, 300)
        Me.hsbPosition.Name = "hsbPosition"
        Me.hsbPosition.Size = New System.Drawing.Size(552, 19)
        Me.hsbPosition.TabIndex = 0
        '
        'pbMain
        '
        Me.pbMain.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pbMain.Name = "pbMain"
        Me.pbMain.Size = New System.Drawing.Size(552, 300)
        Me.pbMain.TabIndex = 1
        Me.pbMain.TabStop = False
        '
        'mnuTrim
        '
        Me.mnuTrim.Index = 10
        Me.mnuTrim.Text = "&Trim Filter"
        Me.mnuTrim.Visible = False
        '
        'WAVControl
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(552, 319)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.pbMain, Me.hsbPosition})
        Me.Menu = Me.MainMenu1
        Me.MinimumSize = New System.Drawing.Size(120, 80)
        Me.Name = "WAVControl"
        Me.Text = "AudioControl"
        Me.ResumeLayout(False)

    End Sub

End Class
