Partial Class frmDRSetting
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
#Region "Windows components"
    Friend WithEvents lblSTimeValue As System.Windows.Forms.Label
    Friend WithEvents lblDelay As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblThreshold As System.Windows.Forms.Label
    Friend WithEvents lblThresholdVolume As System.Windows.Forms.Label
    Friend WithEvents lblDelayValue As System.Windows.Forms.Label
    Friend WithEvents lblSTime As System.Windows.Forms.Label
    Friend WithEvents lblThresholdValue As System.Windows.Forms.Label
    Friend WithEvents lblThresholdVolumeValue As System.Windows.Forms.Label
    Friend WithEvents hsbThreshold As System.Windows.Forms.HScrollBar
    Friend WithEvents hsbThresholdVolume As System.Windows.Forms.HScrollBar
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents hsbDelay As System.Windows.Forms.HScrollBar
    Friend WithEvents hsbSTime As System.Windows.Forms.HScrollBar
#End Region

    'Form overrides dispose to clean up the component list.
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblSTime = New System.Windows.Forms.Label()
        Me.lblDelay = New System.Windows.Forms.Label()
        Me.lblThreshold = New System.Windows.Forms.Label()
        Me.lblThresholdVolume = New System.Windows.Forms.Label()
        Me.lblSTimeValue = New System.Windows.Forms.Label()
        Me.lblDelayValue = New System.Windows.Forms.Label()
        Me.lblThresholdValue = New System.Windows.Forms.Label()
        Me.lblThresholdVolumeValue = New System.Windows.Forms.Label()
        Me.hsbThresholdVolume = New System.Windows.Forms.HScrollBar()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.hsbThreshold = New System.Windows.Forms.HScrollBar()
        Me.hsbDelay = New System.Windows.Forms.HScrollBar()
        Me.hsbSTime = New System.Windows.Forms.HScrollBar()
        Me.SuspendLayout()
        '
        'lblSTime
        '
        Me.lblSTime.Location = New System.Drawing.Point(8, 16)
        Me.lblSTime.Name = "lblSTime"
        Me.lblSTime.Size = New System.Drawing.Size(128, 23)
        Me.lblSTime.TabIndex = 0
        Me.lblSTime.Text = "Sampling Time:"
        '
        'lblDelay
        '
        Me.lblDelay.Location = New System.Drawing.Point(8, 56)
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Size = New System.Drawing.Size(128, 23)
        Me.lblDelay.TabIndex = 1
        Me.lblDelay.Text = "Delay:"
        '
        'lblThreshold
        '
        Me.lblThreshold.Location = New System.Drawing.Point(8, 96)
        Me.lblThreshold.Name = "lblThreshold"
        Me.lblThreshold.Size = New System.Drawing.Size(128, 23)
        Me.lblThreshold.TabIndex = 2
        Me.lblThreshold.Text = "Threshold:"
        '
        'lblThresholdVolume
        '
        Me.lblThresholdVolume.Location = New System.Drawing.Point(8, 136)
        Me.lblThresholdVolume.Name = "lblThresholdVolume"
        Me.lblThresholdVolume.Size = New System.Drawing.Size(128, 23)
        Me.lblThresholdVolume.TabIndex = 3
        Me.lblThresholdVolume.Text = "Threshold Volume:"
        '
        'lblSTimeValue
        '
        Me.lblSTimeValue.Location = New System.Drawing.Point(328, 16)
        Me.lblSTimeValue.Name = "lblSTimeValue"
        Me.lblSTimeValue.Size = New System.Drawing.Size(56, 23)
        Me.lblSTimeValue.TabIndex = 4
        '
        'lblDelayValue
        '
        Me.lblDelayValue.Location = New System.Drawing.Point(328, 56)
        Me.lblDelayValue.Name = "lblDelayValue"
        Me.lblDelayValue.Size = New System.Drawing.Size(56, 23)
        Me.lblDelayValue.TabIndex = 5
        '
        'lblThresholdValue
        '
        Me.lblThresholdValue.Location = New System.Drawing.Point(328, 96)
        Me.lblThresholdValue.Name = "lblThresholdValue"
        Me.lblThresholdValue.Size = New System.Drawing.Size(56, 23)
        Me.lblThresholdValue.TabIndex = 6
        '
        'lblThresholdVolumeValue
        '
        Me.lblThresholdVolumeValue.Location = New System.Drawing.Point(328, 136)
        Me.lblThresholdVolumeValue.Name = "lblThresholdVolumeValue"
        Me.lblThresholdVolumeValue.Size = New System.Drawing.Size(56, 23)
        Me.lblThresholdVolumeValue.TabIndex = 7
        '
        'hsbThresholdVolume
        '
        Me.hsbThresholdVolume.Location = New System.Drawing.Point(152, 136)
        Me.hsbThresholdVolume.Name = "hsbThresholdVolume"
        Me.hsbThresholdVolume.Size = New System.Drawing.Size(160, 16)
        Me.hsbThresholdVolume.TabIndex = 8
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(96, 176)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 9
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(216, 176)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "&Cancel"
        '
        'hsbThreshold
        '
        Me.hsbThreshold.Location = New System.Drawing.Point(152, 96)
        Me.hsbThreshold.Name = "hsbThreshold"
        Me.hsbThreshold.Size = New System.Drawing.Size(160, 16)
        Me.hsbThreshold.TabIndex = 10
        '
        'hsbDelay
        '
        Me.hsbDelay.Location = New System.Drawing.Point(152, 56)
        Me.hsbDelay.Name = "hsbDelay"
        Me.hsbDelay.Size = New System.Drawing.Size(160, 16)
        Me.hsbDelay.TabIndex = 10
        '
        'hsbSTime
        '
        Me.hsbSTime.Location = New System.Drawing.Point(152, 16)
        Me.hsbSTime.Name = "hsbSTime"
        Me.hsbSTime.Size = New System.Drawing.Size(160, 16)
        Me.hsbSTime.TabIndex = 10
        '
        'frmDRSetting
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(410, 221)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.hsbThreshold, Me.btnOk, Me.hsbThresholdVolume, Me.lblThresholdVolumeValue, Me.lblThresholdValue, Me.lblDelayValue, Me.lblSTimeValue, Me.lblThresholdVolume, Me.lblThreshold, Me.lblDelay, Me.lblSTime, Me.btnCancel, Me.hsbDelay, Me.hsbSTime})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmDRSetting"
        Me.ShowInTaskbar = False
        Me.Text = "frmDRSetting"
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
