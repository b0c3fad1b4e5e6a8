Partial Class frmLevel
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
        Me.lblLevel = New System.Windows.Forms.Label
        Me.hsbLevel = New System.Windows.Forms.HScrollBar
        Me.lblLevelValue = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblLevel
        '
        Me.lblLevel.Location = New System.Drawing.Point(8, 24)
        Me.lblLevel.Name = "lblLevel"
        Me.lblLevel.Size = New System.Drawing.Size(64, 23)
        Me.lblLevel.TabIndex = 0
        Me.lblLevel.Text = "Level:"
        '
        'hsbLevel
        '
        Me.hsbLevel.Location = New System.Drawing.Point(72, 24)
        Me.hsbLevel.Name = "hsbLevel"
        Me.hsbLevel.Size = New System.Drawing.Size(152, 16)
        Me.hsbLevel.TabIndex = 1
        '
        'lblLevelValue
        '
        Me.lblLevelValue.Location = New System.Drawing.Point(232, 24)
        Me.lblLevelValue.Name = "lblLevelValue"
        Me.lblLevelValue.Size = New System.Drawing.Size(48, 23)
        Me.lblLevelValue.TabIndex = 2
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(48, 64)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(144, 64)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        '
        'frmLevel
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 119)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnCancel, Me.btnOk, Me.lblLevelValue, Me.hsbLevel, Me.lblLevel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLevel"
        Me.ShowInTaskbar = False
        Me.Text = "Filter Setting"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents hsbLevel As System.Windows.Forms.HScrollBar
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblLevel As System.Windows.Forms.Label
    Friend WithEvents lblLevelValue As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button

End Class
