' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class ADXFile
    Public Shared Function isThisSupported(ByVal b() As Byte, ByVal o As Integer) As Boolean
    End Function
    Public Sub New(ByVal d As IStreamData, ByVal p As IProgressionViewer)
    End Sub
    Public Function getAudioStream(ByVal i As Integer) As AudioStream
    End Function
End Class
