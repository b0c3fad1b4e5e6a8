''' <summary>
''' Lists the audio items of a package. The list index matches the package index, and open and save
''' rely on that.
''' </summary>
Public Class MultiAud

    Private bf As BaseForm
    Private pf As IAudioPackage

    Public Sub New(ByVal fname As String, ByVal pFile As IAudioPackage, ByVal bform As BaseForm)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.Name = fname
        pf = pFile
        bf = bform
        'Add any initialization after the InitializeComponent() call
        For i As Integer = 0 To pf.itemCount - 1
            ListBox1.Items.Add(pf.item(i))
        Next
    End Sub

    Private Sub open()
        ' Does nothing when no item is selected.
        If ListBox1.SelectedIndex = -1 Then Return
        Dim ai As AudioItem = pf.item(ListBox1.SelectedIndex)
        bf.newAudioForm(ai.itemData)
    End Sub

    Private Sub ListBox1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListBox1.DoubleClick
        open()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        open()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        If ListBox1.SelectedIndex = -1 Then Return
        Dim ai As AudioItem = pf.item(ListBox1.SelectedIndex)
        Dim fs As New frmSaveAudio(ai.itemData)
        fs.ShowDialog(Me)
    End Sub

    Public Sub saveAll()
        Dim ai As AudioItem
        Dim dlg As New MyFileDialog(True)
        dlg.CheckFileExists = False
        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim s As String = dlg.FileName
            ' Keeps only the folder of the chosen path, including the trailing separator. For
            ' "a\b.wav" the prefix is "a\". Each track is written as its name plus ".wav".
            s = s.Substring(0, s.LastIndexOfAny(New Char() {"\"c, "/"c}) + 1)
            Dim iend As Int32 = pf.itemCount
            For i As Int32 = 0 To iend - 1
                ai = pf.item(i)
                ' Each track is wrapped in a new WAVFile and saved with bf as the progress viewer.
                Dim wf As New WAVFile(ai.itemData)
                wf.saveAs(bf, s + ai.name + ".wav")
            Next
            ' The viewer is closed once, after the last track.
            DirectCast(bf, IProgressionViewer).close()
        End If
    End Sub

    Private Sub btnSaveAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveAll.Click
        saveAll()
    End Sub
End Class
