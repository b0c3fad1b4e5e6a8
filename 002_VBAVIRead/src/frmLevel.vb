Public Class frmLevel
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub hsbLevel_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbLevel.Scroll
        'update value label
        updValue()
    End Sub

    Private Sub updValue()
        ' The highest value a user can reach is Maximum - LargeChange + 1 = 65472, so (65471 + 64)
        ' / 65535 shows 100.00%.
        Me.lblLevelValue.Text = FormatNumber(((hsbLevel.Value - 1) + hsbLevel.LargeChange) / hsbLevel.Maximum * 100, 2) & "%"
    End Sub

    Private Sub frmLevel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With hsbLevel
            .Minimum = -64
            .Maximum = 65535
            .LargeChange = 64
            ' Start at the lowest level; the label is set right after.
            .Value = .Minimum
        End With
        updValue()
    End Sub
End Class
