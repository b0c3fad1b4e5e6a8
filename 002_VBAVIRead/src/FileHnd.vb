''' <summary>
''' Recognises several archive layouts and turns each into a PackageFile whose items are views over
''' byte ranges of a stream. Each handler in this file follows the same path: read a fixed header
''' with getRealData, check its signature or sizes, walk a directory of fixed- or variable-size
''' entries, and wrap each entry's range with getPartialData in a PackageItem. A header or entry
''' that fails a check makes handleData return Nothing instead of a partial package. addFilter
''' registers the format's name and wildcard with the file browser; two handlers register nothing.
''' </summary>
Friend Class MRGFile
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("MRG File", "*.MRG")
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        ' 76 bytes, enough for the 16-byte header and later for one 76-byte directory entry.
        Dim buf(75) As Byte
        data.getRealData(buf, 0, 0, 16)
        Dim magic As Integer = DataConverter.readInt32(buf, 0)
        Dim numFile As Integer = DataConverter.readInt32(buf, 4)
        Dim startPos As Integer = DataConverter.readInt32(buf, 8)
        Dim reserve As Integer = DataConverter.readInt32(buf, 12)

        ' Directory entries follow the 16-byte header back to back.
        Dim bufPos As Integer = 16
        If magic <> &H3067726D Then Return Nothing

        Dim fileCount As Integer = 0

        ' Item data is packed contiguously from startPos in directory order; e.g. startPos 256
        ' with sizes 10 and 20 puts the items at 256 and 266.
        Dim filePos As Integer = startPos
        Dim pk As New PackageFile(name)
        While fileCount < numFile
            data.getRealData(buf, 0, bufPos, 76)
            bufPos += 76

            ' Both trailing words of an entry must be zero; any other value abandons the whole
            ' parse, not just this entry.
            If DataConverter.readInt32(buf, 68) <> 0 Or DataConverter.readInt32(buf, 72) <> 0 Then Return Nothing

            Dim item As New PackageItem
            ' Entry layout: bytes 0-63 hold the name, bytes 64-67 the item size.
            item.name = DataConverter.byte2String(buf, 0, 64)

            item.itemData = data.getPartialData(filePos, DataConverter.readInt32(buf, 64))
            pk.add(item)

            filePos += DataConverter.readInt32(buf, 64)

            fileCount += 1
        End While

        Return pk
    End Function
End Class
Friend Class MBFile
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("MB Package File", "*.mb")
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        ' 49 bytes; a read fills only the first 24 (header) or 48 (entry).
        Dim buffer(48) As Byte

        data.getRealData(buffer, 0, 0, 24)
        ' Two consecutive signature words at offsets 0 and 4 must both match.
        If DataConverter.readInt32(buffer, 0) <> &H3331424D Then Return Nothing
        If DataConverter.readInt32(buffer, 4) <> &H44564443 Then Return Nothing
        Dim count As Integer = DataConverter.readInt32(buffer, 8)
        ' Offset 16 gives where the first item's data begins, while the directory starts at offset
        ' 24.
        Dim base As Long = DataConverter.readInt32(buffer, 16)
        Dim pos As Long = 24

        Dim pk As New PackageFile(name)
        Dim fSize As Long
        While (count > 0)
            count -= 1
            data.getRealData(buffer, 0, pos, 48)
            pos += 48

            ' Entry layout: name in bytes 0-31, 64-bit size at 36; a negative size rejects the
            ' whole file.
            fSize = DataConverter.readInt64(buffer, 36)
            If fSize < 0 Then Return Nothing
            Dim item As New PackageItem
            item.name = DataConverter.byte2String(buffer, 0, 32)
            item.itemData = data.getPartialData(base, fSize)
            pk.add(item)

            base += fSize
            ' Each item starts on a 2048-byte boundary: with base 2048 and a 100-byte item, base
            ' becomes 2148, the remainder is 100, so 1948 is added to reach 4096.
            If (base Mod 2048) <> 0 Then
                base += (2048 - (base Mod 2048))
            End If
        End While
        Return pk
    End Function
