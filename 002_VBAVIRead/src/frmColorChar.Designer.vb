Partial Class frmColorChar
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
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cboYUV As System.Windows.Forms.ComboBox
    Friend WithEvents cboTransfer As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents cboCoord As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboFieldOrder As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.cboYUV = New System.Windows.Forms.ComboBox
        Me.cboTransfer = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.cboCoord = New System.Windows.Forms.ComboBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.cboFieldOrder = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 0)
        Me.Label1.Name = "Label1"
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "YUV Colorspace"
        '
        'cboYUV
        '
        Me.cboYUV.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboYUV.Items.AddRange(New Object() {"Unspecified", "Bt.601 (PC Default)", "Bt.709 (DVD Default)", "SMPTE 240M (NTSC)"})
        Me.cboYUV.Location = New System.Drawing.Point(112, 0)
        Me.cboYUV.Name = "cboYUV"
        Me.cboYUV.Size = New System.Drawing.Size(136, 20)
        Me.cboYUV.TabIndex = 1
        '
        'cboTransfer
        '
        Me.cboTransfer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransfer.Items.AddRange(New Object() {"Unspecified", "sRGB (PC Default?)", "Constant Gamma (Bt.601)", "Bt.709 (DVD Default)", "SMPTE 240M (NTSC)"})
        Me.cboTransfer.Location = New System.Drawing.Point(112, 24)
        Me.cboTransfer.Name = "cboTransfer"
        Me.cboTransfer.Size = New System.Drawing.Size(136, 20)
        Me.cboTransfer.TabIndex = 1
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 24)
        Me.Label2.Name = "Label2"
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Transfer Func"
        '
        'cboCoord
        '
        Me.cboCoord.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCoord.Items.AddRange(New Object() {"Unspecified", "sRGB / Bt.709 (DVD Default)", "SMPTE 240M (NTSC)"})
        Me.cboCoord.Location = New System.Drawing.Point(112, 48)
        Me.cboCoord.Name = "cboCoord"
        Me.cboCoord.Size = New System.Drawing.Size(136, 20)
        Me.cboCoord.TabIndex = 1
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(0, 48)
        Me.Label3.Name = "Label3"
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Color Coordinate"
        '
        'btnOk
        '
        Me.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOk.Location = New System.Drawing.Point(112, 96)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.TabIndex = 2
        Me.btnOk.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(192, 96)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(256, 48)
        Me.Label4.Name = "Label4"
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Not supported yet"
        '
        'cboFieldOrder
        '
        Me.cboFieldOrder.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFieldOrder.Items.AddRange(New Object() {"Frame based", "Top Field First", "Bottom Field First", "FieldRearr TFF", "FieldRearr BFF"})
        Me.cboFieldOrder.Location = New System.Drawing.Point(112, 72)
        Me.cboFieldOrder.Name = "cboFieldOrder"
        Me.cboFieldOrder.Size = New System.Drawing.Size(136, 20)
        Me.cboFieldOrder.TabIndex = 1
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(0, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Field Order"
        '
        'frmColorChar
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(368, 127)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.cboYUV)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.cboTransfer)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.cboCoord)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.cboFieldOrder)
        Me.Controls.Add(Me.Label5)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "frmColorChar"
        Me.Text = "Video Characteristic"
        Me.ResumeLayout(False)

    End Sub

End Class
