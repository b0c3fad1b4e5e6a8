''' <summary>
''' Opens archives whose 64-byte header holds a fixed signature, then 64, then 1, with the entry
''' count at 12. Entry records begin at the 32-bit value at 16 plus 4 bytes per entry, so a value of
''' 64 with 10 entries starts them at 104. Each 64-byte record must begin with 64 and has a data
''' offset at 4, a non-negative size at 8 and a name of up to 48 bytes at 16.
''' </summary>
Class _1AWFFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter

    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(64) As Byte
        data.getRealData(buf, 0, 0, 64)
        If Not DataConverter.readInt32(buf, 0) = 1180123441 Then Return Nothing
        If Not DataConverter.readInt32(buf, 4) = 64 Then Return Nothing
        If Not DataConverter.readInt32(buf, 8) = 1 Then Return Nothing
        Dim entry As Integer, header As Long
        entry = DataConverter.readInt32(buf, 12)
        header = DataConverter.readInt32(buf, 16) + entry * 4
        Dim f As New PackageFile(name)
        While entry > 0
            entry -= 1
            data.getRealData(buf, 0, header, 64)
            If Not DataConverter.readInt32(buf, 0) = 64 Then Return Nothing
            header += 64
            If DataConverter.readInt32(buf, 8) < 0 Then Return Nothing
            Dim item As New PackageItem()
            item.name = DataConverter.byte2String(buf, 16, 48)
            item.itemData = data.getPartialData(DataConverter.readInt32(buf, 4), DataConverter.readInt32(buf, 8))
            f.add(item)
        End While

        Return f
    End Function
End Class
