' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class AFSFile
    Implements IPackageFile
    Function item(ByVal index As Integer) As PackageItem Implements IPackageFile.item
    End Function
    Function itemCount() As Integer Implements IPackageFile.itemCount
    End Function
    Public Shared Function isThisSupported(ByVal b() As Byte, ByVal o As Integer) As Boolean
    End Function
    Public Sub New(ByVal d As IStreamData, ByVal p As IProgressionViewer)
    End Sub
End Class
