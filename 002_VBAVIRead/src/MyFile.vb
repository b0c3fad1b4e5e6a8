''' <summary>
''' Base for opened files that can be saved with progress, closed, sized and named.
''' </summary>
Public MustInherit Class MyFile
    Public MustOverride Sub saveAs(ByVal percent As IProgressionViewer, ByVal fileName As String)
    Public MustOverride Sub close()
    Public MustOverride Function getFileSize() As Long
    Public MustOverride Function getFileName() As String
End Class
