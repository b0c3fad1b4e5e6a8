''' <summary>
''' Tests four behaviours: reading a clamped slice of a file, splitting an MRG package into its
''' items, saving a short avih at full size, and round-tripping a negative Int64.
''' </summary>
Public Class StreamDataTests
    <Fact>
    Public Sub ReadsIntoBufferStopAtTheEndOfTheRange()
        Dim f As String = TestFiles.write("range.bin", New Byte() {0, 1, 2, 3, 4, 5, 6, 7, 8, 9})
        Dim part As IStreamData = TestFiles.open(f).getPartialData(2, 6)
        Dim buf(9) As Byte
        ' The part starts at byte 2 and holds 6 bytes, so part position 4 is file byte 6; only 2
        ' of the 5 bytes asked (6 and 7) remain, and they land at buf indexes 1 and 2.
        Assert.Equal(2L, part.getRealData(buf, 1, 4, 5))
        Assert.Equal(New Byte() {0, 6, 7, 0}, buf.Take(4).ToArray())
        ' Position 6 equals the part's length, so no bytes remain to read.
        Assert.Equal(0L, part.getRealData(buf, 0, 6, 1))
        ' FilteredData zeroes every 16th byte of the underlying data (offset 1) and clamps the same way.
        Dim filtered As New FilteredData(TestFiles.open(TestFiles.write("f.bin", Enumerable.Repeat(CByte(7), 20).ToArray())))
        Dim fb(3) As Byte
        ' Of the 20 bytes, only 17, 18 and 19 remain. Byte 17 (16 + 1) is zeroed, and fb(3) is
        ' never written.
        Assert.Equal(3L, filtered.getRealData(fb, 0, 17, 8))
        Assert.Equal(New Byte() {0, 7, 7, 0}, fb)
    End Sub

    <Fact>
    Public Sub PackageHandlerSplitsTheItems()
        ' MRG: magic "mrg0", count, first data offset, reserved; 76-byte entries (name, size, 0, 0).
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        ' Data starts after the 16-byte header and two 76-byte entries, at 168. one.txt takes
        ' bytes 1, 2, 3 and two.txt takes 4, 5.
        w.Write(&H3067726D) : w.Write(2) : w.Write(16 + 2 * 76) : w.Write(0)
        For Each entry In {Tuple.Create("one.txt", 3), Tuple.Create("two.txt", 2)}
            Dim nameBytes(63) As Byte
            System.Text.Encoding.ASCII.GetBytes(entry.Item1).CopyTo(nameBytes, 0)
            w.Write(nameBytes) : w.Write(entry.Item2) : w.Write(0) : w.Write(0)
        Next
        w.Write(New Byte() {1, 2, 3, 4, 5})
        Dim f As String = TestFiles.write("p.mrg", ms.ToArray())
        Dim pk As PackageFile = New MRGFile().handleData(f, TestFiles.open(f), TestFiles.window())
        Assert.Equal(2, pk.itemCount())
        Assert.Equal("two.txt", pk.item(1).name)
        Assert.Equal(New Byte() {4, 5}, pk.item(1).itemData.getRealData())
        ' Sixteen zero bytes lack the "mrg0" magic, so handleData returns Nothing.
        Assert.Null(New MRGFile().handleData(f, TestFiles.open(TestFiles.write("n.bin", New Byte(15) {})), TestFiles.window()))
    End Sub

    <Fact>
    Public Sub ShortAvihSavesAsAFullHeader()
        ' A 36-byte avih read from the file as RIFFLIST reads it saves as the 64 bytes of a new one.
        Dim reader As New BinaryReader(New MemoryStream(New Byte(35) {}))
        Dim avih As New RIFFavih(TestFiles.window(), "avih", reader, 36)
        Dim ms As New MemoryStream()
        avih.saveChunk(TestFiles.window(), reader, New BinaryWriter(ms))
        Assert.Equal(64L, ms.Length)
    End Sub

    <Fact>
    Public Sub Int64KeepsTheSignOfTheHighWord()
        Dim b(7) As Byte
        ' Writing -1 fills all eight bytes with FF, so reading it back must sign-extend through
        ' the high word.
        VB_AVIRead.DataConverter.writeInt64(b, 0, -1)
        Assert.Equal(-1L, VB_AVIRead.DataConverter.readInt64(b, 0))
    End Sub
End Class
