''' <summary>
''' Dialog for editing a delay that is kept at zero or below. The constructor clamps the starting
''' value, the Load handler shows it, OK stores the typed value only if it is valid, and getDelay
''' returns the stored value.
''' </summary>
Public Class frmAVDelay

    Public Sub New(ByVal delay As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        If delay <= 0 Then
            ' Zero or negative values are kept as given.
            Me.delay = delay
        Else
            ' Any positive starting value becomes 0, so delay never exceeds zero.
            Me.delay = 0
        End If
    End Sub

    Private delay As Integer

    Private Sub frmAVDelay_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtDelay.Text = delay.ToString
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            Dim newDelay As Integer = CInt(txtDelay.Text)
            ' A rejected value leaves the earlier delay in place.
            If newDelay <= 0 Then
                delay = newDelay
            Else
                MessageBox.Show("Delay must be less than or equal to zero")
            End If
        Catch ex As Exception
            MessageBox.Show("Please input an integer")
        End Try
    End Sub

    Public Function getDelay() As Integer
        Return delay
    End Function

End Class
