Imports System.Drawing
Imports System.Windows.Forms

Public Class PackageTests
    ''' <summary>Integers as 4 little-endian bytes, Longs as 8, Shorts as 2 big-endian, strings as ASCII.</summary>
    Private Function bin(ByVal ParamArray parts() As Object) As Byte()
        Dim ms As New MemoryStream()
        For Each p As Object In parts
            Dim b() As Byte
            If TypeOf p Is Integer Then
                b = BitConverter.GetBytes(CInt(p))
            ElseIf TypeOf p Is Long Then
                b = BitConverter.GetBytes(CLng(p))
            ElseIf TypeOf p Is Short Then
                b = BitConverter.GetBytes(CShort(p)).Reverse().ToArray()
            ElseIf TypeOf p Is String Then
                b = System.Text.Encoding.ASCII.GetBytes(CStr(p))
            Else
                b = CType(p, Byte())
            End If
            ms.Write(b, 0, b.Length)
        Next
        Return ms.ToArray()
    End Function

    Private Function pad(ByVal s As String, ByVal n As Integer) As String
        ' Fixed-width, null-padded name field; a string already n or more characters long comes
        ' back unchanged, not cut.
        Return s.PadRight(n, ControlChars.NullChar)
    End Function

    Private Function lastPackage() As PackageControl
        ' The tests take the last PackageControl among the MDI children as the one just opened.
        Return TestFiles.window().MdiChildren.OfType(Of PackageControl)().Last()
    End Function

    <Fact>
    Public Sub AfsItemOpensAndSaves()
        ' Item 1: two MP3 frames (MPEG-1 layer 3, 128 kbit/s, 48 kHz: 384 bytes each); item 2: 3 bytes.
        Dim mp3(767) As Byte
        ' &H4494FBFF written little-endian is FF FB 94 44, the frame header, placed at 0 and at
        ' 384.
        bin(&H4494FBFF).CopyTo(mp3, 0) : bin(&H4494FBFF).CopyTo(mp3, 384)
        Dim names = bin(pad("song.mp3", 48), pad("two.bin", 48))
        ' AFS\0 and the count 2 are followed by (offset, size) pairs (48, 768), (816, 3) and (819,
        ' 96) for the name table. 4 + 4 + 3 × 8 = 32 bytes plus 16 zeros put item 1 at 48; then 48
        ' + 768 = 816 and 816 + 3 = 819.
        Dim afs = bin("AFS", New Byte() {0}, 2, 48, 768, 816, 3, 819, names.Length, New Byte(15) {}, mp3, New Byte() {7, 8, 9}, names)
        Dim f As String = TestFiles.write("p.afs", afs)
        ' testFile is expected to open the package without any message box.
        Assert.Empty(TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f)))
        Dim frm As PackageControl = lastPackage()
        ' Items are listed as name and size.
        Assert.Equal("two.bin (3)", frm.ListBox1.Items(1).ToString())
        Dim audio As Integer = TestFiles.window().MdiChildren.OfType(Of WAVControl)().Count()
        frm.ListBox1.SelectedIndex = 0
        ' Opening the MP3 item adds one WAVControl.
        frm.btnOpen.PerformClick()
        Assert.Equal(audio + 1, TestFiles.window().MdiChildren.OfType(Of WAVControl)().Count())
        frm.ListBox1.SelectedIndex = 1
        Dim target As String = Path.Combine(Path.GetDirectoryName(f), "two.bin")
        ' Saving the selected item writes its raw bytes to the chosen path.
        TestFiles.answerDialogs(Sub() frm.btnSave.PerformClick(), DialogResult.OK, TestFiles.saveTo(target))
        Assert.Equal(New Byte() {7, 8, 9}, File.ReadAllBytes(target))
    End Sub

    ''' <summary>
    ''' Each handler's layout with the items {1, 2, 3} and {4, 5}, opened as File > Open does.
    ''' </summary>
    <Theory>
    <InlineData("p.mb")> <InlineData("p.nsa")> <InlineData("p.pk2")> <InlineData("p.ska")> <InlineData("p.pac")>
    <InlineData("p.sm4")> <InlineData("p.arc")> <InlineData("p.bnd")> <InlineData("p.fjs")> <InlineData("p.fpk")>
    <InlineData("p.gtb")> <InlineData("p.kcp")> <InlineData("p.lac")> <InlineData("p.awf")>
    Public Sub HandlerPackageOpens(ByVal name As String)
        Dim a() As Byte = {1, 2, 3}, b() As Byte = {4, 5}
        Dim data() As Byte = Nothing
        Select Case name
            ' 24 header bytes, a 48-byte entry for a, a 44-byte one for b and 1932 zeros reach
            ' 2048, where a starts; 3 + 2045 more reach 4096 for b.
            Case "p.mb" : data = bin("MB13CDVD", 2, 0, 2048, 0, pad("a", 36), 3L, New Byte(3) {}, pad("b", 36), 2L, New Byte(1931) {}, a, New Byte(2044) {}, b)
            ' 2S is the count, and {0, 0, 0, 36} is a big-endian 36 where data begins: 6 header
            ' bytes + two 15-byte entries. Each pair of Shorts forms a big-endian 32-bit value,
            ' with offsets counted from 36 (a at 0, b at 3).
            Case "p.nsa" : data = bin(2S, New Byte() {0, 0, 0, 36}, "a", New Byte(1) {}, 0S, 0S, 0S, 3S, 0S, 3S, "b", New Byte(1) {}, 0S, 3S, 0S, 2S, 0S, 2S, a, b)
            ' Names are length-prefixed: 10 header bytes and two 10-byte entries put a at 30.
            Case "p.pk2" : data = bin(New Byte() {5}, "PACK2", 2, New Byte() {1}, "a", 30, 3, New Byte() {1}, "b", 33, 2, a, b)
            ' 8 header bytes + 2 × 24-byte entries = 56.
            Case "p.ska" : data = bin("IPF2", 2, pad("a", 16), 56, 3, pad("b", 16), 59, 2, a, b)
            ' There are no offsets, only sizes, so a and b follow the 8 + 2 × 32 = 72 header bytes
            ' in order.
            Case "p.pac" : data = bin("PAC1", 2, pad("a", 16), 3, New Byte(11) {}, pad("b", 16), 2, New Byte(11) {}, a, b)
            Case "p.sm4"
                ' The item data lives in p.bin beside the index: a at 0, and b at 2048 after 3 +
                ' 2045 bytes.
                TestFiles.write("p.bin", bin(a, New Byte(2044) {}, b))
                ' After a 16-byte header, the entries hold a sector, a 1 and a Long size: (0, 3)
                ' and (1, 2), where 1 × 2048 is b's offset.
                data = bin("SM4L", 2, 0L, 0, 1, 3L, 1, 1, 2L)
            ' 8 header bytes + 2 × 49-byte entries (offset, size, a length byte 40, then the name)
            ' = 106.
            Case "p.arc" : data = bin("ARC2", 2, 106, 3, New Byte() {40}, pad("a", 40), 109, 2, New Byte() {40}, pad("b", 40), a, b)
            ' The entries (0, 68, 3, 64) and (1, 71, 2, 66) end at 64, where the names sit at 64
            ' and 66, and a follows at 68.
            Case "p.bnd" : data = bin("BND", New Byte() {0}, 65535, 0, 0, 2, 64, 0, 0, 0, 68, 3, 64, 1, 71, 2, 66, "a", New Byte() {0}, "b", New Byte() {0}, a, b)
            ' Entries give a name-table offset (0 for a, 2 for b after a\0), a size and a Long
            ' data offset. 84 header bytes + 32 entry bytes + 4 name bytes = 120.
            Case "p.fjs" : data = bin("FJSYS", New Byte(2) {}, 120, 4, 2, New Byte(63) {}, 0, 3, 120L, 2, 2, 123L, "a", New Byte() {0}, "b", New Byte() {0}, a, b)
            ' With no magic, the count is followed by 32-byte entries of offset, size and name: 4
            ' + 64 = 68.
            Case "p.fpk" : data = bin(2, 68, 3, pad("a", 24), 71, 2, pad("b", 24), a, b)
            Case "p.gtb"
                ' p.gpk holds the data, each item behind a 64-byte record header, so the second
                ' record starts at 64 + 3 = 67.
                TestFiles.write("p.gpk", bin(pad("JPEG", 32), 3, New Byte(27) {}, a, pad("JPEG", 32), 2, New Byte(27) {}, b))
                ' 67 is where the second record starts in p.gpk.
                data = bin(2, 0, 2, 0, 67, "a", New Byte() {0}, "b", New Byte() {0})
            ' 12 header bytes, a 36-byte entry for a and a 32-byte one for b end at 80.
            Case "p.kcp" : data = bin("KCAP", 2, 0, pad("a", 24), 80, 3, 0, pad("b", 24), 83, 2, a, b)
            ' 8 header bytes + 2 × 40-byte entries = 88.
            Case "p.lac" : data = bin("LAC", New Byte() {0}, 2, pad("a", 32), 3, 88, pad("b", 32), 2, 91, a, b)
            ' 28 header bytes + 2 × 64-byte entries, each ending in a 48-byte name, = 156.
            Case "p.awf" : data = bin("1AWF", 64, 1, 2, 20, 0, 0, 64, 156, 3, 0, pad("a", 48), 64, 159, 2, 0, pad("b", 48), a, b)
        End Select
        Dim f As String = TestFiles.write(name, data)
        Assert.Empty(TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f)))
        Dim pk As PackageControl = lastPackage()
        ' The package window is titled with the file path.
        Assert.Equal(f, pk.Text)
        Assert.Equal(2, pk.ListBox1.Items.Count)
        ' getRealData on the second item must return exactly b, which checks the offset and size
        ' read for it.
        Assert.Equal(b, CType(pk.ListBox1.Items(1), PackageItem).itemData.getRealData())
    End Sub

    <Fact>
    Public Sub WrongMagicIsNotSupported()
        ' A KCAP layout with a wrong magic: every handler passes it on, and so does SaisyuuPack.
        Dim f As String = TestFiles.write("bad.kcp", bin("KCAQ", 1, 0, pad("a", 24), 44, 3, 0, 0, 0))
        Assert.Contains(TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f)), Function(m) m.Contains("File format not supported"))
    End Sub

    ''' <summary>A 3x2 BMP (rows bottom-up, each padded to 4 bytes) with the given bits, palette and rows.</summary>
    Private Function bmp(ByVal bits As Integer, ByVal pal() As Byte, ByVal rows() As Byte) As Byte()
        ' A 14-byte file header (BM, file size, reserved, data offset 54 + palette) comes first.
        ' Then a 40-byte info header: width 3, height 2, planes 1 in the low 16 bits and bit count
        ' in the high 16 bits of one Integer (24 gives &H180001), no compression, the image size,
        ' then four zero Integers.
        Return bin("BM", 54 + pal.Length + rows.Length, 0, 54 + pal.Length, 40, 3, 2, 1 + bits * &H10000, 0, rows.Length, 0L, 0L, pal, rows)
    End Function

    <Fact>
    Public Sub BmpOpensAsImage()
        ' 24-bit, B G R: bottom row blue, -, (10, 20, 30); top row red, -, green.
        Dim f As String = TestFiles.write("c.bmp", bmp(24, New Byte() {}, New Byte() {255, 0, 0, 0, 0, 0, 30, 20, 10, 0, 0, 0, 0, 0, 255, 0, 0, 0, 0, 255, 0, 0, 0, 0}))
        ' GetPixel counts y from the top, so the second row written, the top one, supplies y = 0.
        Dim img As Bitmap = CType(New BMPFile().handleData(f, TestFiles.open(f), TestFiles.window()), ImageFile).getImage()
        Assert.Equal({Color.Red, Color.Lime, Color.Blue, Color.FromArgb(10, 20, 30)}.Select(Function(c) c.ToArgb()),
                     {img.GetPixel(0, 0), img.GetPixel(2, 0), img.GetPixel(0, 1), img.GetPixel(2, 1)}.Select(Function(c) c.ToArgb()))
        ' 8-bit: palette entries are B, G, R; index 1 (red) is the top left.
        Dim f8 As String = TestFiles.write("c8.bmp", bmp(8, New Byte() {255, 0, 0, 0, 0, 0, 255, 0}.Concat(New Byte(1015) {}).ToArray(), New Byte() {0, 0, 0, 0, 1, 0, 0, 0}))
        ' The palette is 8 + 1016 = 1024 bytes, 256 four-byte entries, and each 3-byte row is
        ' padded to 4.
        img = CType(New BMPFile().handleData(f8, TestFiles.open(f8), TestFiles.window()), ImageFile).getImage()
        Assert.Equal(Color.Red.ToArgb(), img.GetPixel(0, 0).ToArgb())
        ' The top left red again in 32 bits (the fourth byte is no alpha), 16 bits (5-5-5) and 4 bits
        ' (palette index 1).
        Dim others As New Dictionary(Of Integer, Byte()) From {
            {32, bmp(32, New Byte() {}, New Byte(11) {}.Concat(New Byte() {0, 0, 255, 0}).Concat(New Byte(7) {}).ToArray())},
            {16, bmp(16, New Byte() {}, New Byte(7) {}.Concat(New Byte() {0, &H7C}).Concat(New Byte(5) {}).ToArray())},
            {4, bmp(4, New Byte() {0, 0, 0, 0, 0, 0, 255, 0}.Concat(New Byte(55) {}).ToArray(), New Byte(3) {}.Concat(New Byte() {&H10, 0, 0, 0}).ToArray())}}
        ' Rows are 12 bytes at 32 bits; at 16 bits, 6 padded to 8 with the pixel 00 7C = &H7C00,
        ' all five red bits set. At 4 bits they are 2 padded to 4, with &H10 whose high nibble is
        ' the first pixel.
        For Each pair In others
            Dim fo As String = TestFiles.write("c" & pair.Key & ".bmp", pair.Value)
            img = CType(New BMPFile().handleData(fo, TestFiles.open(fo), TestFiles.window()), ImageFile).getImage()
            Assert.Equal(Color.Red.ToArgb(), img.GetPixel(0, 0).ToArgb())
        Next
        ' Through testFile, the BMP is expected to open in one more PictureViewer.
        Dim viewers As Integer = TestFiles.window().MdiChildren.OfType(Of PictureViewer)().Count()
        Assert.Empty(TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f)))
        Assert.Equal(viewers + 1, TestFiles.window().MdiChildren.OfType(Of PictureViewer)().Count())
    End Sub

    <Fact>
    Public Sub SM4LItemPast2GBOpens()
        ' Item 2 starts at sector 1048576 (2 GB) of a sparse .bin.
        Dim f As String = TestFiles.write("big.sm4", bin("SM4L", 2, 0L, 0, 1, 3L, 1048576, 1, 2L))
        ' The .bin shares the index's name. 1048576 × 2048 = 2147483648 is one past
        ' Int32.MaxValue, so the Seek uses a Long product, and item 2's offset cannot fit in an
        ' Integer.
        Using fs As New FileStream(Path.ChangeExtension(f, ".bin"), FileMode.Create)
            fs.Write({1, 2, 3}, 0, 3) : fs.Seek(1048576L * 2048, SeekOrigin.Begin) : fs.Write({4, 5}, 0, 2)
        End Using
        Assert.Empty(TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f)))
        ' Reading the bytes back checks the offset past 2 GB.
        Assert.Equal(New Byte() {4, 5}, CType(lastPackage().ListBox1.Items(1), PackageItem).itemData.getRealData())
    End Sub

    <Fact>
    Public Sub MpegSystemStreamParses()
        ' A pack (SCR &H4000, mux rate 3528), a system header with two stream bounds and a video
        ' packet (PTS &H4000, 10 data bytes); it ends there with no end code.
        Dim f As String = TestFiles.write("s.mpg", bin(New Byte() {0, 0, 1, &HBA, &H21, 0, 1, &H80, 1, &H80, &H1B, &H91},
            New Byte() {0, 0, 1, &HBB, 0, 12, &H80, &H1B, &H91, 5, &HE1, &HFF, &HE0, &HE0, &H2E, &HC0, &HC0, &H20},
            New Byte() {0, 0, 1, &HE0, 0, 15, &H21, 0, 1, &H80, 1}, New Byte(9) {}))
        Dim w As BaseForm = TestFiles.window()
        ' The parse runs on a worker and gets 10 seconds, so a parse that never returns fails the
        ' test rather than hanging it; the stream has no end code.
        Dim parse = Threading.Tasks.Task.Run(Function() New MPGFile().handleData(f, TestFiles.open(f), w))
        Assert.True(parse.Wait(10000))
        Dim mpg As IStreamFile = CType(parse.Result, IStreamFile)
        Assert.Equal(1, mpg.getCount())
        ' The SCR bits 21 00 01 80 01 give &H4000 = 16384, shown in hex as 4000. The mux-rate bits
        ' 80 1B 91 give 3528, shown in decimal.
        Assert.Contains("system_clock_reference: 4000" & vbCrLf & "mux_rate: 3528", mpg.getValue(0))
        Dim pack As IStreamFile = mpg.parseFile(0)
        Assert.Contains("Stream 0xC0 STD_buffer_bound_scale=0, STD_buffer_size_bound=32", pack.getValue(0))
        ' The packet length 15 minus the 5 PTS bytes leaves the 10 data bytes.
        Assert.Contains("presentation_time_stamp: 4000" & vbCrLf & "Data Length: 10", pack.getValue(1))
    End Sub

    <Fact>
    Public Sub TprReaderCountsBytesReadInOffsets()
        Dim r As New MyIOReader(New BinaryReader(New MemoryStream(System.Text.Encoding.ASCII.GetBytes("xxABCyyyyDEF"))))
        ' seekToString returns the offset of the match from the stream start, 2 for ABC.
        Assert.Equal(2, r.seekToString("ABC"))
        r.readToBuffer(New Byte(2) {}, 3)
        ' 9 is DEF's offset from the start, so the 3 bytes taken by readToBuffer are counted in.
        Assert.Equal(9, r.seekToString("DEF"))
    End Sub
End Class
