''' <summary>
''' An MDI child that shows one image (BaseForm.showImage), scrolled when larger than the window.
''' </summary>
Public Class PictureViewer
    Inherits System.Windows.Forms.Form
    Friend WithEvents pbImage As New PictureBox

    Public Sub New(ByVal img As Image)
        MyBase.New()
        Me.Text = "Image (" & img.Width & "x" & img.Height & ")"
        Me.AutoScroll = True
        pbImage.SizeMode = PictureBoxSizeMode.AutoSize
        pbImage.Image = img
        Me.Controls.Add(pbImage)
    End Sub
End Class
