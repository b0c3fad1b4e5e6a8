' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class ASCFile
    Public Sub New(ByVal f As String)
    End Sub
    Protected Sub New()
    End Sub
    Public Sub scriptErrorCheck(ByVal p As Object)
    End Sub
    Public Function getLastOutputFrame() As Integer
    End Function
    Public Function getLastSourceFrame() As Integer
    End Function
    Public Function getScriptList() As ArrayList
    End Function
    Public Function getScriptCount() As Integer
    End Function
    Public Function getScript(ByVal i As Integer) As AVIScript
    End Function
    Public Sub insert(ByVal i As Integer, ByVal s As AVIScript)
    End Sub
    Public Sub SaveMKVTimecode(ByVal a As Object, ByVal b As Object, ByVal c As Object)
    End Sub
End Class
