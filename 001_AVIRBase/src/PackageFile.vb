''' <summary>
''' PackageItem pairs stream data with an optional name. PackageFile keeps items in the order add
''' appends them. item and itemCount read them back by zero-based index, and getFileType reports
''' FileType.Pack.
''' </summary>
Public Class PackageItem

    Public itemData As IStreamData
    Public name As String

    Public Overrides Function ToString() As String
        ' VB compares a string with Nothing as the empty string, so both Nothing and "" give
        ' "Untitled file (n)", while a name such as "a.txt" with size 120 gives "a.txt (120)".
        If name <> Nothing Then
            Return name & " (" & itemData.getSize.ToString & ")"
        Else
            Return "Untitled file (" & itemData.getSize.ToString & ")"
        End If

    End Function
End Class

Public Class PackageFile
    Implements IPackageFile, IFile

    Private itemList As ArrayList
    Private name As String

    Public Sub New(ByVal name As String)
        Me.name = name
        itemList = New ArrayList
    End Sub

    ''' <summary>
    ''' There is no duplicate check, so the same item can be listed twice.
    ''' </summary>
    Public Sub add(ByVal item As PackageItem)
        itemList.Add(item)
    End Sub

    Public Function item(ByVal index As Integer) As PackageItem Implements IPackageFile.item
        Return CType(itemList(index), PackageItem)
    End Function

    Public Function itemCount() As Integer Implements IPackageFile.itemCount
        Return itemList.Count
    End Function

    Public Function getFileType() As AVIRBase.FileType Implements AVIRBase.IFile.getFileType
        Return FileType.Pack
    End Function

    Public Function getName() As String Implements AVIRBase.IFile.getName
        Return name
    End Function
End Class
