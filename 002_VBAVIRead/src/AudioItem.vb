''' <summary>
''' Pairs an audio stream with a list label; ToString falls back when name is empty.
''' </summary>
Public Class AudioItem
    Public itemData As AudioStream
    Public name As String

    Public Overrides Function ToString() As String
        If name <> Nothing Then Return name
        Return "Untitled file"
    End Function
End Class
