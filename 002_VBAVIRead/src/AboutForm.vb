''' <summary>
''' Help > About: the program's name and version, closed with OK.
''' </summary>
Public Class AboutForm
    Inherits System.Windows.Forms.Form
    Friend WithEvents lblName As New Label
    Friend WithEvents btnOK As New Button

    Public Sub New()
        MyBase.New()
        Me.Text = "About AVIRead"
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' The 260 by 90 client area leaves about 12 pixels around the label (x 12 to 248) and the
        ' button (y 52 to 77).
        Me.ClientSize = New Size(260, 90)
        lblName.Text = "AVIRead " & AVIRead.versionText
        lblName.SetBounds(12, 12, 236, 30)
        btnOK.Text = "OK"
        ' Under ShowDialog this closes the form with OK; AcceptButton lets Enter do the same.
        btnOK.DialogResult = Windows.Forms.DialogResult.OK
        btnOK.SetBounds(92, 52, 75, 25)
        Me.Controls.AddRange(New Control() {lblName, btnOK})
        Me.AcceptButton = btnOK
    End Sub
End Class
