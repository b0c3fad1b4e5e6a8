''' <summary>
''' Dialog that reads a whole-number ratio for inserting drop frames into output; Cancel or
''' unparsable text leaves output at 0.
''' </summary>
Public Class frmInsDropCR

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Public output As Integer
    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            ' CInt rounds decimal text, so "3.6" gives 4; non-numeric or out-of-range text throws
            ' into Catch.
            output = CInt(Me.txtRatio.Text)
        Catch
            System.Windows.Forms.MessageBox.Show("Errors occur in inputted number, no drop frames will be added.")
            output = 0
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        output = 0
    End Sub
End Class
