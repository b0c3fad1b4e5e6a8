''' <summary>
''' Serves as the base for stream-type files. Subclasses fill the shared streamList with StmFileData
''' entries and supply getText, getName and parseFile. The indexed getName and getValue then read an
''' entry's name and value, with getCount bounding the index. getFileType always reports
''' FileType.Stream.
''' </summary>
Public MustInherit Class IStreamFile
    Implements AVIRBase.IFile

    Protected streamList As New ArrayList
    Protected stmData As IStreamData

    Public MustOverride Function getText() As String
    Public MustOverride Function parseFile(ByVal index As Integer) As IStreamFile
    Public MustOverride Function getName() As String Implements AVIRBase.IFile.getName
    Protected Class StmFileData
        Public name As String
        Public value As String
        Public start As Long
        Public leng As Integer
    End Class

    Public Function getFileType() As AVIRBase.FileType Implements AVIRBase.IFile.getFileType
        Return FileType.Stream
    End Function

    Public Function getName(ByVal index As Integer) As String
        ' An index outside 0 to getCount() - 1 makes ArrayList throw, and an entry that is not a
        ' StmFileData makes the cast throw.
        Return CType(streamList(index), StmFileData).name
    End Function

    Public Function getValue(ByVal index As Integer) As String
        Return CType(streamList(index), StmFileData).value
    End Function
    Public Function getCount() As Integer
        Return streamList.Count
    End Function
End Class
