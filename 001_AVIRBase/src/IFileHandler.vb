''' <summary>
''' Format reader contract: handleData parses stream data into an IFile while reporting progress,
''' and addFilter registers its pattern.
''' </summary>
Public Interface IFileHandler
    Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile
    Sub addFilter(ByVal mfd As IFileBrowser)
End Interface
