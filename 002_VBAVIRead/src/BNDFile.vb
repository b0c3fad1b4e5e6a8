''' <summary>
''' Opens BND archives, which are also offered to the file browser under the *.BND filter. The
''' 32-byte header must carry two fixed magic values, and it supplies the entry count at 16 and the
''' name-table offset at 20. The name table is read once, from that offset up to the data offset of
''' the first 16-byte entry record at 32. Each record holds an identifier that must strictly
''' increase, a data offset, a size and a name position. Chunks must be non-negative in size and
''' must not start before the previous one ends, otherwise the method returns Nothing. Names are
''' taken from the table at name position minus table offset, up to 256 bytes; with a table offset
''' of 100 and a position of 120, the name starts at byte 20.
''' </summary>
Class BNDFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("BND File", "*.BND")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buff(31) As Byte
        data.getRealData(buff, 0, 0, 32)
        Dim magic1 As Integer = DataConverter.readInt32(buff, 0)
        Dim magic2 As Integer = DataConverter.readInt32(buff, 4)
        Dim unknown1 As Integer = DataConverter.readInt32(buff, 8)
        Dim headerOffset As Integer = DataConverter.readInt32(buff, 12)
        Dim num As Integer = DataConverter.readInt32(buff, 16)
        Dim offset As Integer = DataConverter.readInt32(buff, 20)

        Dim index As Integer = 0
        If Not (magic1 = 4476482) Or Not (magic2 = 65535) Then Return Nothing

        data.getRealData(buff, 0, 32, 16)
        Dim map() As Byte = data.getRealData(offset, DataConverter.readInt32(buff, 4) - offset)

        Dim f As New PackageFile(name)
        Dim chunkStart As Integer = 0
        Dim chunkStartLast As Integer = -1
        While index < num
            data.getRealData(buff, 0, 32 + index * 16, 16)
            If Not DataConverter.readInt32(buff, 0) > chunkStartLast Then Return Nothing
            chunkStartLast = DataConverter.readInt32(buff, 0)
            Dim chunkOffset As Integer = DataConverter.readInt32(buff, 4)
            Dim chunkSize As Integer = DataConverter.readInt32(buff, 8)
            Dim mapPos As Integer = DataConverter.readInt32(buff, 12)
            If (chunkSize < 0) Or (chunkOffset < chunkStart) Then Return Nothing
            chunkStart = chunkOffset + chunkSize
            Dim item As New PackageItem()
            item.itemData = data.getPartialData(chunkOffset, chunkSize)
            item.name = DataConverter.byte2String(map, mapPos - offset, 256)
            f.add(item)
            index += 1
        End While

        Return f
    End Function
End Class
