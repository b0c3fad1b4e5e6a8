''' <summary>
''' One entry of a drop-frame script: from output frame outputFrame on, the drop pattern sequence
''' applies. sourceFrame is the place of the entry's first '1' in half frames (an .ASC frame n
''' with "a" is n * 2, with "b" n * 2 + 1). The sequence holds '0' and '1' and at most one space.
''' </summary>
Public Class AVIScript
    Public sourceFrame As Integer
    Public outputFrame As Integer
    Public sequence As String

    ''' <summary>
    ''' The number of '1' characters in s; "10010" gives 2.
    ''' </summary>
    Public Shared Function oneCount(ByVal s As String) As Integer
        Dim i, count As Integer
        For i = 0 To s.Length - 1
            If s.Chars(i) = "1"c Then count += 1
        Next
        Return count
    End Function
End Class

''' <summary>
''' The name TPRFile gives its entries; it is the same record as AVIScript.
''' </summary>
Public Class EditingScript
    Inherits AVIScript
End Class
