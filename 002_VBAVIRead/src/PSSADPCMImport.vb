' A dialog that reads raw ADPCM parameters from text boxes and builds an AudioStream over a byte
' range of a file. The parameters are a file path, channel count, sample rate, interleave and a
' start and end offset. Browse fills the path through MyFileDialog. OK parses and range-checks
' every field, derives a WAVEFORMATEX from them, and wraps the file range in a FileData inside an
' ArrayList. It then stores the new stream in astm and closes the form, so the caller reads astm
' after the dialog returns.
Imports System.IO

Public Class PSSADPCMImport

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Assigned only when OK passes every check and loading succeeds; otherwise it keeps whatever
    ''' value it had, Nothing on a fresh form.
    ''' </summary>
    Friend astm As AudioStream

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        ' Seeded with the current text so the dialog starts at the previous choice; the text box
        ' only changes when the user confirms.
        Dim mfd As New MyFileDialog(False)
        mfd.FileName = txtFName.Text
        If mfd.showDialog(Me) = DialogResult.OK Then
            txtFName.Text = mfd.FileName
        End If
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        If txtFName.Text = "" Then
            Windows.Forms.MessageBox.Show("Please select a file", "Error")
            Return
        End If
        Dim nChannel As Integer
        Dim sfreq As Integer
        Dim interleave As Integer
        Dim fileStart As Long
        Dim fileEnd As Long
        ' Any non-numeric or out-of-range text makes CInt or CLng throw, and all such failures get
        ' the same single message.
        Try
            nChannel = CInt(txtNChannel.Text)
            sfreq = CInt(txtSFreq.Text)
            interleave = CInt(txtInterleave.Text)
            fileStart = CLng(txtStart.Text)
            fileEnd = CLng(txtEnd.Text)
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Please enter numbers", "Error")
            Return
        End Try
        If fileStart >= fileEnd Then
            Windows.Forms.MessageBox.Show("Please enter a valid file range", "Error")
            Return
        End If
        ' The range length must be a multiple of 16 bytes, e.g. start 0 and end &H120 gives 288,
        ' and 288 And &HF = 0 passes, while end &H121 fails.
        If (((fileEnd - fileStart) And &HF) <> 0) Then
            Windows.Forms.MessageBox.Show("Please enter a valid file range", "error")
            Return
        End If
        If (nChannel <= 0 Or nChannel > 8) Then
            Windows.Forms.MessageBox.Show("Please enter a valid channels", "Error")
            Return
        End If
        If (sfreq < 8000 Or sfreq > 48000) Then
            Windows.Forms.MessageBox.Show("Please enter a valid sampling frequency", "Error")
            Return
        End If
        If (interleave < 1 Or interleave > 32) Then
            Windows.Forms.MessageBox.Show("Please enter a valid interleaving", "Error")
            Return
        End If
        Dim format As New WAVEFORMATEX
        format.wFormatTag = 8321
        format.nChannels = nChannel
        format.nSamplesPerSec = sfreq
        ' Integer division, e.g. 44100 Hz with 2 channels gives 44100*2*8 = 705600, and 705600 \
        ' 14 = 50400 bytes per second.
        format.nAvgBytesPerSec = (format.nSamplesPerSec * format.nChannels * 8) \ 14
        ' A block spans interleave 16-byte units per channel, e.g. 2 channels with interleave 4
        ' gives 2*4*16 = 128 bytes.
        format.nBlockAlign = format.nChannels * interleave * &H10
        format.wBitsPerSamples = 0
        format.cbSize = 0
        format.size = 18

        Try
            Dim flist As New ArrayList
            ' The StreamReader serves only to open the path; its BaseStream goes into a
            ' BinaryReader that FileData gets with the start offset and the byte count. A missing
            ' or locked file lands in the Catch and leaves the form open.
            flist.Add(New FileData(New BinaryReader((New StreamReader(txtFName.Text)).BaseStream), fileStart, fileEnd - fileStart))
            astm = New AudioStream(format, flist, False)
            Me.Close()
        Catch ex As Exception
            Windows.Forms.MessageBox.Show("Error in loading the file", "Error")
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

    End Sub
End Class
