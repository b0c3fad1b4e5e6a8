''' <summary>
''' Pairs a frame number with a name, and sorts ascending by frame number only. ToString gives text
''' such as "12, Intro".
''' </summary>
Class Chapter
    Implements IComparable

    Public frameNo As Integer
    Public name As String

    Public Overrides Function ToString() As String
        Return frameNo.ToString + ", " + name
    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        Dim no As Integer = CType(obj, Chapter).frameNo
        If frameNo > no Then
            Return 1
        ElseIf frameNo < no Then
            Return -1
        Else
            Return 0
        End If
    End Function
End Class
