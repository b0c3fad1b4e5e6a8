<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRAWFormat
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtFrequency As System.Windows.Forms.TextBox
    Friend WithEvents txtChannels As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents radBit8 As System.Windows.Forms.RadioButton
    Friend WithEvents radBit16 As System.Windows.Forms.RadioButton
    Friend WithEvents radBit24 As System.Windows.Forms.RadioButton
    Friend WithEvents radBit32 As System.Windows.Forms.RadioButton
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtFrequency = New System.Windows.Forms.TextBox
        Me.txtChannels = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.radBit8 = New System.Windows.Forms.RadioButton
        Me.radBit16 = New System.Windows.Forms.RadioButton
        Me.radBit24 = New System.Windows.Forms.RadioButton
        Me.radBit32 = New System.Windows.Forms.RadioButton
        Me.btnOk = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Frequency:"
        '
        'txtFrequency
        '
        Me.txtFrequency.Location = New System.Drawing.Point(88, 8)
        Me.txtFrequency.Name = "txtFrequency"
        Me.txtFrequency.TabIndex = 1
        Me.txtFrequency.Text = "48000"
        '
        'txtChannels
        '
        Me.txtChannels.Location = New System.Drawing.Point(88, 32)
        Me.txtChannels.Name = "txtChannels"
        Me.txtChannels.Size = New System.Drawing.Size(48, 19)
        Me.txtChannels.TabIndex = 1
        Me.txtChannels.Text = "2"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(80, 23)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Channels:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(80, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Bits"
        '
        'radBit8
        '
        Me.radBit8.Location = New System.Drawing.Point(88, 56)
        Me.radBit8.Name = "radBit8"
        Me.radBit8.TabIndex = 3
        Me.radBit8.Text = "8 Bits"
        '
        'radBit16
        '
        Me.radBit16.Checked = True
        Me.radBit16.Location = New System.Drawing.Point(88, 80)
        Me.radBit16.Name = "radBit16"
        Me.radBit16.TabIndex = 3
        Me.radBit16.TabStop = True
        Me.radBit16.Text = "16 Bits"
        '
        'radBit24
        '
        Me.radBit24.Location = New System.Drawing.Point(88, 104)
        Me.radBit24.Name = "radBit24"
        Me.radBit24.TabIndex = 3
        Me.radBit24.Text = "24 Bits"
        '
        'radBit32
        '
        Me.radBit32.Location = New System.Drawing.Point(88, 128)
        Me.radBit32.Name = "radBit32"
        Me.radBit32.TabIndex = 3
        Me.radBit32.Text = "32 Bits"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(80, 152)
        Me.btnOk.Name = "btnOk"
        Me.btnOk.Size = New System.Drawing.Size(72, 24)
        Me.btnOk.TabIndex = 4
        Me.btnOk.Text = "Ok"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(168, 152)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(72, 24)
        Me.btnCancel.TabIndex = 4
        Me.btnCancel.Text = "Cancel"
        '
        'frmRAWFormat
        '
        Me.AcceptButton = Me.btnOk
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(280, 199)
        Me.Controls.Add(Me.btnOk)
        Me.Controls.Add(Me.radBit8)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtFrequency)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtChannels)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.radBit16)
        Me.Controls.Add(Me.radBit24)
        Me.Controls.Add(Me.radBit32)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmRAWFormat"
        Me.Text = "frmRAWFormat"
        Me.ResumeLayout(False)

    End Sub

End Class
