Partial Class PSSADPCMImport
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
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtInterleave As System.Windows.Forms.TextBox
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtSFreq As System.Windows.Forms.TextBox
    Friend WithEvents txtFName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNChannel As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtEnd As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents txtStart As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtFName = New System.Windows.Forms.TextBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtNChannel = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtSFreq = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtInterleave = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtStart = New System.Windows.Forms.TextBox()
        Me.txtEnd = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Source File:"
        '
        'txtFName
        '
        Me.txtFName.Location = New System.Drawing.Point(168, 8)
        Me.txtFName.Name = "txtFName"
        Me.txtFName.ReadOnly = True
        Me.txtFName.Size = New System.Drawing.Size(216, 19)
        Me.txtFName.TabIndex = 1
        Me.txtFName.Text = ""
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(408, 8)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.TabIndex = 2
        Me.btnBrowse.Text = "&Browse"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(144, 23)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Number of channels:"
        '
        'txtNChannel
        '
        Me.txtNChannel.Location = New System.Drawing.Point(168, 112)
        Me.txtNChannel.Name = "txtNChannel"
        Me.txtNChannel.Size = New System.Drawing.Size(40, 19)
        Me.txtNChannel.TabIndex = 4
        Me.txtNChannel.Text = "2"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 152)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(144, 16)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Sampling Frequency:"
        '
        'txtSFreq
        '
        Me.txtSFreq.Location = New System.Drawing.Point(168, 152)
        Me.txtSFreq.Name = "txtSFreq"
        Me.txtSFreq.TabIndex = 6
        Me.txtSFreq.Text = "48000"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(280, 152)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 7
        Me.Label4.Text = "Hz"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 192)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 8
        Me.Label5.Text = "Interleaving:"
        '
        'txtInterleave
        '
        Me.txtInterleave.Location = New System.Drawing.Point(168, 192)
        Me.txtInterleave.Name = "txtInterleave"
        Me.txtInterleave.Size = New System.Drawing.Size(72, 19)
        Me.txtInterleave.TabIndex = 9
        Me.txtInterleave.Text = "2"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(408, 184)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 10
        Me.btnCancel.Text = "&Cancel"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(408, 144)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 24)
        Me.btnOk.TabIndex = 11
        Me.btnOk.Text = "&Ok"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(8, 40)
        Me.Label6.Name = "Label6"
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "File range start:"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(8, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "File range end:"
        '
        'txtStart
        '
        Me.txtStart.Location = New System.Drawing.Point(168, 40)
        Me.txtStart.Name = "txtStart"
        Me.txtStart.TabIndex = 14
        Me.txtStart.Text = "0"
        '
        'txtEnd
        '
        Me.txtEnd.Location = New System.Drawing.Point(168, 72)
        Me.txtEnd.Name = "txtEnd"
        Me.txtEnd.TabIndex = 15
        Me.txtEnd.Text = "-1"
        '
        'PSSADPCMImport
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(520, 223)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.txtEnd, Me.txtStart, Me.Label7, Me.Label6, Me.btnOk, Me.btnCancel, Me.txtInterleave, Me.Label5, Me.Label4, Me.txtSFreq, Me.Label3, Me.txtNChannel, Me.Label2, Me.btnBrowse, Me.txtFName, Me.Label1})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PSSADPCMImport"
        Me.Text = "PSSADPCMImport"
        Me.ResumeLayout(False)

    End Sub

End Class
