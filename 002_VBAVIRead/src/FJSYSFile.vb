Class FJSYSFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter

    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buff(31) As Byte, nameindex As Integer, namemap() As Byte, fileindex As Integer, nameoffset As Integer, off As Long, cnt As Long
        off = 84
        data.getRealData(buff, 0, 0, 20)
        If Not DataConverter.readInt32(buff, 0) = &H59534A46 Then Return Nothing
        If Not DataConverter.readInt32(buff, 4) = 83 Then Return Nothing
        nameindex = DataConverter.readInt32(buff, 8)
        nameoffset = DataConverter.readInt32(buff, 12)
        fileindex = DataConverter.readInt32(buff, 16)
        ReDim namemap(nameoffset - 1)
        data.getRealData(namemap, 0, nameindex - nameoffset, nameoffset)
        Dim f As New PackageFile(name)
        cnt = nameindex
        While fileindex > 0
            fileindex -= 1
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
