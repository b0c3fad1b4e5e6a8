''' <summary>
''' Dialog that reads start and end trim times in milliseconds for an audio stream, leaving both at
''' 0 whenever the input does not parse or is too large.
''' </summary>
Public Class frmTrimSetting

    Private stm As AudioStream
    Public sTime As Integer
    Public eTime As Integer

    Public Sub New(ByVal stm As AudioStream)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.stm = stm
        Me.txtSTime.Text = "0"
        Me.txtETime.Text = "0"
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Me.sTime = CInt(txtSTime.Text)
            Me.eTime = CInt(txtETime.Text)

            ' Stream length in milliseconds: for example, 441000 bytes at 44100 bytes per second
            ' gives 10000, so sTime plus eTime must stay below 10000.
            Dim maxTime As Integer = CInt(Me.stm.getFilteredDataSize / Me.stm.getFormat.nAvgBytesPerSec * 1000)
            If Me.sTime + Me.eTime >= maxTime Then
                MessageBox.Show("Your input is too large")
                Me.sTime = 0
                Me.eTime = 0
            End If

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error in the input.", "Error")
            Me.sTime = 0
            Me.eTime = 0
        End Try
    End Sub
End Class
