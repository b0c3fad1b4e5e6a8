Partial Class frmInsDropSc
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
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.lblFN = New System.Windows.Forms.Label
        Me.txtFN = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.cboDelay = New System.Windows.Forms.ComboBox
        Me.lblDelay = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(56, 120)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 0
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(200, 120)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        '
        'lblFN
        '
        Me.lblFN.Location = New System.Drawing.Point(8, 32)
        Me.lblFN.Name = "lblFN"
        Me.lblFN.Size = New System.Drawing.Size(80, 23)
        Me.lblFN.TabIndex = 2
        Me.lblFN.Text = "File Name:"
        '
        'txtFN
        '
        Me.txtFN.Location = New System.Drawing.Point(96, 32)
        Me.txtFN.Name = "txtFN"
        Me.txtFN.Size = New System.Drawing.Size(160, 18)
        Me.txtFN.TabIndex = 3
        Me.txtFN.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(264, 32)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "&Browse"
        '
        'cboDelay
        '
        Me.cboDelay.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDelay.Items.AddRange(New Object() {"0 - no B-Frame", "1 - with B-Frame", "2 - B-Frame with smooth playback"})
        Me.cboDelay.Location = New System.Drawing.Point(96, 72)
        Me.cboDelay.Name = "cboDelay"
        Me.cboDelay.Size = New System.Drawing.Size(176, 19)
        Me.cboDelay.TabIndex = 6
        '
        'lblDelay
        '
        Me.lblDelay.Location = New System.Drawing.Point(8, 72)
        Me.lblDelay.Name = "lblDelay"
        Me.lblDelay.Size = New System.Drawing.Size(80, 23)
        Me.lblDelay.TabIndex = 7
        Me.lblDelay.Text = "Frame Delay:"
        Me.lblDelay.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'frmInsDropSc
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(344, 167)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblDelay, Me.cboDelay, Me.btnBrowse, Me.txtFN, Me.lblFN, Me.btnCancel, Me.btnOk})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInsDropSc"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Insert Drop Frames using Script File"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFN As System.Windows.Forms.TextBox
    Friend WithEvents lblFN As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents cboDelay As System.Windows.Forms.ComboBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblDelay As System.Windows.Forms.Label

End Class
