' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class PackageControl
    Inherits Form
    Public Sub New(ByVal f As String, ByVal p As IPackageFile, ByVal b As BaseForm)
    End Sub
End Class
