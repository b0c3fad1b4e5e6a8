Partial Class frmChgFrameRate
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
        Me.lblFrameRate = New System.Windows.Forms.Label
        Me.lblFR = New System.Windows.Forms.Label
        Me.txtNumerator = New System.Windows.Forms.TextBox
        Me.lblOver = New System.Windows.Forms.Label
        Me.txtDenominator = New System.Windows.Forms.TextBox
        Me.txtFrameRate = New System.Windows.Forms.TextBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblFrameRate
        '
        Me.lblFrameRate.Location = New System.Drawing.Point(16, 64)
        Me.lblFrameRate.Name = "lblFrameRate"
        Me.lblFrameRate.Size = New System.Drawing.Size(80, 23)
        Me.lblFrameRate.TabIndex = 0
        Me.lblFrameRate.Text = "Frame Rate:"
        '
        'lblFR
        '
        Me.lblFR.Location = New System.Drawing.Point(16, 16)
        Me.lblFR.Name = "lblFR"
        Me.lblFR.Size = New System.Drawing.Size(72, 24)
        Me.lblFR.TabIndex = 1
        Me.lblFR.Text = "Frame Rate:"
        '
        'txtNumerator
        '
        Me.txtNumerator.Location = New System.Drawing.Point(104, 16)
        Me.txtNumerator.Name = "txtNumerator"
        Me.txtNumerator.Size = New System.Drawing.Size(72, 18)
        Me.txtNumerator.TabIndex = 2
        Me.txtNumerator.Text = "TextBox1"
        '
        'lblOver
        '
        Me.lblOver.Location = New System.Drawing.Point(176, 16)
        Me.lblOver.Name = "lblOver"
        Me.lblOver.Size = New System.Drawing.Size(16, 23)
        Me.lblOver.TabIndex = 3
        Me.lblOver.Text = "/"
        Me.lblOver.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtDenominator
        '
        Me.txtDenominator.Location = New System.Drawing.Point(184, 16)
        Me.txtDenominator.Name = "txtDenominator"
        Me.txtDenominator.Size = New System.Drawing.Size(80, 18)
        Me.txtDenominator.TabIndex = 4
        Me.txtDenominator.Text = "TextBox2"
        '
        'txtFrameRate
        '
        Me.txtFrameRate.Location = New System.Drawing.Point(104, 64)
        Me.txtFrameRate.Name = "txtFrameRate"
        Me.txtFrameRate.ReadOnly = True
        Me.txtFrameRate.TabIndex = 5
        Me.txtFrameRate.Text = ""
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(48, 104)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(168, 104)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "&Cancel"
        '
        'frmChgFrameRate
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 141)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnCancel, Me.btnOk, Me.txtFrameRate, Me.txtDenominator, Me.lblOver, Me.txtNumerator, Me.lblFR, Me.lblFrameRate})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmChgFrameRate"
        Me.ShowInTaskbar = False
        Me.Text = "Change Frame Rate"
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents txtDenominator As System.Windows.Forms.TextBox
    Friend WithEvents lblFrameRate As System.Windows.Forms.Label
    Friend WithEvents lblFR As System.Windows.Forms.Label
    Friend WithEvents lblOver As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtFrameRate As System.Windows.Forms.TextBox
    Friend WithEvents txtNumerator As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button

End Class
