<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPAR
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtLeft As System.Windows.Forms.TextBox
    Friend WithEvents txtBottom As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtTop As System.Windows.Forms.TextBox
    Friend WithEvents txtRight As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents grpAR As System.Windows.Forms.GroupBox
    Friend WithEvents radCustom As System.Windows.Forms.RadioButton
    Friend WithEvents txtARH As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtARV As System.Windows.Forms.TextBox
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents radSquare As System.Windows.Forms.RadioButton
    Friend WithEvents radNTSC43 As System.Windows.Forms.RadioButton
    Friend WithEvents radNTSC169 As System.Windows.Forms.RadioButton

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.txtLeft = New System.Windows.Forms.TextBox()
        Me.txtBottom = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtTop = New System.Windows.Forms.TextBox()
        Me.txtRight = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.grpAR = New System.Windows.Forms.GroupBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.radSquare = New System.Windows.Forms.RadioButton()
        Me.radNTSC43 = New System.Windows.Forms.RadioButton()
        Me.radNTSC169 = New System.Windows.Forms.RadioButton()
        Me.radCustom = New System.Windows.Forms.RadioButton()
        Me.txtARH = New System.Windows.Forms.TextBox()
        Me.txtARV = New System.Windows.Forms.TextBox()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.grpAR.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(0, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(88, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Crop Left:"
        '
        'txtLeft
        '
        Me.txtLeft.Location = New System.Drawing.Point(96, 56)
        Me.txtLeft.Name = "txtLeft"
        Me.txtLeft.TabIndex = 2
        Me.txtLeft.Text = "0"
        '
        'txtBottom
        '
        Me.txtBottom.Location = New System.Drawing.Point(96, 32)
        Me.txtBottom.Name = "txtBottom"
        Me.txtBottom.TabIndex = 1
        Me.txtBottom.Text = "0"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(0, 32)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(88, 23)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Crop Bottom:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(0, 8)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(88, 23)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Crop Top:"
        '
        'txtTop
        '
        Me.txtTop.Location = New System.Drawing.Point(96, 8)
        Me.txtTop.Name = "txtTop"
        Me.txtTop.TabIndex = 0
        Me.txtTop.Text = "0"
        '
        'txtRight
        '
        Me.txtRight.Location = New System.Drawing.Point(96, 80)
        Me.txtRight.Name = "txtRight"
        Me.txtRight.TabIndex = 3
        Me.txtRight.Text = "0"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(0, 80)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 23)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Crop Right:"
        '
        'grpAR
        '
        Me.grpAR.Controls.Add(Me.Label5)
        Me.grpAR.Controls.Add(Me.radSquare)
        Me.grpAR.Controls.Add(Me.radNTSC43)
        Me.grpAR.Controls.Add(Me.radNTSC169)
        Me.grpAR.Controls.Add(Me.radCustom)
        Me.grpAR.Controls.Add(Me.txtARH)
        Me.grpAR.Controls.Add(Me.txtARV)
        Me.grpAR.Location = New System.Drawing.Point(8, 112)
        Me.grpAR.Name = "grpAR"
        Me.grpAR.Size = New System.Drawing.Size(280, 120)
        Me.grpAR.TabIndex = 2
        Me.grpAR.TabStop = False
        Me.grpAR.Text = "Ratio"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(152, 88)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(16, 23)
        Me.Label5.TabIndex = 2
        Me.Label5.Text = ":"
        '
        'radSquare
        '
        Me.radSquare.Checked = True
        Me.radSquare.Location = New System.Drawing.Point(16, 16)
        Me.radSquare.Name = "radSquare"
        Me.radSquare.Size = New System.Drawing.Size(176, 24)
        Me.radSquare.TabIndex = 0
        Me.radSquare.TabStop = True
        Me.radSquare.Text = "Square Pixel/BD"
        '
        'radNTSC43
        '
        Me.radNTSC43.Location = New System.Drawing.Point(16, 40)
        Me.radNTSC43.Name = "radNTSC43"
        Me.radNTSC43.Size = New System.Drawing.Size(176, 24)
        Me.radNTSC43.TabIndex = 1
        Me.radNTSC43.Text = "NTSC 4:3"
        '
        'radNTSC169
        '
        Me.radNTSC169.Location = New System.Drawing.Point(16, 64)
        Me.radNTSC169.Name = "radNTSC169"
        Me.radNTSC169.Size = New System.Drawing.Size(176, 24)
        Me.radNTSC169.TabIndex = 2
        Me.radNTSC169.Text = "NTSC 16:9"
        '
        'radCustom
        '
        Me.radCustom.Location = New System.Drawing.Point(16, 88)
        Me.radCustom.Name = "radCustom"
        Me.radCustom.Size = New System.Drawing.Size(88, 24)
        Me.radCustom.TabIndex = 3
        Me.radCustom.Text = "Custom"
        '
        'txtARH
        '
        Me.txtARH.Location = New System.Drawing.Point(104, 88)
        Me.txtARH.Name = "txtARH"
        Me.txtARH.ReadOnly = True
        Me.txtARH.Size = New System.Drawing.Size(48, 19)
        Me.txtARH.TabIndex = 4
        Me.txtARH.Text = "1"
        '
        'txtARV
        '
        Me.txtARV.Location = New System.Drawing.Point(176, 88)
        Me.txtARV.Name = "txtARV"
        Me.txtARV.ReadOnly = True
        Me.txtARV.Size = New System.Drawing.Size(48, 19)
        Me.txtARV.TabIndex = 5
        Me.txtARV.Text = "1"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(160, 240)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(64, 240)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.TabIndex = 4
        Me.btnOK.Text = "OK"
        '
        'frmPAR
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(292, 273)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpAR)
        Me.Controls.Add(Me.txtLeft)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.txtBottom)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.txtTop)
        Me.Controls.Add(Me.txtRight)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPAR"
        Me.Text = "Aspect Ratio"
        Me.grpAR.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
