''' <summary>
''' Dialog that edits a frame number, starting from the given value and leaving the last parsed
''' integer in output for the caller.
''' </summary>
Public Class InputFrameNum

    Public output As Integer

    Public Sub New(ByVal initFrameNum As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.txtFrameNum.Text = initFrameNum.ToString
    End Sub

    ''' <summary>
    ''' Keeps the OK button's DialogResult tied to whether the text parses, so with invalid text
    ''' clicking OK does not close the dialog.
    ''' </summary>
    Private Sub txtFrameNum_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFrameNum.TextChanged
        Try
            output = CInt(txtFrameNum.Text)
            Me.btnOk.DialogResult = DialogResult.OK
        Catch ex As Exception
            Me.btnOk.DialogResult = DialogResult.None
        End Try
    End Sub

    ''' <summary>
    ''' On invalid text output keeps the last value that parsed.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            output = CInt(txtFrameNum.Text)
        Catch ex As Exception
            MessageBox.Show("Please input a valid integer")
        End Try

    End Sub
End Class
