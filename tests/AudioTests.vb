' Drives the program's audio window through its private menu handlers and checks what it shows and
' what it saves. Test inputs are built in memory (an ADX header with numbered data bytes, and
' 16-bit stereo WAVs) and written to files with the TestFiles helpers. openWindow leaves exactly
' one audio window open, and menu clicks a handler while a 100 ms timer answers the modal dialogs
' that the handler raises. The filter tests keep a fixed order: the LPCM reader filter first, then
' processing filters, then a writer filter, then Save As, whose bytes are read back and checked.
Imports System.Drawing
Imports System.Windows.Forms

Public Class AudioTests
    ''' <summary>An ADX header for 44100 Hz stereo, 18-byte frames, and two frames of data.</summary>
    Private Shared Function makeADX() As Byte()
        ' An upper bound of &H20 + 35 gives 0x20 + 36 bytes: the header, then 36 data bytes. The
        ' tests expect those 36 back as nBlockAlign (2 channels × 18) and as the filtered data
        ' size.
        Dim b(&H20 + 35) As Byte
        Array.Copy(New Byte() {&H80, 0, 0, &H1C, 3, &H12, 4, 2, 0, 0, &HAC, &H44, 0, 0, 0, 64}, b, 16)
        Array.Copy(System.Text.Encoding.ASCII.GetBytes("(c)CRI"), 0, b, &H1A, 6)
        ' Each data byte holds its own offset (0x20 to 0x43), so a saved copy can be compared with
        ' Skip(&H20) of a freshly built header.
        For i As Integer = &H20 To b.Length - 1
            b(i) = CByte(i)
        Next
        Return b
    End Function

    ''' <summary>16-bit stereo WAV: a soft square wave on the left, a loud one on the right.</summary>
    Private Shared Function makeWAV(ByVal samples As Integer) As Byte()
        ' Each frame yields left then right. Left flips between ±1000 every 10 frames (period 20)
        ' and right between 30000 and -20000 every 4 frames (period 8), so 2000 samples means 2000
        ' frames and 4000 values.
        Return makeWAV(Enumerable.Range(0, samples).SelectMany(Function(i) {If(i Mod 20 < 10, 1000, -1000), If(i Mod 8 < 4, 30000, -20000)}))
    End Function

    ''' <summary>16-bit stereo WAV at 44100 Hz of these values, left and right in turn.</summary>
    Private Shared Function makeWAV(ByVal values As IEnumerable(Of Integer)) As Byte()
        ' CShort throws for a value outside the Int16 range; each value then becomes two bytes in
        ' the platform's byte order.
        Dim data() As Byte = values.SelectMany(Function(v) BitConverter.GetBytes(CShort(v))).ToArray()
        Dim fmt() As Byte = {1, 0, 2, 0, &H44, &HAC, 0, 0, &H10, &HB1, 2, 0, 4, 0, 16, 0}
        ' Later tests read the data size at offset 40 and the samples from offset 44, which is 12
        ' bytes of RIFF header, a 24-byte fmt chunk and the data chunk's own 8-byte header.
        Return TestFiles.chunk("RIFF", TestFiles.chunk("fmt ", fmt).Concat(TestFiles.chunk("data", data)).ToArray(), "WAVE")
    End Function

    ''' <summary>
    ''' Every MDI child is closed first so that Single finds only the window for f; it throws if
    ''' opening gave none or more than one.
    ''' </summary>
    Private Shared Function openWindow(ByVal f As String) As WAVControl
        Dim main As BaseForm = TestFiles.window()
        For Each c As Form In main.MdiChildren
            c.Close()
        Next
        TestFiles.answerDialogs(Sub() main.testFile(f))
        Return main.MdiChildren.OfType(Of WAVControl)().Single()
    End Function

    ''' <summary>
    ''' Calls the window's private menu handler; each of the program's dialogs is given to setup
    ''' (or answered OK), and the texts of the message boxes are returned.
    ''' </summary>
    Private Shared Function menu(ByVal w As WAVControl, ByVal handler As String, Optional ByVal setup As Action(Of Form) = Nothing) As List(Of String)
        ' seen gathers the message box texts; done remembers program dialogs already handed to
        ' setup, so a later tick on a dialog that is still open cancels it instead of running
        ' setup again.
        Dim seen As New List(Of String)
        Dim done As New List(Of Form)
        Dim t As New Timer() With {.Interval = 100}
        AddHandler t.Tick, Sub()
                               ' The newest modal form is the dialog currently blocking the
                               ' handler; with none open, the tick waits for the next one.
                               Dim f As Form = Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Modal)
                               If f Is Nothing Then Return
                               ' Stopped while one dialog is handled so that no tick runs in the
                               ' middle of it, and restarted once the dialog has been dealt with.
                               t.Stop()
                               ' A modal form from outside WAVControl's assembly counts as a
                               ' message box; its private msgbox_text is read by reflection before
                               ' it is answered OK.
                               If f.GetType().Assembly IsNot GetType(WAVControl).Assembly Then
                                   seen.Add(CStr(f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(f)))
                                   f.DialogResult = DialogResult.OK
                               ElseIf setup IsNot Nothing AndAlso Not done.Contains(f) Then
                                   done.Add(f)
                                   setup(f)
                               Else
                                   ' Without setup a dialog gets OK; a dialog that setup has seen
                                   ' but left open gets Cancel.
                                   f.DialogResult = If(done.Contains(f), DialogResult.Cancel, DialogResult.OK)
                               End If
                               t.Start()
                           End Sub
        t.Start()
        Try
            ' The timer keeps ticking while click blocks, because a modal dialog runs its message
            ' loop on this same thread.
            TestFiles.click(w, handler)
        Finally
            ' Disposed in Finally so that no timer survives to answer the dialogs of a later call.
            t.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' formatIndex picks the cboFileFormat entry; the tests use 0 to write a WAV and 1 for the bare
    ''' data.
    ''' </summary>
    Private Shared Function saveAs(ByVal w As WAVControl, ByVal f As String, ByVal formatIndex As Integer) As List(Of String)
        Return menu(w, "mnuSaveAs_Click", Sub(d)
                                       Dim s = DirectCast(d, frmSaveAudio)
                                       s.cboFileFormat.SelectedIndex = formatIndex
                                       s.txtFName.Text = f
                                       ' Enabled by hand because PerformClick does nothing on a
                                       ' button that cannot be selected.
                                       s.btnOk.Enabled = True
                                       ' Clicked after this tick, so a message box of the save is answered too.
                                       s.BeginInvoke(New MethodInvoker(AddressOf s.btnOk.PerformClick))
                                   End Sub)
    End Function

    ''' <summary>
    ''' Moves the level scrollbar to the highest value a user can reach, Maximum - LargeChange + 1
    ''' (for example 100 - 10 + 1 = 91), then answers OK; any other dialog is just answered OK. The
    ''' Boolean result is dropped when used as an Action.
    ''' </summary>
    Private Shared Function fullLevel(ByVal d As Form) As Boolean
        Dim l = TryCast(d, frmLevel)
        If l IsNot Nothing Then l.hsbLevel.Value = l.hsbLevel.Maximum - l.hsbLevel.LargeChange + 1
        d.DialogResult = DialogResult.OK
        Return True
    End Function

    <Fact>
    Public Sub AdxOpensUndecodedAndSavesItsData()
        Dim w As WAVControl = openWindow(TestFiles.write("a.adx", makeADX()))
        Dim fmt As String = menu(w, "mnuFormat_Click").Single()
        Assert.Contains("wFormatTag = 0x2080 (CRI ADX stream)", fmt)
        Assert.Contains("nChannels = 2", fmt)
        Assert.Contains("nSamplesPerSec = 44100", fmt)
        Assert.Contains("nBlockAlign = 36", fmt)
        Dim raw As String = TestFiles.write("a.raw", New Byte() {})
        ' Index 1 writes only the stream data, so the file must equal the bytes after the 32-byte
        ' header.
        saveAs(w, raw, 1)
        Assert.Equal(makeADX().Skip(&H20).ToArray(), File.ReadAllBytes(raw))
        Dim wav As String = TestFiles.write("adx.wav", New Byte() {})
        saveAs(w, wav, 0)
        Dim b() As Byte = File.ReadAllBytes(wav)
        ' Offset 20 of the saved WAV holds the format tag; the data follows from offset 46, two
        ' bytes later than in the 16-bit WAVs read at 44.
        Assert.Equal(&H2080S, BitConverter.ToInt16(b, 20))
        Assert.Equal(makeADX().Skip(&H20).ToArray(), b.Skip(46).ToArray())
    End Sub

    <Fact>
    Public Sub AudioStreamsAddReadsAdx()
        Dim f As String = TestFiles.write("b.adx", makeADX())
        TestFiles.window()
        Dim dlg As New frmAudioStreams()
        ' readFile is private, so it is called through reflection, as the Add button's path would
        ' call it.
        GetType(frmAudioStreams).GetMethod("readFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {f})
        Dim s As AudioStream = DirectCast(dlg.streamList.Item(0), AudioStream)
        Assert.Equal(36, s.getFormat().nBlockAlign)
        ' 36 is the whole data after the 0x20-byte header, with nothing filtered away.
        Assert.Equal(36L, s.getFilteredDataSize())
        dlg.btnCancel.PerformClick()
    End Sub

    <Fact>
    Public Sub AudioStreamsFromAviAndAc3Wav()
        TestFiles.window()
        Dim dlg As New frmAudioStreams()
        Dim read = Sub(name As String, bytes() As Byte) GetType(frmAudioStreams).GetMethod("readFile", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(dlg, New Object() {TestFiles.write(name, bytes)})
        read("f.avi", TestFiles.makeAVI({192, 192}, {0}, 100))
        Dim fmt() As Byte = {0, &H20, 2, 0, &H80, &HBB, 0, 0, &H80, &HBB, 0, 0, 1, 0, 0, 0}
        read("f.wav", TestFiles.chunk("RIFF", TestFiles.chunk("fmt ", fmt).Concat(TestFiles.chunk("data", New Byte() {&HB, &H77, 0, 0, &H1C, &H40, &HE1}.Concat(New Byte(1528) {}).ToArray())).ToArray(), "WAVE"))
        ' Sample 100 is the first byte of the second 01wb chunk (128 + 1).
        Dim avi As AudioStream = DirectCast(dlg.streamList.Item(0), AudioStream)
        Assert.Equal(New Byte() {0, 0, 0, 0, 0, 0, 0, 1}, avi.getData(0, 99, 100))
        ' Only checks that preparing the WAV's stream for reading does not throw.
        DirectCast(dlg.streamList.Item(1), AudioStream).initGettingAudio(0, TestFiles.window())
        dlg.btnCancel.PerformClick()
    End Sub

    <Fact>
    Public Sub M2VDefaultIntraMatrixIsStoredLikeALoadedOne()
        ' Columns first, as the zigzag walk stores a loaded matrix: row 1, column 3 of the default is 24.
        Dim hdr() As Byte = {0, 0, 1, &HB3, &H2D, 2, &H40, &H23, &HFF, &HFF, &HE0, 0, 0, 0, 1, &HB8}
        Dim m As New M2VFile(TestFiles.open(TestFiles.write("g.m2v", hdr.Concat(New Byte(150) {}).ToArray())), TestFiles.window())
        Assert.Equal(24S, m.intraQ(3)(1))
    End Sub

    <Fact>
    Public Sub EachBandShowsItsOwnChannel()
        Dim w As WAVControl = openWindow(TestFiles.write("c.wav", makeWAV(2000)))
        ' Drawn again after a filter is added: the chunks still hold the 16-bit source.
        For Each addFilter As Boolean In {False, True}
            If addFilter Then
                menu(w, "mnuLPCMRead_Click")
                w.Width += 10
            End If
            Dim img As Bitmap = DirectCast(w.pbMain.Image, Bitmap)
            ' The picture minus the scale is split into two equal channel bands. With 200 rows
            ' left, band is 100 and the rows checked are 25 (left band), 125 and 175 (right band):
            ' the ±1000 left channel never reaches a quarter band from its centre.
            Dim band As Integer = (img.Height - w.scaleheight) \ 2
            ' Rows a quarter band from a centre line are lit only by the loud channel.
            Dim lit = Function(y As Integer) Enumerable.Range(0, img.Width).Count(Function(x) img.GetPixel(x, y).ToArgb() = w.wavColor.ToArgb())
            Assert.Equal(0, lit(band \ 2 - band \ 4))
            Assert.True(lit(band + band \ 2 - band \ 4) > 0)
            Assert.True(lit(band + band \ 2 + band \ 4) > 0)
            ' The scroll range stays one step per frame whether or not a filter has been added.
            Assert.Equal(2000, w.hsbPosition.Maximum)
        Next
    End Sub

    <Fact>
    Public Sub NormalizedToFullLevelPeaksAt32767()
        Dim w As WAVControl = openWindow(TestFiles.write("d.wav", makeWAV(50000)))
        menu(w, "mnuLPCMRead_Click")
        menu(w, "mnuNormalize_Click", AddressOf fullLevel)
        menu(w, "mnuLPCM16Write_Click")
        Dim f As String = TestFiles.write("d_out.wav", New Byte() {})
        saveAs(w, f, 0)
        Dim b() As Byte = File.ReadAllBytes(f)
        ' The data size at offset 40 is 50000 frames × 2 channels × 2 bytes = 200000.
        Assert.Equal(200000, BitConverter.ToInt32(b, 40))
        ' Checks all 100000 samples, so a single sample at 32767 is enough and none may go above
        ' it.
        Assert.Equal(32767, Enumerable.Range(0, 100000).Max(Function(i) Math.Abs(CInt(BitConverter.ToInt16(b, 44 + i * 2)))))
    End Sub

    <Fact>
    Public Sub NormalizedSilenceStaysSilent()
        Dim w As WAVControl = openWindow(TestFiles.write("s.wav", makeWAV(Enumerable.Repeat(0, 2000))))
        menu(w, "mnuLPCMRead_Click")
        menu(w, "mnuNormalize_Click", AddressOf fullLevel)
        menu(w, "mnuLPCM16Write_Click")
        Dim f As String = TestFiles.write("s_out.wav", New Byte() {})
        ' Normalizing silence must raise no message box and leave the file byte for byte as it
        ' was.
        Assert.Empty(saveAs(w, f, 0))
        Assert.Equal(makeWAV(Enumerable.Repeat(0, 2000)), File.ReadAllBytes(f))
    End Sub

    <Fact>
    Public Sub DynamicRangeFiltersForgetAPeakThatLeftTheWindow()
        ' 1000 loud frames, then quiet ones; the window is 4410 frames, with 441 frames of delay.
        Dim input() As Byte = makeWAV(Enumerable.Range(0, 10000).SelectMany(Function(i) Enumerable.Repeat(If(i < 1000, 30000, If(i Mod 2 = 0, 1000, -1000)), 2)))
        Dim last As New List(Of Integer)
        For Each h As String In {"mnuDRFilter_Click", "mnuDRCFilter_Click"}
            Dim w As WAVControl = openWindow(TestFiles.write(h & ".wav", input))
            menu(w, "mnuLPCMRead_Click")
            menu(w, h, Sub(d)
                           Dim s = DirectCast(d, frmDRSetting)
                           s.hsbSTime.Value = s.hsbSTime.Minimum
                           s.hsbDelay.Value = 441
                           ' Set to the highest value a user could reach if the scrollbar's
                           ' Maximum were Integer.MaxValue \ 2; the other settings use the fastest
                           ' time and a 441-frame delay.
                           s.hsbThresholdVolume.Value = Integer.MaxValue \ 2 - s.hsbThresholdVolume.LargeChange + 1
                           d.DialogResult = DialogResult.OK
                       End Sub)
            menu(w, "mnuLPCM16Write_Click")
            Dim f As String = TestFiles.write(h & "_out.wav", New Byte() {})
            saveAs(w, f, 0)
            ' 4 bytes per frame, so this is the left sample of frame 8000, well after the
            ' frame-5410 point.
            last.Add(Math.Abs(CInt(BitConverter.ToInt16(File.ReadAllBytes(f), 44 + 8000 * 4))))
        Next
        ' The loud frames have left the window at frame 5410: the gain then follows the quiet
        ' frames' own peak, which lifts them (16868) or, in the control filter, lowers them (53).
        Assert.InRange(last(0), 16000, 17000)
        Assert.InRange(last(1), 0, 100)
    End Sub

    <Fact>
    Public Sub TrimTakesOnly32BitSamples()
        Dim w As WAVControl = openWindow(TestFiles.write("trim.wav", makeWAV(2000)))
        Dim trim As Action(Of Form) = Sub(d)
                                          DirectCast(d, frmTrimSetting).txtSTime.Text = "10"
                                          DirectCast(d, frmTrimSetting).btnOk.PerformClick()
                                      End Sub
        ' The 16-bit source is refused with a message because no reader filter has been added to
        ' produce 32-bit samples.
        Assert.Equal({"Unsupported format"}, menu(w, "mnuTrim_Click", trim))
        ' The refused trim adds nothing to the stream's filter list.
        Assert.Empty(DirectCast(TestFiles.field(w, "theStream"), AudioStream).getFilterList())
    End Sub

    <Fact>
    Public Sub FiltersChainAndAreListed()
        Dim w As WAVControl = openWindow(TestFiles.write("e.wav", makeWAV(50000)))
        ' A writer takes only the 32-bit samples of the reader filter.
        Assert.Equal({"Unhandled formats."}, menu(w, "mnuLPCM24Write_Click"))
        For Each h As String In {"mnuLPCMRead_Click", "mnuDRFilter_Click", "mnuDRCFilter_Click", "mnuDiffiential_Click", "mnuIntegral_Click", "mnuNormalize_Click", "mnuLPCM24Write_Click"}
            ' Each filter is added with no message box; fullLevel answers every settings dialog
            ' with OK, and the normalize level at its maximum.
            Assert.Empty(menu(w, h, AddressOf fullLevel))
        Next
        Dim names As New List(Of String)
        menu(w, "mnuFilterList_Click", Sub(d)
                                           names.AddRange(DirectCast(d, frmFilterList).lstFilter.Items.Cast(Of String)())
                                           d.DialogResult = DialogResult.OK
                                       End Sub)
        ' The list shows the filters in the order they were added.
        Assert.Equal({"LPCM Audio Reader Filter", "Dynamic Range Filter", "Dynamic Range Control Filter", "Diffiential Filter", "Integration Filter", "Normalization Filter", "LPCM 24bits Writer Filter"}, names)
        Dim f As String = TestFiles.write("e_out.wav", New Byte() {})
        saveAs(w, f, 0)
        ' 50000 frames × 2 channels × 3 bytes = 300000 bytes of 24-bit data after the 44-byte
        ' header.
        Assert.Equal(44 + 300000, File.ReadAllBytes(f).Length)
    End Sub
End Class
