''' <summary>
''' Pairs an AudioStream with a name; ToString returns the name, or a fixed label when it is unset.
''' </summary>
Public Class AudioItem
    Public itemData As AudioStream
    Public name As String

    Public Overrides Function ToString() As String
        If (name <> Nothing) Then
            Return name
        Else
            Return "Untitled file"
        End If
    End Function
End Class
