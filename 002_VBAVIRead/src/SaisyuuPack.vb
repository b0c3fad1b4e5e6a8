''' <summary>
''' Splits a package into named items, using a directory of 32-byte entries at the start of the
''' data. Each entry holds a block number, a byte size and a 24-byte name. parsePackData turns the
''' entries into PackageItems over slices of the data, and item and itemCount read the resulting
''' list.
''' </summary>
Public Class SaisyuuPack
    Implements IPackageFile

    Private dataList As ArrayList

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parsePackData(data, percent)
    End Sub

    Private Sub parsePackData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim pos As Long = 0
        Dim size As Long = data.getSize
        Dim blockData As Byte()
        Dim blockSize As Long = 1
        Dim blockStart As Long = 0

        'pack$v0001-v0009->32bytesごと
        Dim list As New ArrayList
        Dim nowItem As PackageItem

        ' An entry is read only when it ends before the end of the data, and a zero first word
        ' ends the directory.
        Do While (pos + 32 < size)
            blockData = data.getRealData(pos, 32)

            If readInt32(blockData, 0) = 0 Then
                Exit Do
            End If

            ' The first word counts 2048-byte blocks, so a value of 3 means byte offset 6144.
            Dim blockStartTrun As Long = readUInt32(blockData, 0) * 2048 'ブロック数(DWORD)
            Dim blockSizeTrun As Long = readUInt32(blockData, 4)

            'エラーチェック
            If blockStartTrun <= blockStart + blockSize Or blockStartTrun + blockSizeTrun > size Then
                ' An entry that reaches past the end of the data stops parsing and discards every
                ' item found so far, which leaves the package empty.
                Return
            End If

            nowItem = New PackageItem
            nowItem.name = byte2String(blockData, 8, 24)
            nowItem.itemData = data.getPartialData(blockStartTrun, blockSizeTrun)

            list.Add(nowItem)

            pos += 32
        Loop

        ' With no items, dataList stays Nothing, so item returns Nothing and itemCount returns 0.
        If list.Count = 0 Then
        Else
            dataList = list
        End If
    End Sub

#Region "IPackageFile"
    Public Function item(ByVal index As Integer) As PackageItem Implements IPackageFile.item
        If dataList Is Nothing Then Return Nothing
        If index < 0 Or index >= dataList.Count Then Return Nothing
        Return CType(dataList(index), PackageItem)
    End Function

    Public Function itemCount() As Integer Implements IPackageFile.itemCount
        If dataList Is Nothing Then Return 0
        Return dataList.Count
    End Function
#End Region

End Class
