' Saves an AudioStream to a file the user picks, either as RIFF WAVE through WAVFile or as RAW,
' where each data item in the stream writes itself in turn. Progress goes to the percent control
' through IProgressionViewer. Load fills the format list, and Browse fills the file name and
' enables OK only when a name is present. OK disables the form while it saves, then closes the
' viewer and re-enables the form whether the save succeeded or failed.
Imports System.IO

Public Class frmSaveAudio
    Public theStream As AudioStream

    Public Sub New(ByVal stm As AudioStream)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        theStream = stm

    End Sub

    Private Sub frmSaveAudio_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        cboFileFormat.Items.Clear()
        cboFileFormat.Items.Add("RIFF WAVE")
        cboFileFormat.Items.Add("RAW")
        ' The order of these items must match the Select Case indexes in btnOk_Click: 0 is WAVE
        ' and 1 is RAW.
        cboFileFormat.SelectedIndex = 0
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim dlg As New MyFileDialog(True)
        ' Lets the user type a name for a file that does not exist yet.
        dlg.CheckFileExists = False
        dlg.addFilter("Wave File", "*.WAV")
        dlg.addFilter("MP3 File", "*.MP3")
        dlg.addFilter("MP2 File", "*.MP2")
        dlg.addFilter("AC3 File", "*.AC3")
        dlg.CheckPathExists = True
        If dlg.showDialog(Me) = DialogResult.OK Then
            txtFName.Text = dlg.FileName
        End If
        btnOk.Enabled = (txtFName.Text <> "")
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Dim pv As IProgressionViewer = percent
        pv.resetPercentage("Saving...", Drawing.Color.Wheat)
        ' Prevents a second save from starting while this one runs.
        Enabled = False
        Select Case cboFileFormat.SelectedIndex
            Case 0 ' Wave
                Try
                    Dim wfile As New WAVFile(theStream)
                    wfile.saveAs(pv, txtFName.Text)
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                End Try
            Case 1 ' raw
                Dim lst As ArrayList = theStream.getDataList
                Dim bw As BinaryWriter = Nothing

                Try
                    Dim totalSize As Long = 0
                    Dim i As Integer = 0

                    Dim fstm As Stream

                    ' The StreamWriter only opens or creates the file, and its BaseStream takes
                    ' the binary writes, so closing bw releases the file.
                    fstm = (New StreamWriter(txtFName.Text)).BaseStream
                    bw = New BinaryWriter(fstm)

                    ' The first pass sums the item sizes so the progress bar has a total before
                    ' anything is written.
                    While i < lst.Count
                        totalSize += CType(lst(i), IStreamData).getSize
                        i += 1
                    End While

                    pv.changePercentage(CType(0, Long), totalSize)
                    i = 0
                    ' A cancel stops the loop between items, and the file keeps only the items
                    ' written so far.
                    While i < lst.Count And Not pv.isCancelled
                        Dim x As IStreamData = CType(lst(i), IStreamData)

                        x.saveToFile(bw)

                        ' Progress is measured by bytes written: for items of 4000 and 6000 bytes,
                        ' the position after the first item is 4000 of 10000.
                        pv.changePercentage(bw.BaseStream.Position)
                        i += 1
                    End While
                    bw.Close()
                Catch ex As Exception
                    ' bw is still Nothing if opening the file threw.
                    If bw IsNot Nothing Then bw.Close()
                    System.Windows.Forms.MessageBox.Show(ex.Message)
                End Try
        End Select
        pv.close()
        Enabled = True

    End Sub
End Class
