''' <summary>
''' Opens archives whose 20-byte header holds a fixed signature, the value 83, a data start, a
''' name-table size and a file count. The name table occupies the bytes just before the data start,
''' so a data start of 4096 with 512 bytes of names reads the names from 3584. Entry records are 16
''' bytes each, starting at offset 84: a 32-bit name offset into the table, a 32-bit size and a
''' 64-bit data offset. Each data offset must not fall before the previous item's end, and the first
''' must not fall before the data start. Names are read up to 32 bytes.
''' </summary>
Class FJSYSFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter

    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buff(31) As Byte, dataStart As Integer, namemap() As Byte, fileCount As Integer, namesSize As Integer, off As Long, cnt As Long
        off = 84
        data.getRealData(buff, 0, 0, 20)
        If Not DataConverter.readInt32(buff, 0) = &H59534A46 Then Return Nothing
        If Not DataConverter.readInt32(buff, 4) = 83 Then Return Nothing
        dataStart = DataConverter.readInt32(buff, 8)
        namesSize = DataConverter.readInt32(buff, 12)
        fileCount = DataConverter.readInt32(buff, 16)
        ReDim namemap(namesSize - 1)
        data.getRealData(namemap, 0, dataStart - namesSize, namesSize)
        Dim f As New PackageFile(name)
        cnt = dataStart
        While fileCount > 0
            fileCount -= 1
            data.getRealData(buff, 0, off, 16)
            off += 16
            If Not DataConverter.readInt64(buff, 8) >= cnt Then Return Nothing
            If Not DataConverter.readInt32(buff, 4) >= 0 Then Return Nothing
            cnt = DataConverter.readInt64(buff, 8) + DataConverter.readInt32(buff, 4)
            Dim item As New PackageItem()
            item.name = DataConverter.byte2String(namemap, DataConverter.readInt32(buff, 0), 32)
            item.itemData = data.getPartialData(DataConverter.readInt64(buff, 8), DataConverter.readInt32(buff, 4))
            f.add(item)
        End While

        Return f
    End Function
End Class
