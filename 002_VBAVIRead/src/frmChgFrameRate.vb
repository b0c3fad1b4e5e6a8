''' <summary>
''' Dialog for entering a frame rate as an integer numerator and denominator. Each edit of either
''' box recomputes a preview of their quotient. It also sets whether the OK button closes the dialog
''' with OK.
''' </summary>
Public Class frmChgFrameRate

    Public Sub New(ByVal numerator As Integer, ByVal denominator As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        txtNumerator.Text = numerator.ToString
        txtDenominator.Text = denominator.ToString
        ' Assigning Text above raises TextChanged, and updRate ignores those calls until this flag
        ' is set. The preview is then computed once, from both filled boxes.
        inited = True
        updRate()
    End Sub

    Private inited As Boolean = False

    Private Sub updRate()
        If Not inited Then Exit Sub
        Try
            ' Or, unlike OrElse, runs both Parse calls, so non-integer text in either box throws
            ' into the Catch.
            If Integer.Parse(txtDenominator.Text) = 0 Or Integer.Parse(txtNumerator.Text) = 0 Then
                txtFrameRate.Text = "Either one of the field is zero"
                ' With DialogResult None, clicking OK no longer closes the dialog.
                btnOk.DialogResult = DialogResult.None
            Else
                ' Here / gives a Double, so 30000 and 1001 show 29.9700.
                txtFrameRate.Text = (CInt(txtNumerator.Text) / CInt(txtDenominator.Text)).ToString("0.0000")
                btnOk.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            txtFrameRate.Text = "Non-integer input"
            btnOk.DialogResult = DialogResult.None
        End Try
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            If Integer.Parse(txtDenominator.Text) = 0 Or Integer.Parse(txtNumerator.Text) = 0 Then
                MessageBox.Show("Both fields cannot be zero")
            Else
                ' This restores the closing result if updRate had cleared it.
                btnOk.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            MessageBox.Show("Please enter integers")
        End Try
    End Sub

    Private Sub txtNumerator_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtNumerator.TextChanged
        updRate()
    End Sub

    Private Sub txtDenominator_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDenominator.TextChanged
        updRate()
    End Sub
End Class
