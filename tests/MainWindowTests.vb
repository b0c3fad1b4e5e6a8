Imports System.Windows.Forms

Public Class MainWindowTests
    ''' <summary>
    ''' Serialises the fmt and data chunks into a RIFF WAVE image; the same bytes back every WAV
    ''' file these tests open.
    ''' </summary>
    Private Shared Function wav() As Byte()
        ' 16-bit stereo PCM, 8000 Hz, 100 samples.
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        ' Little-endian fields: tag 1, 2 channels, &H1F40 = 8000 Hz, &H7D00 = 32000 bytes per
        ' second, block align 4 and 16 bits. So 8000 × 4 = 32000, and the 400 data bytes below
        ' make 400 / 4 = 100 blocks.
        w.Write(New Byte() {1, 0, 2, 0, &H40, &H1F, 0, 0, 0, &H7D, 0, 0, 4, 0, 16, 0})
        Dim fmt = TestFiles.chunk("fmt ", ms.ToArray())
        Dim data = TestFiles.chunk("data", Enumerable.Range(0, 400).Select(Function(i) CByte(i Mod 256)).ToArray())
        ' The fmt chunk comes before data inside the WAVE form;
        ' OpenDialogOpensEveryChosenFileAndReportsFailures builds a WAV with only a data chunk so
        ' that loading fails.
        Return TestFiles.chunk("RIFF", fmt.Concat(data).ToArray(), "WAVE")
    End Function

    ''' <summary>
    ''' Produces count identical frames of size bytes, zero after the header; header must be no
    ''' longer than size or CopyTo throws. Repeat hands back the same array each time, but
    ''' SelectMany copies its bytes, so the result is one flat count × size array.
    ''' </summary>
    Private Shared Function frames(ByVal header() As Byte, ByVal size As Integer, ByVal count As Integer) As Byte()
        Dim frame(size - 1) As Byte
        header.CopyTo(frame, 0)
        Return Enumerable.Repeat(frame, count).SelectMany(Function(b) b).ToArray()
    End Function

    Private Shared Function dts(ByVal sfreq As Integer) As Byte()
        ' Core frame: nblks 15, fsize 1023, amode 2, the given sfreq.
        Return frames(New Byte() {&H7F, &HFE, &H80, &H1, &HFC, &H3C, &H3F, &HF0, &H80 Or (sfreq << 2), 0, 0}, 1024, 3)
    End Function

    Private Shared Function pssa() As Byte()
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        ' Each literal is an Integer, so BinaryWriter writes 4 little-endian bytes; the SShd size
        ' 24 counts the six Integers after it.
        w.Write(Text.Encoding.ASCII.GetBytes("SShd")) : w.Write(24) : w.Write(16) : w.Write(44100) : w.Write(2) : w.Write(&H800) : w.Write(0) : w.Write(0)
        ' The SSbd size &H1000 matches New Byte(&HFFF), which holds 4096 zero bytes because the
        ' bound is the last index.
        w.Write(Text.Encoding.ASCII.GetBytes("SSbd")) : w.Write(&H1000) : w.Write(New Byte(&HFFF) {})
        Return ms.ToArray()
    End Function

    <Fact>
    Public Sub StartOpensTheCommandLineFilesInOrder()
        ' Given in this order, the WAV is expected as the first child and the DTS file as the
        ' second, each titled with its window kind and full path.
        Dim files() As String = {TestFiles.write("start.wav", wav()), TestFiles.write("start.dts", dts(13))}
        Dim titles As New List(Of String)
        ' A Windows Forms Timer raises Tick on the UI thread only while a message loop runs, so
        ' the snapshot is taken from inside the loop that AVIRead.main starts. Stop comes first so
        ' the handler runs once.
        Dim t As New Timer()
        t.Interval = 200
        AddHandler t.Tick, Sub()
                               t.Stop()
                               ' AVIRead.percent is read as the running main window; its caption
                               ' and the child captions are copied out before it closes.
                               Dim main As BaseForm = AVIRead.percent
                               titles.Add(main.Text)
                               titles.AddRange(main.MdiChildren.Select(Function(c) c.Text))
                               ' The assertion after main depends on this Exit click ending the
                               ' run so that main returns.
                               TestFiles.click(main, "mnuExit_Click")
                           End Sub
        t.Start()
        AVIRead.main(files)
        Assert.Equal({"AVIRead " & AVIRead.versionText, "WAVControl - " & files(0), "AudioControl - " & files(1)}, titles)
    End Sub

    <Fact>
    Public Sub OpenDialogOpensEveryChosenFileAndReportsFailures()
        ' The third is a WAV without a fmt chunk.
        Dim files() As String = {TestFiles.write("a.wav", wav()), TestFiles.write("none.bin", New Byte(15) {}),
                                 TestFiles.write("nofmt.wav", TestFiles.chunk("RIFF", TestFiles.chunk("data", New Byte(3) {}), "WAVE")), TestFiles.write("bad.dts", dts(4))}
        ' Counting before the click makes the check relative to whatever children are already
        ' open.
        Dim before As Integer = TestFiles.window().MdiChildren.Length
        ' The names go into the file dialog as one string of space-separated, double-quoted paths
        ' (ChrW(34) is the quote mark), the form a multi-select dialog takes for several files.
        ' The returned texts are then searched for the expected messages.
        Dim msgs = TestFiles.answerDialogs(Sub() TestFiles.click(TestFiles.window(), "mnuOpen_Click"), DialogResult.OK, TestFiles.saveTo(String.Join(" ", files.Select(Function(n) ChrW(34) & n & ChrW(34)))))
        ' Of the four files, only the first is expected to stay as a new window.
        Assert.Equal(before + 1, TestFiles.window().MdiChildren.Length)
        ' The 16-byte none.bin is reported as unsupported, with its path in the message.
        Assert.Contains(msgs, Function(m) m.Contains("File format not supported (" & files(1) & ")"))
        Assert.Contains(msgs, Function(m) m.Contains("Error in parsing the data"))
        ' The parse error leaves the main menu, and the WAV window that failed to load is closed.
        Assert.Same(TestFiles.window().mnuAVIRead, TestFiles.window().Menu)
        ' A WAVControl made for a failed file must not linger as a visible form outside the MDI
        ' parent.
        Assert.DoesNotContain(Application.OpenForms.Cast(Of Form)(), Function(c) TypeOf c Is WAVControl AndAlso c.MdiParent Is Nothing AndAlso c.Visible)
    End Sub

    <Fact>
    Public Sub AudioFormatsOpenInTheAudioWindow()
        ' Maps each written file to the wFormatTag its stream should report; the WAV's 1 comes
        ' from the first two fmt bytes. The MP3, MP2 and AC3 files are a few copies of one header,
        ' each padded to a fixed frame length.
        Dim expected As New Dictionary(Of String, Integer) From {
            {TestFiles.write("t.wav", wav()), 1},
            {TestFiles.write("t.mp3", frames(New Byte() {&HFF, &HFB, &H90, 0}, 417, 4)), &H55},
            {TestFiles.write("t.mp2", frames(New Byte() {&HFF, &HFD, &HC4, 0}, 768, 4)), &H50},
            {TestFiles.write("t.ac3", frames(New Byte() {&HB, &H77, 0, 0, &H1C, &H40, &HE1}, 1536, 2)), &H2000},
            {TestFiles.write("t.dts", dts(13)), &H2001},
            {TestFiles.write("t.pss", pssa()), &H2081}}
        For Each pair In expected
            ' All six formats are expected to open in a WAVControl.
            Dim frm As Form = TestFiles.openFile(pair.Key)
            Assert.IsType(Of WAVControl)(frm)
            ' theStream is read through TestFiles.field and cast to AudioStream; the tag is
            ' widened with CInt to compare with the Integer value.
            Assert.Equal(pair.Value, CInt(CType(TestFiles.field(frm, "theStream"), AudioStream).getFormat().wFormatTag))
        Next
    End Sub

    <Fact>
    Public Sub MultitrackWindowOpensAndSavesTheTracks()
        ' SRB: header with the entry count at 26, then 16-byte entries (type 4 = audio, offset, size, rate).
        Dim srb(32 + 32 + 2 * (16 + 16384) - 1) As Byte
        ' The array length is 32864 = 64 header bytes + 2 × 16400; the two entries sit at 32 and
        ' 48.
        Text.Encoding.ASCII.GetBytes("SRB0").CopyTo(srb, 0)
        BitConverter.GetBytes(&H20001).CopyTo(srb, 4)
        srb(26) = 2
        For i As Integer = 0 To 1
            srb(32 + i * 16) = 4
            ' Within each entry the type is at +0, the offset at +4, the size at +8 and the rate
            ' at +14. Offsets 64 and 64 + 16400 = 16464 put the second track flush with the end,
            ' since 16464 + 16400 = 32864.
            BitConverter.GetBytes(64 + i * 16400).CopyTo(srb, 36 + i * 16)
            BitConverter.GetBytes(16400).CopyTo(srb, 40 + i * 16)
            BitConverter.GetBytes(44100).CopyTo(srb, 46 + i * 16)
        Next
        ' The .srb extension is expected to open a MultiAud window with one list line per entry.
        Dim frm As MultiAud = TestFiles.openFile(TestFiles.write("m.srb", srb))
        Assert.Equal(2, frm.ListBox1.Items.Count)
        frm.ListBox1.SelectedIndex = 1
        Dim before As Integer = TestFiles.window().MdiChildren.Length
        ' Opening the selected second track adds exactly one MDI child.
        TestFiles.click(frm, "btnOpen_Click")
        Assert.Equal(before + 1, TestFiles.window().MdiChildren.Length)
        ' The empty m.txt is written only to learn the test folder, where the chosen save name is
        ' placed.
        Dim target As String = Path.Combine(Path.GetDirectoryName(TestFiles.write("m.txt", New Byte() {})), "chosen.wav")
        TestFiles.answerDialogs(Sub() frm.saveAll(), DialogResult.OK, TestFiles.saveTo(target))
        ' Only the folder of the chosen name is used: the track is expected as Audio001.wav beside
        ' it, larger than 16384 bytes.
        Dim saved As String = Path.Combine(Path.GetDirectoryName(target), "Audio001.wav")
        Assert.True(File.Exists(saved))
        Assert.True(New FileInfo(saved).Length > 16384)
    End Sub

    <Fact>
    Public Sub MPEG2HeaderWindowShowsAndSavesTheMatrices()
        Dim m2v(199) As Byte
        ' After 00 00 01 B3, the bytes 2D 01 E0 hold the 12-bit width &H2D0 = 720 and height &H1E0
        ' = 480. The final zero byte leaves both load-matrix flags clear, and the shown intra
        ' matrix begins with the standard default values.
        Dim hdr() As Byte = {0, 0, 1, &HB3, &H2D, &H1, &HE0, &H24, &HFF, &HFF, &HE0, 0}
        hdr.CopyTo(m2v, 0)
        Dim frm As M2VHdr = TestFiles.openFile(TestFiles.write("v.m2v", m2v))
        Assert.Equal("720", frm.txtWidth.Text)
        Assert.Equal("480", frm.txtHeight.Text)
        Assert.StartsWith("08 16 19 22 26 27 29 34", frm.txtIntraQuant.Text)
        Dim target As String = Path.Combine(Path.GetDirectoryName(TestFiles.write("q.txt", New Byte() {})), "q.matrix")
        TestFiles.answerDialogs(Sub() TestFiles.click(frm, "btnSave_Click"), DialogResult.OK, TestFiles.saveTo(target))
        Dim saved() As Byte = File.ReadAllBytes(target)
        ' The 128 bytes are the 64 intra entries followed by the 64 non-intra ones.
        Assert.Equal(128, saved.Length)
        Assert.Equal(New Byte() {8, 16, 19, 22}, saved.Take(4).ToArray())
        ' Intra entries × 2 + 0 turn 16 into 32 and 19 into 38, while the first entry stays 8.
        ' Non-intra entries × 1 + 1 turn the default 16 into 17, at index 64.
        frm.txtIntraMul.Text = "2" : frm.txtIntraAdd.Text = "0" : frm.txtInterMul.Text = "1" : frm.txtInterAdd.Text = "1"
        TestFiles.answerDialogs(Sub() TestFiles.click(frm, "btnSaveFormula_Click"), DialogResult.OK, TestFiles.saveTo(target & "2"))
        saved = File.ReadAllBytes(target & "2")
        Assert.Equal(New Byte() {8, 32, 38}, saved.Take(3).ToArray())
        Assert.Equal(17, saved(64))
        frm.txtMatrixName.Text = "Default"
        ' Saving the name raises no message box, and a file opened afterwards shows the same name,
        ' so the name outlives the window it was set in.
        Assert.Empty(TestFiles.answerDialogs(Sub() TestFiles.click(frm, "btnSaveName_Click")))
        Assert.Equal("Default", CType(TestFiles.openFile(TestFiles.write("v2.m2v", m2v)), M2VHdr).txtMatrixName.Text)
    End Sub

    <Fact>
    Public Sub LimeFileOpensInTheOldViewer()
        ' The 250 bytes are a 196-byte header (its length &HC4 stored at 0), three 8-byte index
        ' slots, then 30 data bytes.
        Dim lime(196 + 3 * 8 + 30 - 1) As Byte
        BitConverter.GetBytes(&HC4).CopyTo(lime, 0)
        Text.Encoding.ASCII.GetBytes("vidsDIB ").CopyTo(lime, 16)
        BitConverter.GetBytes(1).CopyTo(lime, 36) : BitConverter.GetBytes(10).CopyTo(lime, 40) : BitConverter.GetBytes(2).CopyTo(lime, 48)
        Text.Encoding.ASCII.GetBytes("name").CopyTo(lime, 92)
        BitConverter.GetBytes(40).CopyTo(lime, 156) : BitConverter.GetBytes(8).CopyTo(lime, 160) : BitConverter.GetBytes(8).CopyTo(lime, 164)
        For i As Integer = 0 To 1
            ' Two index entries of offset and size: 220 and 230, each 10 bytes long, ending at
            ' 240; the third slot stays zero.
            BitConverter.GetBytes(196 + 24 + i * 10).CopyTo(lime, 196 + i * 8)
            BitConverter.GetBytes(10).CopyTo(lime, 200 + i * 8)
        Next
        Dim msgs As List(Of String) = Nothing
        ' This openFile overload also hands back the message texts through msgs.
        Dim frm As Form = TestFiles.openFile(TestFiles.write("l.lim", lime), msgs)
        Assert.IsType(Of AVIControl)(frm)
        ' The string written at 92 is expected to appear in a message shown while opening.
        Assert.Contains(msgs, Function(m) m.Contains("name"))
    End Sub

    <Fact>
    Public Sub ImportsAPSSADPCMStream()
        ' 512 zero bytes, of which only the 16..496 range is imported.
        Dim f As String = TestFiles.write("raw.bin", New Byte(&H1FF) {})
        Dim dlg As New PSSADPCMImport()
        dlg.txtFName.Text = f : dlg.txtStart.Text = "16" : dlg.txtEnd.Text = "496" : dlg.txtNChannel.Text = "2" : dlg.txtSFreq.Text = "44100" : dlg.txtInterleave.Text = "1"
        TestFiles.click(dlg, "btnOk_Click")
        ' 496 − 16 = 480 bytes with a 32-byte block align give 480 / 32 = 15, the expected audio
        ' size.
        Assert.Equal(15L, dlg.astm.getAudioSize())
        Assert.Equal(32, CInt(dlg.astm.getFormat().nBlockAlign))
        Dim bad As New PSSADPCMImport()
        ' Only the file and a 24-byte range are set, with channels, rate and interleave left
        ' blank. This is rejected with a range message, and astm stays Nothing.
        bad.txtFName.Text = f : bad.txtStart.Text = "16" : bad.txtEnd.Text = "40"
        Assert.Contains(TestFiles.answerDialogs(Sub() TestFiles.click(bad, "btnOk_Click"), DialogResult.OK), Function(m) m.Contains("valid file range"))
        Assert.Null(bad.astm)
    End Sub

    <Fact>
    Public Sub JobBarStopsWithTheJobMenuAndEscape()
        Dim w As BaseForm = TestFiles.window()
        Dim p As IProgressionViewer = w
        ' Starting a job swaps in the operation menu and shows the progress bar.
        p.resetPercentage("Job", Drawing.Color.Red)
        Assert.Same(w.mnuOperation, w.Menu)
        Assert.True(w.pbPercent.Visible)
        ' The Job > Stop handler sets the cancel flag.
        TestFiles.click(w, "mnuJobStop_Click")
        Assert.True(p.isCancelled())
        ' close restores the main menu and clears the flag, so the next check starts uncancelled.
        p.close()
        Assert.Same(w.mnuAVIRead, w.Menu)
        Assert.False(p.isCancelled())
        ' Escape with no job running leaves the flag clear; Escape cancels only after
        ' resetPercentage has started a job.
        w.BaseForm_KeyDown(w, New KeyEventArgs(Keys.Escape))
        Assert.False(p.isCancelled())
        p.resetPercentage("Job", Drawing.Color.Red)
        w.BaseForm_KeyDown(w, New KeyEventArgs(Keys.Escape))
        Assert.True(p.isCancelled())
        ' Closed again so the window ends with no job running.
        p.close()
    End Sub

    <Fact>
    Public Sub WindowMenuAboutAndCloseAll()
        ' Exit comes first so that the window fetched next holds only the two WAV children opened
        ' here, which c(0) and c(1) index.
        TestFiles.click(TestFiles.window(), "mnuExit_Click")
        Dim w As BaseForm = TestFiles.window()
        TestFiles.openFile(TestFiles.write("w1.wav", wav()))
        TestFiles.openFile(TestFiles.write("w2.wav", wav()))
        TestFiles.click(w, "mnuTileV_Click")
        ' The children are captured now so that their disposal can be checked after Exit.
        Dim c() As Form = w.MdiChildren
        ' Tile vertical gives equal heights; tile horizontal gives equal widths.
        Assert.Equal(c(0).Height, c(1).Height)
        TestFiles.click(w, "mnuTileH_Click")
        Assert.Equal(c(0).Width, c(1).Width)
        TestFiles.click(w, "mnuCascade_Click")
        ' The About box text is expected to contain the version string.
        Assert.Contains(TestFiles.answerDialogs(Sub() TestFiles.click(w, "mnuAbout_Click")), Function(m) m.Contains(AVIRead.versionText))
        TestFiles.click(w, "mnuExit_Click")
        Assert.True(w.IsDisposed)
        ' Exit disposes of the main window and every child captured earlier.
        Assert.All(c, Sub(f) Assert.True(f.IsDisposed))
    End Sub
    ''' <summary>
    ''' A ChapterHandler with no chapters and no-op updates, so frmChapters starts empty and the
    ''' list shows only what an import loads.
    ''' </summary>
    Private Class NoChapters
        Implements ChapterHandler
        Public Function getChapters() As ArrayList Implements ChapterHandler.getChapters
            Return New ArrayList
        End Function
        Public Sub updateChapters(ByVal chapters As ArrayList) Implements ChapterHandler.updateChapters
        End Sub
        Public Sub updatePosition(ByVal frameNo As Integer) Implements ChapterHandler.updatePosition
        End Sub
    End Class

    <Fact>
    Public Sub ChapterImportReadsTimecodeAndNamedLists()
        ' At 25 fps; the semicolon form counts drop-frame frames at 30000/1001.
        Dim frm As New frmChapters(New NoChapters(), 25, 1, "")
        frm.Show()
        ' Writes the text as a file, answers the Import dialog with its path and returns the list
        ' items as text, each shaped as frame, comma, space, name.
        Dim import = Function(name As String, lines As String)
                         Dim f As String = TestFiles.write(name, Text.Encoding.ASCII.GetBytes(lines))
                         TestFiles.answerDialogs(Sub() TestFiles.click(frm, "btnImport_Click"), DialogResult.OK, TestFiles.saveTo(f))
                         Return frm.lbChapter.Items.Cast(Of Object).Select(Function(c) c.ToString()).ToArray()
                     End Function
        ' Drop-frame 00:00:10;15 counts 10 × 30 + 15 = 315 frames (none dropped in minute 0): 315
        ' × 1001 / 30000 = 10.51 s, × 25 = 262.76 → 263. 00:10:00;00 counts 18000 − 9 × 2 = 17982
        ' frames: 599.9994 s × 25 = 14999.985 → 15000. In the named list, 10.000 s gives 250, and
        ' the second import shows only its own two items, so an import replaces the list.
        Assert.Equal({"0, ", "263, ", "15000, "}, import("ch.txt", "00:00:00;00" & vbCrLf & "00:00:10;15" & vbCrLf & "00:10:00;00" & vbCrLf))
        ' The last time line has no name line after it.
        Assert.Equal({"0, Start", "250, "}, import("ch2.txt", "CHAPTER01=00:00:00.000" & vbCrLf & "CHAPTER01NAME=Start" & vbCrLf & "CHAPTER02=00:00:10.000" & vbCrLf))
        frm.Close()
    End Sub
End Class
