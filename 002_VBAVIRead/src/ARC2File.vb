''' <summary>
''' Opens an archive whose first four bytes must equal a fixed signature, reading the entry count
''' from the next four. Entries follow at offset 8 as 9-byte records: a 32-bit data start, a 32-bit
''' length and a one-byte name length. The name bytes after each record are skipped. Any negative
''' start or length rejects the whole archive with Nothing. Items are named by position as File0000,
''' File0001 and so on, so the third entry becomes File0002.
''' </summary>
Class ARC2File
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter

    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buff(254) As Byte, offset As Long, entrycnt, namelen As Integer
        offset = 8
        data.getRealData(buff, 0, 0, 8)
        If Not DataConverter.readInt32(buff, 0) = &H32435241 Then Return Nothing
        entrycnt = DataConverter.readInt32(buff, 4)

        Dim f As New PackageFile(name)

        Dim lastoc As Long = 0, cnt As Integer = 0
        While entrycnt > 0
            entrycnt -= 1
            data.getRealData(buff, 0, offset, 9)
            offset += 9
            If Not DataConverter.readInt32(buff, 0) >= lastoc Then Return Nothing
            If Not DataConverter.readInt32(buff, 4) >= 0 Then Return Nothing
            Dim item As New PackageItem()
            item.itemData = data.getPartialData(DataConverter.readInt32(buff, 0), DataConverter.readInt32(buff, 4))
            namelen = buff(8)
            data.getRealData(buff, 0, offset, buff(8))
            offset += namelen

            item.name = "File" + cnt.ToString("0000")
            cnt += 1

            f.add(item)
        End While

        Return f
    End Function
End Class
