''' <summary>
''' Pairs an item name with its stream data; ToString falls back to "Untitled file" when the name is
''' Nothing or empty.
''' </summary>
Public Class PackageItem
    Public itemData As IStreamData
    Public name As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Function ToString() As String
        If Not (name = Nothing) Then
            Return name
        Else
            Return "Untitled file"
        End If
    End Function
End Class
