''' <summary>
''' Lists the items of a package. The list index matches the package index, and open and save
''' rely on that.
''' </summary>
Public Class PackageControl

    Private bf As BaseForm
    Private pf As IPackageFile

    Public Sub New(ByVal fname As String, ByVal pFile As IPackageFile, ByVal bform As BaseForm)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Name = fname
        Me.Text = fname
        pf = pFile
        bf = bform
        'Add any initialization after the InitializeComponent() call
        For i As Integer = 0 To pf.itemCount - 1
            ListBox1.Items.Add(pf.item(i))
        Next
    End Sub

    Private Sub open()
        ' Does nothing when no item is selected. The item opens as a file of its own name would.
        If ListBox1.SelectedIndex = -1 Then Return
        Dim pi As PackageItem = pf.item(ListBox1.SelectedIndex)
        bf.testStream(pi.name, pi.itemData)
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        open()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        open()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If ListBox1.SelectedIndex = -1 Then Return
        Dim pi As PackageItem = pf.item(ListBox1.SelectedIndex)
        Dim dlg As New MyFileDialog(True)
        dlg.FileName = pi.name
        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The item's bytes are written as they are.
            Dim bw As New BinaryWriter(New FileStream(dlg.FileName, FileMode.Create))
            pi.itemData.saveToFile(bw)
            bw.Close()
        End If
    End Sub
End Class
