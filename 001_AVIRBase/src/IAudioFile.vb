''' <summary>
''' Contract exposing a count of audio streams and fetching one by index.
''' </summary>
Public Interface IAudioFile
    Function getAudioStreamCount() As Integer
    Function getAudioStream(ByVal index As Integer) As AudioStream
End Interface
