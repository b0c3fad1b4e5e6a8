' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class AVIScript
    Public sourceFrame, outputFrame As Integer
    Public sequence As String
    Public Shared Function oneCount(ByVal s As String) As Integer
    End Function
End Class
