Partial Class Viewavih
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
        Me.lblMicroSecPerFrame = New System.Windows.Forms.Label()
        Me.lblMaxBytePerSec = New System.Windows.Forms.Label()
        Me.dwPaddingGranularity = New System.Windows.Forms.Label()
        Me.lblFlags = New System.Windows.Forms.Label()
        Me.lblTotalFrames = New System.Windows.Forms.Label()
        Me.lblInitialFrames = New System.Windows.Forms.Label()
        Me.lblStream = New System.Windows.Forms.Label()
        Me.lblSuggestedBufferSize = New System.Windows.Forms.Label()
        Me.lblwidth = New System.Windows.Forms.Label()
        Me.lblheight = New System.Windows.Forms.Label()
        Me.lbldwHeight = New System.Windows.Forms.Label()
        Me.lbldwSuggestedBufferSize = New System.Windows.Forms.Label()
        Me.lbldwFlags = New System.Windows.Forms.Label()
        Me.lbldwStream = New System.Windows.Forms.Label()
        Me.lbldwTotalFrames = New System.Windows.Forms.Label()
        Me.lbldwPaddingGranularity = New System.Windows.Forms.Label()
        Me.lbldwMicroSecPerFrame = New System.Windows.Forms.Label()
        Me.lbldwInitialFrames = New System.Windows.Forms.Label()
        Me.lbldwWidth = New System.Windows.Forms.Label()
        Me.lbldwMaxBytePerSec = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblMicroSecPerFrame
        '
        Me.lblMicroSecPerFrame.Location = New System.Drawing.Point(8, 8)
        Me.lblMicroSecPerFrame.Name = "lblMicroSecPerFrame"
        Me.lblMicroSecPerFrame.Size = New System.Drawing.Size(128, 24)
        Me.lblMicroSecPerFrame.TabIndex = 0
        Me.lblMicroSecPerFrame.Text = "dwMicroSecPerFrame"
        Me.lblMicroSecPerFrame.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMaxBytePerSec
        '
        Me.lblMaxBytePerSec.Location = New System.Drawing.Point(8, 48)
        Me.lblMaxBytePerSec.Name = "lblMaxBytePerSec"
        Me.lblMaxBytePerSec.Size = New System.Drawing.Size(128, 24)
        Me.lblMaxBytePerSec.TabIndex = 1
        Me.lblMaxBytePerSec.Text = "dwMaxBytePerSec"
        Me.lblMaxBytePerSec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dwPaddingGranularity
        '
        Me.dwPaddingGranularity.Location = New System.Drawing.Point(8, 96)
        Me.dwPaddingGranularity.Name = "dwPaddingGranularity"
        Me.dwPaddingGranularity.Size = New System.Drawing.Size(128, 24)
        Me.dwPaddingGranularity.TabIndex = 1
        Me.dwPaddingGranularity.Text = "dwPaddingGranularity"
        Me.dwPaddingGranularity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblFlags
        '
        Me.lblFlags.Location = New System.Drawing.Point(8, 136)
        Me.lblFlags.Name = "lblFlags"
        Me.lblFlags.Size = New System.Drawing.Size(128, 24)
        Me.lblFlags.TabIndex = 1
        Me.lblFlags.Text = "dwFlags"
        Me.lblFlags.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTotalFrames
        '
        Me.lblTotalFrames.Location = New System.Drawing.Point(8, 176)
        Me.lblTotalFrames.Name = "lblTotalFrames"
        Me.lblTotalFrames.Size = New System.Drawing.Size(128, 24)
        Me.lblTotalFrames.TabIndex = 1
        Me.lblTotalFrames.Text = "dwTotalFrames"
        Me.lblTotalFrames.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInitialFrames
        '
        Me.lblInitialFrames.Location = New System.Drawing.Point(8, 216)
        Me.lblInitialFrames.Name = "lblInitialFrames"
        Me.lblInitialFrames.Size = New System.Drawing.Size(128, 24)
        Me.lblInitialFrames.TabIndex = 1
        Me.lblInitialFrames.Text = "dwInitialFrames"
        Me.lblInitialFrames.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStream
        '
        Me.lblStream.Location = New System.Drawing.Point(8, 264)
        Me.lblStream.Name = "lblStream"
        Me.lblStream.Size = New System.Drawing.Size(128, 24)
        Me.lblStream.TabIndex = 1
        Me.lblStream.Text = "dwStream"
        Me.lblStream.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblSuggestedBufferSize
        '
        Me.lblSuggestedBufferSize.Location = New System.Drawing.Point(8, 304)
        Me.lblSuggestedBufferSize.Name = "lblSuggestedBufferSize"
        Me.lblSuggestedBufferSize.Size = New System.Drawing.Size(128, 24)
        Me.lblSuggestedBufferSize.TabIndex = 1
        Me.lblSuggestedBufferSize.Text = "dwSuggestedBufferSize"
        Me.lblSuggestedBufferSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblwidth
        '
        Me.lblwidth.Location = New System.Drawing.Point(8, 344)
        Me.lblwidth.Name = "lblwidth"
        Me.lblwidth.Size = New System.Drawing.Size(128, 24)
        Me.lblwidth.TabIndex = 1
        Me.lblwidth.Text = "dwWidth"
        Me.lblwidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblheight
        '
        Me.lblheight.Location = New System.Drawing.Point(8, 384)
        Me.lblheight.Name = "lblheight"
        Me.lblheight.Size = New System.Drawing.Size(128, 24)
        Me.lblheight.TabIndex = 1
        Me.lblheight.Text = "dwHeight"
        Me.lblheight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwHeight
        '
        Me.lbldwHeight.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwHeight.Location = New System.Drawing.Point(160, 384)
        Me.lbldwHeight.Name = "lbldwHeight"
        Me.lbldwHeight.Size = New System.Drawing.Size(200, 24)
        Me.lbldwHeight.TabIndex = 1
        Me.lbldwHeight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwSuggestedBufferSize
        '
        Me.lbldwSuggestedBufferSize.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwSuggestedBufferSize.Location = New System.Drawing.Point(160, 304)
        Me.lbldwSuggestedBufferSize.Name = "lbldwSuggestedBufferSize"
        Me.lbldwSuggestedBufferSize.Size = New System.Drawing.Size(200, 24)
        Me.lbldwSuggestedBufferSize.TabIndex = 1
        Me.lbldwSuggestedBufferSize.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwFlags
        '
        Me.lbldwFlags.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwFlags.Location = New System.Drawing.Point(160, 136)
        Me.lbldwFlags.Name = "lbldwFlags"
        Me.lbldwFlags.Size = New System.Drawing.Size(200, 24)
        Me.lbldwFlags.TabIndex = 1
        Me.lbldwFlags.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwStream
        '
        Me.lbldwStream.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwStream.Location = New System.Drawing.Point(160, 264)
        Me.lbldwStream.Name = "lbldwStream"
        Me.lbldwStream.Size = New System.Drawing.Size(200, 24)
        Me.lbldwStream.TabIndex = 1
        Me.lbldwStream.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwTotalFrames
        '
        Me.lbldwTotalFrames.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwTotalFrames.Location = New System.Drawing.Point(160, 176)
        Me.lbldwTotalFrames.Name = "lbldwTotalFrames"
        Me.lbldwTotalFrames.Size = New System.Drawing.Size(200, 24)
        Me.lbldwTotalFrames.TabIndex = 1
        Me.lbldwTotalFrames.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwPaddingGranularity
        '
        Me.lbldwPaddingGranularity.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwPaddingGranularity.Location = New System.Drawing.Point(160, 96)
        Me.lbldwPaddingGranularity.Name = "lbldwPaddingGranularity"
        Me.lbldwPaddingGranularity.Size = New System.Drawing.Size(200, 24)
        Me.lbldwPaddingGranularity.TabIndex = 1
        Me.lbldwPaddingGranularity.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwMicroSecPerFrame
        '
        Me.lbldwMicroSecPerFrame.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwMicroSecPerFrame.Location = New System.Drawing.Point(160, 8)
        Me.lbldwMicroSecPerFrame.Name = "lbldwMicroSecPerFrame"
        Me.lbldwMicroSecPerFrame.Size = New System.Drawing.Size(200, 24)
        Me.lbldwMicroSecPerFrame.TabIndex = 0
        Me.lbldwMicroSecPerFrame.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwInitialFrames
        '
        Me.lbldwInitialFrames.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwInitialFrames.Location = New System.Drawing.Point(160, 216)
        Me.lbldwInitialFrames.Name = "lbldwInitialFrames"
        Me.lbldwInitialFrames.Size = New System.Drawing.Size(200, 24)
        Me.lbldwInitialFrames.TabIndex = 1
        Me.lbldwInitialFrames.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwWidth
        '
        Me.lbldwWidth.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwWidth.Location = New System.Drawing.Point(160, 344)
        Me.lbldwWidth.Name = "lbldwWidth"
        Me.lbldwWidth.Size = New System.Drawing.Size(200, 24)
        Me.lbldwWidth.TabIndex = 1
        Me.lbldwWidth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lbldwMaxBytePerSec
        '
        Me.lbldwMaxBytePerSec.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lbldwMaxBytePerSec.Location = New System.Drawing.Point(160, 48)
        Me.lbldwMaxBytePerSec.Name = "lbldwMaxBytePerSec"
        Me.lbldwMaxBytePerSec.Size = New System.Drawing.Size(200, 24)
        Me.lbldwMaxBytePerSec.TabIndex = 1
        Me.lbldwMaxBytePerSec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Viewavih
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.ClientSize = New System.Drawing.Size(384, 421)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMaxBytePerSec, Me.lblMicroSecPerFrame, Me.dwPaddingGranularity, Me.lblFlags, Me.lblTotalFrames, Me.lblInitialFrames, Me.lblStream, Me.lblSuggestedBufferSize, Me.lblwidth, Me.lblheight, Me.lbldwHeight, Me.lbldwSuggestedBufferSize, Me.lbldwFlags, Me.lbldwStream, Me.lbldwTotalFrames, Me.lbldwPaddingGranularity, Me.lbldwMicroSecPerFrame, Me.lbldwInitialFrames, Me.lbldwWidth, Me.lbldwMaxBytePerSec})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Viewavih"
        Me.Text = "View AVI Header"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents lblwidth As System.Windows.Forms.Label
    Friend WithEvents dwPaddingGranularity As System.Windows.Forms.Label
    Friend WithEvents lbldwMaxBytePerSec As System.Windows.Forms.Label
    Friend WithEvents lblMicroSecPerFrame As System.Windows.Forms.Label
    Friend WithEvents lblMaxBytePerSec As System.Windows.Forms.Label
    Friend WithEvents lblFlags As System.Windows.Forms.Label
    Friend WithEvents lbldwWidth As System.Windows.Forms.Label
    Friend WithEvents lblTotalFrames As System.Windows.Forms.Label
    Friend WithEvents lblInitialFrames As System.Windows.Forms.Label
    Friend WithEvents lblStream As System.Windows.Forms.Label
    Friend WithEvents lbldwInitialFrames As System.Windows.Forms.Label
    Friend WithEvents lblSuggestedBufferSize As System.Windows.Forms.Label
    Friend WithEvents lblheight As System.Windows.Forms.Label
    Friend WithEvents lbldwMicroSecPerFrame As System.Windows.Forms.Label
    Friend WithEvents lbldwHeight As System.Windows.Forms.Label
    Friend WithEvents lbldwSuggestedBufferSize As System.Windows.Forms.Label
    Friend WithEvents lbldwFlags As System.Windows.Forms.Label
    Friend WithEvents lbldwPaddingGranularity As System.Windows.Forms.Label
    Friend WithEvents lbldwStream As System.Windows.Forms.Label
    Friend WithEvents lbldwTotalFrames As System.Windows.Forms.Label

End Class
