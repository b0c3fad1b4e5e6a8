''' <summary>
''' Pairs a Bitmap with a display name so it can be returned as an IFile of type Image. getImage
''' returns the bitmap given to the constructor.
''' </summary>
Friend Class ImageFile
    Implements IFile

    Dim img As System.Drawing.Bitmap
    Dim name As String

    Public Function getImage() As System.Drawing.Image
        Return img
    End Function

    Public Sub New(ByVal name As String, ByVal image As Bitmap)
        MyBase.New()
        Me.name = name
        img = image
    End Sub

#Region "IFile Members"

    Public Function getFileType() As FileType Implements IFile.getFileType
        Return FileType.Image
    End Function

    Public Function getName() As String Implements IFile.getName
        Return name
    End Function

#End Region
End Class
