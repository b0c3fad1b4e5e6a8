''' <summary>
''' Exports MKV timecodes from the ASCFile passed to the constructor. On load, and again on Browse,
''' it shows a MyFileDialog prefilled with txtOutput and stores the chosen path, with each using its
''' own settings key. Save checks that the path is not empty; if it is, it reopens Browse and stops.
''' It then parses txtFrames and rejects a frame count of zero or less. Only after both checks does
''' it call SaveMKVTimecode with the path, the frame count and percent, then close percent and the
''' form. Any exception, such as from CInt on non-numeric text like "abc", shows one generic message
''' and leaves the form open.
''' </summary>
Friend Class frmExpMKVTC
    Inherits System.Windows.Forms.Form

    Private asc As ASCFile

    Public Sub New(ByVal asc As ASCFile)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.asc = asc
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        Dim f As MyFileDialog = New MyFileDialog(True, "dallalix", "AVIRead", "ExportMKVTC")
        f.FileName = Me.txtOutput.Text
        If f.showDialog(Me) = DialogResult.OK Then
            Me.txtOutput.Text = f.FileName
        End If
    End Sub

    Private Sub frmExpMKVTC_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim f As MyFileDialog = New MyFileDialog(True, "dallalix", "AVIRead", "ExportMKVTCSave")
        f.FileName = Me.txtOutput.Text
        If f.showDialog(Me) = DialogResult.OK Then
            Me.txtOutput.Text = f.FileName
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Try
            If Me.txtOutput.Text = "" Then
                MessageBox.Show("Please select output file")
                Me.txtOutput.Focus()
                Me.btnBrowse_Click(Nothing, Nothing)
                Exit Sub
            End If

            Dim numFrames As Integer = CInt(Me.txtFrames.Text)
            If numFrames <= 0 Then
                MessageBox.Show("Video is at least 1 frame")
                Me.txtFrames.Focus()
                Exit Sub
            End If
            asc.SaveMKVTimecode(Me.txtOutput.Text, numFrames, percent)
            percent.close()
            Me.Close()
        Catch ex As Exception
            MessageBox.Show("Please check your input")
        End Try
    End Sub

End Class