End Class
Friend Class NSAFile
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("NSA File", "*.NSA")
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(64) As Byte
        Dim count As Integer
        Dim preSize As Long = 0
        Dim stmSize As Long

        ' 6-byte header: a 16-bit entry count, then the offset where the data area begins; both
        ' must be positive and the data offset no larger than the stream.
        data.getRealData(buf, 0, 0, 6)
        count = DataConverter.readMInt16(buf, 0)
        If count <= 0 Then Return Nothing
        stmSize = DataConverter.readMInt32(buf, 2)
        If stmSize <= 0 Or stmSize > data.getSize Then Return Nothing

        ' Entries start after the header and vary in length with the name.
        Dim bufPos As Long = 6
        preSize = 0
        Dim pk As New PackageFile(name)
        While (count > 0)
            count -= 1
            data.getRealData(buf, 0, bufPos, 64)
            Dim fname As String = DataConverter.byte2String(buf, 0, 64)
            bufPos += fname.Length + 14
            ' After the name come three 32-bit fields starting two bytes past its length: offset,
            ' length, and a value that must be at least the length. A 5-character name puts them
            ' at 7, 11 and 15, and the next entry starts 19 bytes on.
            Dim off As Long = DataConverter.readMUInt32(buf, fname.Length + 2)
            Dim leng As Long = DataConverter.readMUInt32(buf, fname.Length + 6)
            ' Offsets are relative to the data area and may not start before the previous item's
            ' end, so items stay in order without overlap.
            If off < preSize Then Return Nothing
            If leng > DataConverter.readMUInt32(buf, fname.Length + 10) Then Return Nothing
            Dim item As New PackageItem
            item.name = fname
            ' The data area offset is added here because entry offsets count from it.
            item.itemData = data.getPartialData(off + stmSize, leng)
            preSize = off + leng
            pk.add(item)
        End While
        If (pk.itemCount = 0) Then Return Nothing
        Return pk
    End Function
End Class
Friend Class Pack2File
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(31) As Byte
        Dim i As Integer = 0
        ' The 10-byte header holds a signature word, a 16-bit tag and the entry count; entries
        ' follow at offset 10.
        Dim pos As Long = 10
        data.getRealData(buf, 0, 0, 10)
        If DataConverter.readInt32(buf, 0) <> &H43415005 Then Return Nothing
        If DataConverter.readInt16(buf, 4) <> &H324B Then Return Nothing
        Dim fileCount As Integer = DataConverter.readInt32(buf, 6)
        Dim fname As Byte()
        ' The name buffer starts at 6 bytes and only grows to fit the longest name seen; names are
        ' read past, and items are numbered instead.
        ReDim fname(5)
        Dim pk As New PackageFile(name)
        Dim preFPos As Long = 0
        i = 0
        While (fileCount > 0)
            fileCount -= 1

            ' Entry: one length byte, that many name bytes, then 32-bit offset and size, which are
            ' read into buf(1..8) so buf(0) keeps the length.
            data.getRealData(buf, 0, pos, 1)
            If fname.Length < buf(0) Then ReDim fname(buf(0) - 1)
            data.getRealData(fname, 0, pos + 1, buf(0))
            data.getRealData(buf, 1, pos + buf(0) + 1, 8)

            ' Offsets may not go back before the previous item's end, and sizes may not be
            ' negative.
            If DataConverter.readInt32(buf, 1) < preFPos Then Return Nothing
            If DataConverter.readInt32(buf, 5) < 0 Then Return Nothing
            preFPos = DataConverter.readInt32(buf, 1) + DataConverter.readInt32(buf, 5)
            Dim item As New PackageItem
            i += 1
            item.name = "File " + i.ToString
            item.itemData = data.getPartialData(DataConverter.readInt32(buf, 1), DataConverter.readInt32(buf, 5))
            pk.add(item)

            ' Advance past the length byte, the name and the 8 bytes of offset and size; a 5-byte
            ' name moves 14 bytes.
            pos += buf(0) + 9
        End While

        Return pk

    End Function
End Class
Friend Class SKAFile
    Implements IFileHandler
    Public Sub New()

    End Sub

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("SKA File", "*.SKA")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(24) As Byte
        Dim pos As Long = 8
        Dim fSize As Long

        data.getRealData(buf, 0, 0, 8)
        ' 8-byte header: signature word, then a positive entry count; 24-byte entries follow from
        ' offset 8.
        If DataConverter.readInt32(buf, 0) <> &H32465049 Then Return Nothing
        Dim fileCount As Integer = DataConverter.readInt32(buf, 4)
        If fileCount <= 0 Then Return Nothing

        fSize = data.getSize()

        Dim item As PackageItem
        Dim pk As New PackageFile(name)
        Dim preOff As Long
        Dim preLeng As Long

        While fileCount > 0
            fileCount -= 1

            data.getRealData(buf, 0, pos, 24)
            pos += 24

            ' Bytes 16-19 and 20-23 hold the unsigned offset and length; an item reaching past the
            ' end of the stream rejects the file.
            Dim off As Long = DataConverter.readUInt32(buf, 16)
            Dim leng As Long = DataConverter.readUInt32(buf, 20)
            If (off <= preOff + preLeng Or off + leng > fSize) Then Return Nothing
            item = New PackageItem
            item.name = DataConverter.byte2String(buf, 0, 16)
            ' Bytes 0-15 hold the base name and then the extension; the extension is read from one
            ' byte past the decoded name, so a 4-character name takes its extension from offset 5.
            item.name += ("." + DataConverter.byte2String(buf, item.name.Length + 1, 8))
            item.itemData = data.getPartialData(off, leng)
            pk.add(item)
        End While
        If pk.itemCount = 0 Then Return Nothing
        Return pk
    End Function
