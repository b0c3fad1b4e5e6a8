''' <summary>
''' Reads a .GTB table together with the .gpk file of the same base name and returns a PackageFile
''' of JPEG and bitmap items. The .GTB holds an Int32 entry count, then one Int32 name offset per
''' entry, then one Int32 .gpk offset per entry, then a block of names. At each .gpk offset, a
''' 64-byte text header selects the item kind and tells where the item length is found. The item
''' data stays in the .gpk and is reached through partial reads.
''' </summary>
Friend Class GTBGPKFile
    Implements IFileHandler
#Region "IFileHandler Members"

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("Graphic Table", "*.GTB")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buffer(63) As Byte
        Dim count As Integer

        Dim fd As FileData, br As System.IO.BinaryReader

        If Not (name.ToUpper.EndsWith(".GTB")) Then Return Nothing


        data.getRealData(buffer, 0, 0, 4)
        count = DataConverter.readInt32(buffer, 0)
        If count <= 0 Then Return Nothing
        ' Both offset tables together need 8 bytes per entry after the 4-byte count, so a 100-byte
        ' file allows at most (100 - 4) \ 8 = 12 entries.
        If count > (data.getSize - 4) \ 8 Then Return Nothing

        Try
            ' The package is named after the .gpk path, not the .GTB. A missing or unreadable .gpk
            ' makes the open throw, and the handler then returns Nothing.
            name = name.Substring(0, name.LastIndexOf(".")) + ".gpk"
            br = New System.IO.BinaryReader(New IO.FileStream(name, IO.FileMode.Open, IO.FileAccess.Read))
            fd = New FileData(name, br, 0, br.BaseStream.Length)

        Catch ex As Exception
            Return Nothing

        End Try

        ' With 3 entries, the name offsets fill bytes 4–15, the .gpk offsets fill bytes 16–27, and
        ' the names start at byte 28.
        Dim nameOffsetData() As Byte = data.getRealData(4, count * 4)
        Dim gpkOffsetData() As Byte = data.getRealData(count * 4 + 4, count * 4)
        Dim nameData() As Byte = data.getRealData(count * 8 + 4, data.getSize - count * 8 - 4)

        Dim pf As New PackageFile(name)
        Dim t As Integer = 0
        While count > 0
            count -= 1
            fd.getRealData(buffer, 0, DataConverter.readInt32(gpkOffsetData, t * 4), 64)
            Dim ft As String = DataConverter.byte2String(buffer, 0, 64)
            Dim pi As PackageItem

            If ft.StartsWith("JPEG") Then


                pi = New PackageItem
                pi.name = DataConverter.byte2String(nameData, DataConverter.readInt32(nameOffsetData, t * 4), 128) + ".jpg"
                ' The length sits at byte 32 of the 64-byte header, and the data begins right
                ' after that header.
                pi.itemData = fd.getPartialData(DataConverter.readInt32(gpkOffsetData, t * 4) + 64, DataConverter.readInt32(buffer, 32))
                pf.add(pi)

            ElseIf ft.StartsWith("BMP") Then
                ' The 64 bytes following the header overwrite the buffer, and their Int32 at byte
                ' 2 becomes the item length. The data still starts right after the header. The two
                ' branches below work the same way.
                fd.getRealData(buffer, 0, DataConverter.readInt32(gpkOffsetData, t * 4) + 64, 64)

                pi = New PackageItem
                pi.name = DataConverter.byte2String(nameData, DataConverter.readInt32(nameOffsetData, t * 4), 128) + ".bmp"
                pi.itemData = fd.getPartialData(DataConverter.readInt32(gpkOffsetData, t * 4) + 64, DataConverter.readInt32(buffer, 2))
                pf.add(pi)
            ElseIf ft.StartsWith("IF PACKTYPE==0  CUT THIS 64 BYTETHEN REMAKE BMP PACKTYPE=0") Then
                fd.getRealData(buffer, 0, DataConverter.readInt32(gpkOffsetData, t * 4) + 64, 64)

                pi = New PackageItem
                pi.name = DataConverter.byte2String(nameData, DataConverter.readInt32(nameOffsetData, t * 4), 128) + ".bmp"
                pi.itemData = fd.getPartialData(DataConverter.readInt32(gpkOffsetData, t * 4) + 64, DataConverter.readInt32(buffer, 2))
                pf.add(pi)

            ElseIf ft.StartsWith("PACKBMP+MASK") Then
                fd.getRealData(buffer, 0, DataConverter.readInt32(gpkOffsetData, t * 4) + 64, 64)

                pi = New PackageItem
                pi.name = DataConverter.byte2String(nameData, DataConverter.readInt32(nameOffsetData, t * 4), 128) + ".bmp"
                pi.itemData = fd.getPartialData(DataConverter.readInt32(gpkOffsetData, t * 4) + 64, DataConverter.readInt32(buffer, 2))
                pf.add(pi)
            Else
                ' Any unrecognised header rejects the whole file, and items already added are
                ' discarded.
                br.Close()
                Return Nothing
            End If
            t += 1

        End While
        If pf.itemCount = 0 Then Return Nothing
        Return pf
    End Function

#End Region
End Class
