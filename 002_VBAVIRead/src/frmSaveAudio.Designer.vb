Partial Class frmSaveAudio
    Inherits System.Windows.Forms.Form
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents lblFName As System.Windows.Forms.Label
    Friend WithEvents txtFName As System.Windows.Forms.TextBox
    Friend WithEvents cboFileFormat As System.Windows.Forms.ComboBox
    Friend WithEvents lblFileFormat As System.Windows.Forms.Label
    Friend WithEvents btnBrowse As System.Windows.Forms.Button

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
        Me.lblFName = New System.Windows.Forms.Label
        Me.txtFName = New System.Windows.Forms.TextBox
        Me.btnBrowse = New System.Windows.Forms.Button
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.cboFileFormat = New System.Windows.Forms.ComboBox
        Me.lblFileFormat = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblFName
        '
        Me.lblFName.Location = New System.Drawing.Point(16, 24)
        Me.lblFName.Name = "lblFName"
        Me.lblFName.Size = New System.Drawing.Size(80, 23)
        Me.lblFName.TabIndex = 0
        Me.lblFName.Text = "File Name:"
        Me.lblFName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtFName
        '
        Me.txtFName.Location = New System.Drawing.Point(104, 24)
        Me.txtFName.Name = "txtFName"
        Me.txtFName.ReadOnly = True
        Me.txtFName.Size = New System.Drawing.Size(224, 18)
        Me.txtFName.TabIndex = 1
        Me.txtFName.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(336, 24)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "&Browse"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Enabled = False
        Me.btnOk.Location = New System.Drawing.Point(80, 128)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 3
        Me.btnOk.Text = "&Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(248, 128)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "&Cancel"
        '
        'cboFileFormat
        '
        Me.cboFileFormat.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFileFormat.Location = New System.Drawing.Point(104, 72)
        Me.cboFileFormat.Name = "cboFileFormat"
        Me.cboFileFormat.Size = New System.Drawing.Size(224, 19)
        Me.cboFileFormat.TabIndex = 5
        '
        'lblFileFormat
        '
        Me.lblFileFormat.Location = New System.Drawing.Point(16, 72)
        Me.lblFileFormat.Name = "lblFileFormat"
        Me.lblFileFormat.Size = New System.Drawing.Size(80, 23)
        Me.lblFileFormat.TabIndex = 6
        Me.lblFileFormat.Text = "File Format:"
        '
        'frmSaveAudio
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 11)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(432, 189)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblFileFormat, Me.cboFileFormat, Me.btnCancel, Me.btnOk, Me.btnBrowse, Me.txtFName, Me.lblFName})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmSaveAudio"
        Me.ShowInTaskbar = False
        Me.Text = "Save Audio"
        Me.ResumeLayout(False)

    End Sub
End Class
