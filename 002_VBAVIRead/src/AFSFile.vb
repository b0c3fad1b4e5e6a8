''' <summary>
''' AFS archive: "AFS" and a zero byte, the item count, then an (offset, size) pair for each item,
''' all 32-bit little-endian. The (offset, size) pair of the optional name table follows the list;
''' its 48-byte entries begin with a 32-byte name. Without the table the names are made up.
''' </summary>
Public Class AFSFile
    Implements IPackageFile

    Private dataList As ArrayList

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parsePackData(data, percent)
    End Sub

    Private Sub parsePackData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim count As Integer = readInt32(data.getRealData(0, 8), 4)
        ' The pairs of the items and, after them, the pair of the name table.
        Dim table() As Byte = data.getRealData(8, count * 8 + 8)
        Dim nameOffset As Long = readUInt32(table, count * 8)
        Dim names() As Byte = Nothing
        ' A zero offset, or one past the end of the data, means there is no name table.
        If nameOffset > 0 And nameOffset < data.getSize Then
            names = data.getRealData(nameOffset, readUInt32(table, count * 8 + 4))
        End If

        Dim list As New ArrayList
        Dim nowItem As PackageItem
        Dim i As Integer
        For i = 0 To count - 1
            nowItem = New PackageItem
            If names Is Nothing Then
                nowItem.name = "File" & i.ToString("0000")
            Else
                nowItem.name = byte2String(names, i * 48, 32)
            End If
            nowItem.itemData = data.getPartialData(readUInt32(table, i * 8), readUInt32(table, i * 8 + 4))
            list.Add(nowItem)
        Next
        dataList = list
    End Sub

#Region "IPackageFile"
    Public Function item(ByVal index As Integer) As PackageItem Implements IPackageFile.item
        Return CType(dataList(index), PackageItem)
    End Function

    Public Function itemCount() As Integer Implements IPackageFile.itemCount
        Return dataList.Count
    End Function
#End Region

    ''' <summary>
    ''' True when the buffer starts with "AFS" and a zero byte.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return readInt32(buffer, offset) = &H534641
    End Function

End Class