End Class
Friend Class PAC1File
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("PAC package", "*.pac")
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(31) As Byte
        data.getRealData(buf, 0, 0, 8)

        Dim pos As Long = 8
        If DataConverter.readInt32(buf, 0) <> &H31434150 Then Return Nothing
        Dim count As Integer = DataConverter.readInt32(buf, 4)
        ' Entries are 32 bytes after an 8-byte header, and item data starts right after the
        ' directory: 3 entries put the first item at 8 + 96 = 104.
        Dim headSize As Long = 8 + 32 * count
        Dim fSize As Long = data.getSize()
        Dim pk As New PackageFile(name)

        While (count > 0)
            count = count - 1
            data.getRealData(buf, 0, pos, 32)
            pos += 32

            Dim item As New PackageItem
            ' Bytes 0-15 hold the name and bytes 16-19 the unsigned size; the items are packed
            ' back to back.
            item.name = DataConverter.byte2String(buf, 0, 16)
            item.itemData = data.getPartialData(headSize, DataConverter.readUInt32(buf, 16))
            pk.add(item)

            headSize += DataConverter.readUInt32(buf, 16)
            ' Checked after the item is added, so an entry that overruns the stream discards the
            ' whole package.
            If headSize > fSize Then Return Nothing
        End While
        Return pk
    End Function
End Class
Friend Class SM4LFile
    Implements IFileHandler
    Public Sub New()
    End Sub
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
    End Sub
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(15) As Byte
        data.getRealData(buf, 0, 0, 16)
        ' 16-byte header: signature and a positive count; 16-byte entries follow from offset 16.
        If DataConverter.readInt32(buf, 0) <> &H4C344D53 Then Return Nothing
        Dim count As Integer = DataConverter.readInt32(buf, 4)
        If count <= 0 Then Return Nothing

        Dim fd As FileData, ins As System.IO.BinaryReader
        Try
            ' Item data lives in a companion file with the same path and a .bin extension. A name
            ' without a dot, or a file that cannot be opened, throws here and makes the handler
            ' return Nothing. The package also takes the .bin path as its name.
            name = name.Substring(0, name.LastIndexOf(".")) + ".bin"
            ins = New System.IO.BinaryReader(New System.IO.FileStream(name, IO.FileMode.Open, IO.FileAccess.Read))
            fd = New FileData(name, ins, 0, ins.BaseStream.Length)
        Catch ex As Exception
            Return Nothing
        End Try

        Dim bufo As Long = 16
        Dim pk As New PackageFile(name)
        Dim si As Integer = 0
        Dim preOff As Long = 0
        While count > 0
            count -= 1
            data.getRealData(buf, 0, bufo, 16)
            bufo += 16
            ' Entry: 32-bit start and count in 2048-byte units, then a 64-bit byte size. The start
            ' may not fall before the previous start plus count, and the size must fit in count
            ' units. The companion reader is closed before rejecting.
            If DataConverter.readInt32(buf, 0) < preOff Then ins.Close() : Return Nothing
            If CLng(DataConverter.readInt32(buf, 4)) * 2048 < DataConverter.readInt64(buf, 8) Then ins.Close() : Return Nothing
            Dim item As New PackageItem
            item.name = "FILE" + si.ToString("0000")
            ' CLng widens before multiplying so large unit numbers cannot overflow Int32; start 10
            ' gives byte offset 20480.
            item.itemData = fd.getPartialData(CLng(DataConverter.readInt32(buf, 0)) * 2048, DataConverter.readInt64(buf, 8))
            pk.add(item)
            si += 1
            ' e.g. start 10 and count 3 require the next entry to start at unit 13 or later.
            preOff = DataConverter.readInt32(buf, 0) + DataConverter.readInt32(buf, 4)
        End While
        If pk.itemCount = 0 Then Return Nothing
        Return pk
    End Function
End Class
