' Rebuilds a path from the names the file system returns, walking up to the root with
' Directory.GetParent and matching each directory and file name with GetDirectories or GetFiles,
' taking the first match.
Option Strict Off
Option Explicit On 
Imports System.IO

Public Class FileUtil
    Public Shared Function getFullFileName(ByVal path As String) As String
        Return Directory.GetFiles(getFullDirName(System.IO.Path.GetDirectoryName(System.IO.Path.GetFullPath(path))), System.IO.Path.GetFileName(path))(0)
    End Function

    Public Shared Function getFullDirName(ByVal path As String) As String
        If (Directory.GetParent(path) Is Nothing) Then
            getFullDirName = path
        Else
            Dim parent As String = Directory.GetParent(path).FullName
            If (Directory.GetParent(parent) Is Nothing) Then
                ' A root parent is kept as given; if nothing matches, indexing with (0) throws.
                getFullDirName = Directory.GetDirectories(parent, System.IO.Path.GetFileName(path))(0)
            Else
                getFullDirName = Directory.GetDirectories(getFullDirName(parent), System.IO.Path.GetFileName(path))(0)
            End If
        End If

    End Function

End Class
