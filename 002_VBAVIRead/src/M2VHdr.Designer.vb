Partial Class M2VHdr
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
    Friend WithEvents lblWidth As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtFrameRate As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents txtIntraQuant As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveFormula As System.Windows.Forms.Button
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents txtInterQuant As System.Windows.Forms.TextBox
    Friend WithEvents txtIntraAdd As System.Windows.Forms.TextBox
    Friend WithEvents txtWidth As System.Windows.Forms.TextBox
    Friend WithEvents txtHeight As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtIntraMul As System.Windows.Forms.TextBox
    Friend WithEvents txtAR As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtBitRate As System.Windows.Forms.TextBox
    Friend WithEvents txtVBVBuffer As System.Windows.Forms.TextBox
    Friend WithEvents txtARVal As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents txtFRVal As System.Windows.Forms.TextBox
    Friend WithEvents txtBRVal As System.Windows.Forms.TextBox
    Friend WithEvents txtVBVVal As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtMatrixName As System.Windows.Forms.TextBox
    Friend WithEvents btnSaveName As System.Windows.Forms.Button
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtInterMul As System.Windows.Forms.TextBox
    Friend WithEvents txtInterAdd As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lblWidth = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtIntraQuant = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txtInterQuant = New System.Windows.Forms.TextBox()
        Me.txtWidth = New System.Windows.Forms.TextBox()
        Me.txtHeight = New System.Windows.Forms.TextBox()
        Me.txtAR = New System.Windows.Forms.TextBox()
        Me.txtFrameRate = New System.Windows.Forms.TextBox()
        Me.txtBitRate = New System.Windows.Forms.TextBox()
        Me.txtVBVBuffer = New System.Windows.Forms.TextBox()
        Me.txtARVal = New System.Windows.Forms.TextBox()
        Me.txtFRVal = New System.Windows.Forms.TextBox()
        Me.txtBRVal = New System.Windows.Forms.TextBox()
        Me.txtVBVVal = New System.Windows.Forms.TextBox()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.txtMatrixName = New System.Windows.Forms.TextBox()
        Me.btnSaveName = New System.Windows.Forms.Button()
        Me.txtInterMul = New System.Windows.Forms.TextBox()
        Me.txtInterAdd = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.txtIntraMul = New System.Windows.Forms.TextBox()
        Me.txtIntraAdd = New System.Windows.Forms.TextBox()
        Me.btnSaveFormula = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblWidth
        '
        Me.lblWidth.Location = New System.Drawing.Point(8, 16)
        Me.lblWidth.Name = "lblWidth"
        Me.lblWidth.Size = New System.Drawing.Size(96, 16)
        Me.lblWidth.TabIndex = 0
        Me.lblWidth.Text = "Width:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(96, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Height:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(96, 16)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "Aspect Ratio:"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 112)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(104, 16)
        Me.Label3.TabIndex = 0
        Me.Label3.Text = "Frame Rate:"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(8, 144)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(88, 16)
        Me.Label4.TabIndex = 0
        Me.Label4.Text = "Bit Rate:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(8, 176)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(160, 16)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "VBV Buffer size value::"
        '
        'txtIntraQuant
        '
        Me.txtIntraQuant.Location = New System.Drawing.Point(16, 232)
        Me.txtIntraQuant.Multiline = True
        Me.txtIntraQuant.Name = "txtIntraQuant"
        Me.txtIntraQuant.ReadOnly = True
        Me.txtIntraQuant.Size = New System.Drawing.Size(176, 152)
        Me.txtIntraQuant.TabIndex = 1
        Me.txtIntraQuant.Text = "TextBox1"
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(16, 208)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(152, 23)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Intra Quantization Matrix"
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(272, 208)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(192, 23)
        Me.Label7.TabIndex = 3
        Me.Label7.Text = "Non-Intra Quantization Matrix"
        '
        'txtInterQuant
        '
        Me.txtInterQuant.Location = New System.Drawing.Point(280, 232)
        Me.txtInterQuant.Multiline = True
        Me.txtInterQuant.Name = "txtInterQuant"
        Me.txtInterQuant.ReadOnly = True
        Me.txtInterQuant.Size = New System.Drawing.Size(176, 152)
        Me.txtInterQuant.TabIndex = 1
        Me.txtInterQuant.Text = "TextBox1"
        '
        'txtWidth
        '
        Me.txtWidth.Location = New System.Drawing.Point(192, 16)
        Me.txtWidth.Name = "txtWidth"
        Me.txtWidth.ReadOnly = True
        Me.txtWidth.TabIndex = 4
        Me.txtWidth.Text = "TextBox1"
        '
        'txtHeight
        '
        Me.txtHeight.Location = New System.Drawing.Point(192, 48)
        Me.txtHeight.Name = "txtHeight"
        Me.txtHeight.ReadOnly = True
        Me.txtHeight.TabIndex = 4
        Me.txtHeight.Text = "TextBox1"
        '
        'txtAR
        '
        Me.txtAR.Location = New System.Drawing.Point(192, 80)
        Me.txtAR.Name = "txtAR"
        Me.txtAR.ReadOnly = True
        Me.txtAR.TabIndex = 4
        Me.txtAR.Text = "TextBox1"
        '
        'txtFrameRate
        '
        Me.txtFrameRate.Location = New System.Drawing.Point(192, 112)
        Me.txtFrameRate.Name = "txtFrameRate"
        Me.txtFrameRate.ReadOnly = True
        Me.txtFrameRate.TabIndex = 4
        Me.txtFrameRate.Text = "TextBox1"
        '
        'txtBitRate
        '
        Me.txtBitRate.Location = New System.Drawing.Point(192, 144)
        Me.txtBitRate.Name = "txtBitRate"
        Me.txtBitRate.ReadOnly = True
        Me.txtBitRate.TabIndex = 4
        Me.txtBitRate.Text = "TextBox1"
        '
        'txtVBVBuffer
        '
        Me.txtVBVBuffer.Location = New System.Drawing.Point(192, 176)
        Me.txtVBVBuffer.Name = "txtVBVBuffer"
        Me.txtVBVBuffer.ReadOnly = True
        Me.txtVBVBuffer.TabIndex = 4
        Me.txtVBVBuffer.Text = "TextBox1"
        '
        'txtARVal
        '
        Me.txtARVal.Location = New System.Drawing.Point(312, 80)
        Me.txtARVal.Name = "txtARVal"
        Me.txtARVal.ReadOnly = True
        Me.txtARVal.TabIndex = 4
        Me.txtARVal.Text = "TextBox1"
        '
        'txtFRVal
        '
        Me.txtFRVal.Location = New System.Drawing.Point(312, 112)
        Me.txtFRVal.Name = "txtFRVal"
        Me.txtFRVal.ReadOnly = True
        Me.txtFRVal.TabIndex = 4
        Me.txtFRVal.Text = "TextBox1"
        '
        'txtBRVal
        '
        Me.txtBRVal.Location = New System.Drawing.Point(312, 144)
        Me.txtBRVal.Name = "txtBRVal"
        Me.txtBRVal.ReadOnly = True
        Me.txtBRVal.TabIndex = 4
        Me.txtBRVal.Text = "TextBox1"
        '
        'txtVBVVal
        '
        Me.txtVBVVal.Location = New System.Drawing.Point(312, 176)
        Me.txtVBVVal.Name = "txtVBVVal"
        Me.txtVBVVal.ReadOnly = True
        Me.txtVBVVal.TabIndex = 4
        Me.txtVBVVal.Text = "TextBox1"
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(288, 400)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.TabIndex = 5
        Me.btnSave.Text = "&Save Matrix"
        '
        'txtMatrixName
        '
        Me.txtMatrixName.Location = New System.Drawing.Point(16, 400)
        Me.txtMatrixName.Name = "txtMatrixName"
        Me.txtMatrixName.Size = New System.Drawing.Size(120, 19)
        Me.txtMatrixName.TabIndex = 6
        Me.txtMatrixName.Text = ""
        '
        'btnSaveName
        '
        Me.btnSaveName.Location = New System.Drawing.Point(184, 400)
        Me.btnSaveName.Name = "btnSaveName"
        Me.btnSaveName.TabIndex = 7
        Me.btnSaveName.Text = "Save &name"
        '
        'txtInterMul
        '
        Me.txtInterMul.Location = New System.Drawing.Point(464, 280)
        Me.txtInterMul.Name = "txtInterMul"
        Me.txtInterMul.Size = New System.Drawing.Size(40, 19)
        Me.txtInterMul.TabIndex = 8
        Me.txtInterMul.Text = "1"
        '
        'txtInterAdd
        '
        Me.txtInterAdd.Location = New System.Drawing.Point(464, 336)
        Me.txtInterAdd.Name = "txtInterAdd"
        Me.txtInterAdd.Size = New System.Drawing.Size(40, 19)
        Me.txtInterAdd.TabIndex = 9
        Me.txtInterAdd.Text = "0"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(464, 256)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(56, 23)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "Multiply"
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(464, 312)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(48, 23)
        Me.Label9.TabIndex = 11
        Me.Label9.Text = "Add"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(200, 312)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(48, 23)
        Me.Label10.TabIndex = 11
        Me.Label10.Text = "Add"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(200, 256)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(56, 23)
        Me.Label11.TabIndex = 10
        Me.Label11.Text = "Multiply"
        '
        'txtIntraMul
        '
        Me.txtIntraMul.Location = New System.Drawing.Point(200, 280)
        Me.txtIntraMul.Name = "txtIntraMul"
        Me.txtIntraMul.Size = New System.Drawing.Size(40, 19)
        Me.txtIntraMul.TabIndex = 8
        Me.txtIntraMul.Text = "1"
        '
        'txtIntraAdd
        '
        Me.txtIntraAdd.Location = New System.Drawing.Point(200, 336)
        Me.txtIntraAdd.Name = "txtIntraAdd"
        Me.txtIntraAdd.Size = New System.Drawing.Size(40, 19)
        Me.txtIntraAdd.TabIndex = 9
        Me.txtIntraAdd.Text = "0"
        '
        'btnSaveFormula
        '
        Me.btnSaveFormula.Location = New System.Drawing.Point(392, 400)
        Me.btnSaveFormula.Name = "btnSaveFormula"
        Me.btnSaveFormula.Size = New System.Drawing.Size(120, 23)
        Me.btnSaveFormula.TabIndex = 12
        Me.btnSaveFormula.Text = "Save with Formula"
        '
        'M2VHdr
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(544, 447)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.btnSaveFormula, Me.Label9, Me.Label8, Me.txtInterAdd, Me.txtInterMul, Me.btnSaveName, Me.txtMatrixName, Me.btnSave, Me.txtWidth, Me.Label7, Me.Label6, Me.txtIntraQuant, Me.lblWidth, Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.txtInterQuant, Me.txtHeight, Me.txtAR, Me.txtFrameRate, Me.txtBitRate, Me.txtVBVBuffer, Me.txtARVal, Me.txtFRVal, Me.txtBRVal, Me.txtVBVVal, Me.Label10, Me.Label11, Me.txtIntraMul, Me.txtIntraAdd})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "M2VHdr"
        Me.Text = "M2VHdr"
        Me.ResumeLayout(False)

    End Sub

End Class
