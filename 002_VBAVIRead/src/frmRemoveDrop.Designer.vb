Partial Class frmRemoveDrop
    Inherits System.Windows.Forms.Form
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents lblRange As System.Windows.Forms.Label
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    Friend WithEvents lblTo As System.Windows.Forms.Label
    Friend WithEvents radAll As System.Windows.Forms.RadioButton
    Friend WithEvents radRange As System.Windows.Forms.RadioButton

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As [Boolean])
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
        Me.radAll = New System.Windows.Forms.RadioButton
        Me.radRange = New System.Windows.Forms.RadioButton
        Me.lblRange = New System.Windows.Forms.Label
        Me.txtStart = New System.Windows.Forms.TextBox
        Me.lblTo = New System.Windows.Forms.Label
        Me.txtEnd = New System.Windows.Forms.TextBox
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'radAll
        '
        Me.radAll.Checked = True
        Me.radAll.Location = New System.Drawing.Point(16, 16)
        Me.radAll.Name = "radAll"
        Me.radAll.Size = New System.Drawing.Size(144, 24)
        Me.radAll.TabIndex = 0
        Me.radAll.TabStop = True
        Me.radAll.Text = "Remove All Drop Frames"
        '
        'radRange
        '
        Me.radRange.Location = New System.Drawing.Point(16, 40)
        Me.radRange.Name = "radRange"
        Me.radRange.Size = New System.Drawing.Size(184, 24)
        Me.radRange.TabIndex = 1
        Me.radRange.Text = "Remove All Drop Frames in range"
        '
        'lblRange
        '
        Me.lblRange.Location = New System.Drawing.Point(16, 72)
        Me.lblRange.Name = "lblRange"
        Me.lblRange.Size = New System.Drawing.Size(48, 23)
        Me.lblRange.TabIndex = 2
        Me.lblRange.Text = "From"
        Me.lblRange.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtStart
        '
        Me.txtStart.Location = New System.Drawing.Point(56, 72)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.Size = New System.Drawing.Size(88, 18)
        Me.txtStart.TabIndex = 3
        Me.txtStart.Text = ""
        '
        'lblTo
        '
        Me.lblTo.Location = New System.Drawing.Point(152, 72)
        Me.lblTo.Name = "lblTo"
        Me.lblTo.Size = New System.Drawing.Size(24, 23)
        Me.lblTo.TabIndex = 4
        Me.lblTo.Text = "To"
        Me.lblTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtEnd
        '
        Me.txtEnd.Location = New System.Drawing.Point(184, 72)
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.TabIndex = 5
        Me.txtEnd.Text = ""
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(48, 112)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 24)
        Me.btnOk.TabIndex = 6
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(176, 112)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "&Cancel"
        '
        'frmRemoveDrop
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 149)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnOk, Me.txtEnd, Me.lblTo, Me.txtStart, Me.lblRange, Me.radRange, Me.radAll, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRemoveDrop"
        Me.ShowInTaskbar = False
        Me.Text = "Remove Drop frames"
        Me.ResumeLayout(False)

    End Sub
End Class
