' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class PictureViewer
    Inherits Form
    Public Sub New(ByVal i As Image)
    End Sub
End Class
