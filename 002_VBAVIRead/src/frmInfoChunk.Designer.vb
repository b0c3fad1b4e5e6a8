Partial Class frmInfoChunk
    Inherits System.Windows.Forms.Form

    ' Form overrides dispose to clean up the component list.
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
    Friend WithEvents btnOk As System.Windows.Forms.Button

    Friend WithEvents btnCopy As System.Windows.Forms.Button
    Friend WithEvents btnPaste As System.Windows.Forms.Button
    Friend WithEvents cboField As System.Windows.Forms.ComboBox
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblField As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.cboField = New System.Windows.Forms.ComboBox()
        Me.lblField = New System.Windows.Forms.Label()
        Me.btnCopy = New System.Windows.Forms.Button()
        Me.btnPaste = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblValue
        '
        Me.lblValue.Location = New System.Drawing.Point(8, 40)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(64, 24)
        Me.lblValue.TabIndex = 0
        Me.lblValue.Text = "Value:"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(88, 40)
        Me.txtValue.Multiline = True
        Me.txtValue.Name = "txtValue"
        Me.txtValue.Size = New System.Drawing.Size(416, 128)
        Me.txtValue.TabIndex = 1
        Me.txtValue.Text = ""
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(296, 184)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(400, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        '
        'cboField
        '
        Me.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboField.Location = New System.Drawing.Point(88, 8)
        Me.cboField.Name = "cboField"
        Me.cboField.Size = New System.Drawing.Size(416, 19)
        Me.cboField.TabIndex = 4
        '
        'lblField
        '
        Me.lblField.Location = New System.Drawing.Point(8, 8)
        Me.lblField.Name = "lblField"
        Me.lblField.Size = New System.Drawing.Size(64, 23)
        Me.lblField.TabIndex = 5
        Me.lblField.Text = "Field"
        '
        'btnCopy
        '
        Me.btnCopy.Location = New System.Drawing.Point(88, 184)
        Me.btnCopy.Name = "btnCopy"
        Me.btnCopy.TabIndex = 6
        Me.btnCopy.Text = "C&opy"
        '
        'btnPaste
        '
        Me.btnPaste.Location = New System.Drawing.Point(192, 184)
        Me.btnPaste.Name = "btnPaste"
        Me.btnPaste.TabIndex = 7
        Me.btnPaste.Text = "&Paste"
        '
        'frmInfoChunk
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(514, 231)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnPaste, Me.btnCopy, Me.lblField, Me.cboField, Me.btnCancel, Me.btnOk, Me.lblValue, Me.txtValue})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInfoChunk"
        Me.ShowInTaskbar = False
        Me.Text = "Info Chunk"
        Me.ResumeLayout(False)

    End Sub

End Class
