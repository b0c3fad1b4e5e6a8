''' <summary>
''' Categories a loaded file can have, and a contract reporting a file's name and category.
''' </summary>
Public Enum FileType
    NotSupported = 0
    Video
    Audio
    Pack
    M2V
    Image
    Stream
    Script
End Enum

Public Interface IFile
    Function getName() As String
    Function getFileType() As FileType
End Interface
