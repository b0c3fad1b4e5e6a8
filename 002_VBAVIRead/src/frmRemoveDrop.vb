''' <summary>
''' Asks the user for a range of frames to remove, either every frame or a start and end typed into
''' two boxes, and exposes the result in startPos and endPos. Each change to the radio button or
''' either box runs chkRange, which arms the OK button's DialogResult only while the range is valid,
''' so OK can close the dialog only then. btnOk_Click then copies the chosen range into the public
''' fields, or shows a message explaining why the range was rejected. Callers pass the frame count
''' to the constructor and read startPos and endPos after the dialog returns OK.
''' </summary>
Public Class frmRemoveDrop
    Public startPos As Integer
    Public endPos As Integer
    Private totalFrame As Integer
    Public Sub New(ByVal totalFrame As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Me.totalFrame = totalFrame
        ' Matches the boxes to the radio button's starting state, since CheckedChanged does not
        ' fire for the designer's initial value.
        txtStart.Enabled = Not radAll.Checked
        txtEnd.Enabled = Not radAll.Checked
    End Sub

    Private Sub radAll_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles radAll.CheckedChanged
        txtStart.Enabled = Not radAll.Checked
        txtEnd.Enabled = Not radAll.Checked
        ' Switching modes can turn an invalid typed range into a valid one, or the reverse, so
        ' OK's result is recomputed.
        chkRange()
    End Sub

    Private Sub txtStart_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtStart.TextChanged
        chkRange()
    End Sub

    Private Sub chkRange()
        Try
            If radAll.Checked Then
                btnOk.DialogResult = DialogResult.OK
                Exit Sub
            End If
            Dim start As Integer = CType(txtStart.Text, Integer)
            Dim endF As Integer = CType(txtEnd.Text, Integer)
            ' Frames are zero-based: with totalFrame 100, start 10 and end 99 pass, but end 100
            ' fails.
            If start >= 0 And start <= endF And endF < totalFrame Then
                btnOk.DialogResult = DialogResult.OK
            Else
                btnOk.DialogResult = DialogResult.None
            End If

        Catch ex As Exception
            ' Empty or non-integer text makes CType throw, so OK stays unable to close the dialog.
            btnOk.DialogResult = DialogResult.None
        End Try
    End Sub
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            If radAll.Checked Then
                startPos = 0
                ' Selecting all frames covers 0 through totalFrame - 1.
                endPos = totalFrame - 1
                Exit Sub
            End If
            startPos = CType(txtStart.Text, Integer)
            endPos = CType(txtEnd.Text, Integer)
            If startPos < 0 Or endPos >= totalFrame Then
                MessageBox.Show("Out of range")
                Exit Sub
            End If
            If startPos > endPos Then
                MessageBox.Show("Invalid Range (Start position is larger than end position)")
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show("Please enter integer in both field")
            Exit Sub
        End Try
    End Sub

    Private Sub txtEnd_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtEnd.TextChanged
        chkRange()
    End Sub

    Private Sub frmRemoveDrop_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed

    End Sub
End Class
