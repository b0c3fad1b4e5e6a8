Partial Class frmTrimSetting
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblSTime As System.Windows.Forms.Label
    Friend WithEvents txtSTime As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtETime As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblETime As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.lblSTime = New System.Windows.Forms.Label
        Me.lblETime = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.txtSTime = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtETime = New System.Windows.Forms.TextBox
        Me.SuspendLayout()
        '
        'lblSTime
        '
        Me.lblSTime.Location = New System.Drawing.Point(8, 19)
        Me.lblSTime.Name = "lblSTime"
        Me.lblSTime.Size = New System.Drawing.Size(128, 27)
        Me.lblSTime.TabIndex = 0
        Me.lblSTime.Text = "Start Time:"
        '
        'lblETime
        '
        Me.lblETime.Location = New System.Drawing.Point(8, 66)
        Me.lblETime.Name = "lblETime"
        Me.lblETime.Size = New System.Drawing.Size(128, 27)
        Me.lblETime.TabIndex = 1
        Me.lblETime.Text = "End time:"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(112, 104)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(75, 27)
        Me.btnOk.TabIndex = 9
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(224, 104)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 27)
        Me.btnCancel.TabIndex = 9
        Me.btnCancel.Text = "&Cancel"
        '
        'txtSTime
        '
        Me.txtSTime.Location = New System.Drawing.Point(152, 24)
        Me.txtSTime.Name = "txtSTime"
        Me.txtSTime.TabIndex = 10
        Me.txtSTime.Text = ""
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(264, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 11
        Me.Label1.Text = "ms"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(264, 64)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "ms"
        '
        'txtETime
        '
        Me.txtETime.Location = New System.Drawing.Point(152, 64)
        Me.txtETime.Name = "txtETime"
        Me.txtETime.TabIndex = 10
        Me.txtETime.Text = ""
        '
        'frmTrimSetting
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(410, 159)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.txtSTime, Me.btnOk, Me.lblETime, Me.lblSTime, Me.btnCancel, Me.Label2, Me.txtETime})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmTrimSetting"
        Me.ShowInTaskbar = False
        Me.Text = "frmDRSetting"
        Me.ResumeLayout(False)

    End Sub

End Class
