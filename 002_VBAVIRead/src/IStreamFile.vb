''' <summary>
''' Base for files shown as a list of named stream entries. A subclass fills streamList with
''' StmFileData records, and getName(index), getValue(index) and getCount read them back.
''' getFileType reports Stream for every subclass.
''' </summary>
Friend MustInherit Class IStreamFile
    Implements IFile


#Region "IFile Members"

    Public Function getFileType() As FileType Implements IFile.getFileType
        Return FileType.Stream
    End Function

#End Region

    Protected streamList As New Collections.ArrayList
    ''' <summary>
    ''' One entry: a label, a text description, and the entry's byte start and length in stmData.
    ''' </summary>
    Protected Class StmFileData
        Public name As String
        Public value As String
        Public start As Long
        Public leng As Integer
    End Class
    Protected stmData As IStreamData
    Public Function getName(ByVal index As Integer) As String
        Return CType(streamList.Item(index), IStreamFile.StmFileData).name
    End Function

    Public Function getValue(ByVal index As Integer) As String
        Return CType(streamList.Item(index), IStreamFile.StmFileData).value
    End Function

    Public Function getCount() As Integer
        Return streamList.Count
    End Function


    Public MustOverride Function getText() As String

    Public MustOverride Function parseFile(ByVal index As Integer) As IStreamFile

    Public MustOverride Function getName() As String Implements IFile.getName
End Class
