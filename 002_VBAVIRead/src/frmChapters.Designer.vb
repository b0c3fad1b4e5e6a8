Partial Friend Class frmChapters
	Inherits System.Windows.Forms.Form

    Friend WithEvents lbChapter As System.Windows.Forms.ListBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents btnMoveTo As System.Windows.Forms.Button
    Friend WithEvents btnClose As System.Windows.Forms.Button
    Friend WithEvents txtFrameNo As System.Windows.Forms.TextBox
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnRefresh As System.Windows.Forms.Button
    Friend WithEvents btnRemove As System.Windows.Forms.Button
    Friend WithEvents btnImport As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnAlign As System.Windows.Forms.Button
    Friend WithEvents btnSaveName As System.Windows.Forms.Button
    Friend WithEvents btnLoadNames As System.Windows.Forms.Button

	'Form overrides dispose to clean up the component list.
	Protected Overloads Overrides Sub Dispose(ByVal Disposing As Boolean)
		If Disposing Then
			If Not components Is Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(Disposing)
	End Sub
	
	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer
	
	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.lbChapter = New System.Windows.Forms.ListBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.btnMoveTo = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.txtFrameNo = New System.Windows.Forms.TextBox
        Me.txtName = New System.Windows.Forms.TextBox
        Me.btnAdd = New System.Windows.Forms.Button
        Me.btnRefresh = New System.Windows.Forms.Button
        Me.btnRemove = New System.Windows.Forms.Button
        Me.btnImport = New System.Windows.Forms.Button
        Me.btnExport = New System.Windows.Forms.Button
        Me.btnAlign = New System.Windows.Forms.Button
        Me.btnSaveName = New System.Windows.Forms.Button
        Me.btnLoadNames = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lbChapter
        '
        Me.lbChapter.Dock = System.Windows.Forms.DockStyle.Left
        Me.lbChapter.ItemHeight = 12
        Me.lbChapter.Location = New System.Drawing.Point(0, 0)
        Me.lbChapter.Name = "lbChapter"
        Me.lbChapter.Size = New System.Drawing.Size(136, 328)
        Me.lbChapter.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(144, 22)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 21)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Frame No:"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(144, 66)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(72, 22)
        Me.Label2.TabIndex = 1
        Me.Label2.Text = "Name:"
        '
        'btnMoveTo
        '
        Me.btnMoveTo.Location = New System.Drawing.Point(160, 207)
        Me.btnMoveTo.Name = "btnMoveTo"
        Me.btnMoveTo.Size = New System.Drawing.Size(75, 21)
        Me.btnMoveTo.TabIndex = 2
        Me.btnMoveTo.Text = "&Move To"
        '
        'btnClose
        '
        Me.btnClose.Location = New System.Drawing.Point(272, 118)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 21)
        Me.btnClose.TabIndex = 2
        Me.btnClose.Text = "&Close"
        '
        'txtFrameNo
        '
        Me.txtFrameNo.Location = New System.Drawing.Point(224, 22)
        Me.txtFrameNo.Name = "txtFrameNo"
        Me.txtFrameNo.ReadOnly = True
        Me.txtFrameNo.Size = New System.Drawing.Size(64, 19)
        Me.txtFrameNo.TabIndex = 3
        Me.txtFrameNo.Text = "0"
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(224, 66)
        Me.txtName.Name = "txtName"
        Me.txtName.ReadOnly = True
        Me.txtName.Size = New System.Drawing.Size(136, 19)
        Me.txtName.TabIndex = 3
        Me.txtName.Text = ""
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(160, 118)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 21)
        Me.btnAdd.TabIndex = 2
        Me.btnAdd.Text = "&Add"
        '
        'btnRefresh
        '
        Me.btnRefresh.Location = New System.Drawing.Point(272, 162)
        Me.btnRefresh.Name = "btnRefresh"
        Me.btnRefresh.Size = New System.Drawing.Size(75, 22)
        Me.btnRefresh.TabIndex = 4
        Me.btnRefresh.Text = "&Refresh"
        '
        'btnRemove
        '
        Me.btnRemove.Location = New System.Drawing.Point(160, 162)
        Me.btnRemove.Name = "btnRemove"
        Me.btnRemove.Size = New System.Drawing.Size(75, 22)
        Me.btnRemove.TabIndex = 2
        Me.btnRemove.Text = "R&emove"
        '
        'btnImport
        '
        Me.btnImport.Location = New System.Drawing.Point(272, 207)
        Me.btnImport.Name = "btnImport"
        Me.btnImport.Size = New System.Drawing.Size(75, 21)
        Me.btnImport.TabIndex = 2
        Me.btnImport.Text = "&Import"
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(160, 256)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(75, 21)
        Me.btnExport.TabIndex = 2
        Me.btnExport.Text = "E&xport"
        '
        'btnAlign
        '
        Me.btnAlign.Location = New System.Drawing.Point(272, 256)
        Me.btnAlign.Name = "btnAlign"
        Me.btnAlign.Size = New System.Drawing.Size(75, 21)
        Me.btnAlign.TabIndex = 2
        Me.btnAlign.Text = "A&lian"
        '
        'btnSaveName
        '
        Me.btnSaveName.Location = New System.Drawing.Point(160, 304)
        Me.btnSaveName.Name = "btnSaveName"
        Me.btnSaveName.Size = New System.Drawing.Size(75, 32)
        Me.btnSaveName.TabIndex = 2
        Me.btnSaveName.Text = "&Save Names"
        '
        'btnLoadNames
        '
        Me.btnLoadNames.Location = New System.Drawing.Point(272, 304)
        Me.btnLoadNames.Name = "btnLoadNames"
        Me.btnLoadNames.Size = New System.Drawing.Size(75, 32)
        Me.btnLoadNames.TabIndex = 2
        Me.btnLoadNames.Text = "Load &Names"
        '
        'frmChapters
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 12)
        Me.ClientSize = New System.Drawing.Size(376, 336)
        Me.Controls.Add(Me.btnRefresh)
        Me.Controls.Add(Me.txtFrameNo)
        Me.Controls.Add(Me.btnMoveTo)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.lbChapter)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.txtName)
        Me.Controls.Add(Me.btnAdd)
        Me.Controls.Add(Me.btnRemove)
        Me.Controls.Add(Me.btnImport)
        Me.Controls.Add(Me.btnExport)
        Me.Controls.Add(Me.btnAlign)
        Me.Controls.Add(Me.btnSaveName)
        Me.Controls.Add(Me.btnLoadNames)
        Me.Name = "frmChapters"
        Me.Text = "frmChapters"
        Me.ResumeLayout(False)

    End Sub
End Class
