' RIFF chunk contract: type, size, video, audio or list classification, and copying from a reader
' to a writer with progress.
Imports System.IO

Public Interface IRIFFFormat
    Function getRIFFType() As String
    Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal writer As BinaryWriter)
    Function getSize() As Long
    Function isVideoFrame() As Boolean
    Function isAudioFrame() As Boolean
    Function isList() As Boolean
    Sub close()

End Interface
