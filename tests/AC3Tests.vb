''' <summary>
''' Checks the AC-3 and DTS parsers on short synthetic files: each test builds its frames in memory,
''' writes them with TestFiles and reads back the frame list and wave format of the single audio
''' stream.
''' </summary>
Public Class AC3Tests
    ' Six 1536-byte frames (48 kHz, frmsizecod 28, acmod 7 with LFE) after a few garbage bytes.
    Private Shared Function makeAC3() As Byte()
        Dim ms As New MemoryStream()
        ' Three leading bytes that are no sync word, so the parser must search for the first
        ' frame.
        ms.Write(New Byte() {1, 2, 3}, 0, 3)
        For i As Integer = 0 To 5
            Dim frame(1535) As Byte
            ' Bytes 4 and 6 give fscod 0, frmsizecod 28, acmod 7 and the LFE bit &H01.
            Array.Copy(New Byte() {&HB, &H77, 0, 0, &H1C, &H40, &HE1}, frame, 7)
            ms.Write(frame, 0, frame.Length)
        Next
        Return ms.ToArray()
    End Function

    <Fact>
    Public Sub ReadsEveryFrameAfterGarbage()
        Dim f As String = TestFiles.write("a.ac3", makeAC3())
        Dim s As AudioStream = New AC3File(TestFiles.open(f), TestFiles.window()).getAudioStream(0)
        Assert.Equal(6, s.getDataList().Count)
        Assert.Equal(1536L, CType(s.getDataList()(0), IStreamData).getSize())
        Assert.Equal(&H2000, CInt(s.getFormat().wFormatTag))
        Assert.Equal(48000, CInt(s.getFormat().nSamplesPerSec))
        Assert.Equal(6, CInt(s.getFormat().nChannels))
        ' frmsizecod 28 gives 384 kbit/s, so 48000 bytes a second.
        Assert.Equal(48000, CInt(s.getFormat().nAvgBytesPerSec))
    End Sub

    <Fact>
    Public Sub DtsHandlerReturnsItsFrames()
        ' Three 1024-byte DTS core frames: 16 blocks, amode 9 (five channels), 48 kHz.
        Dim frame(1023) As Byte
        Array.Copy(New Byte() {&H7F, &HFE, &H80, 1, &HFC, &H3C, &H3F, &HF2, &H74}, frame, 9)
        ' Three identical frames back to back.
        Dim f As String = TestFiles.write("a.dts", frame.Concat(frame).Concat(frame).ToArray())
        Dim s As AudioStream = DirectCast(New DTSFile().handleData(f, TestFiles.open(f), TestFiles.window()), AudioStream)
        Assert.Equal(3, s.getDataList().Count)
        Assert.Equal(1024L, CType(s.getDataList()(2), IStreamData).getSize())
        Assert.Equal(&H2001, CInt(s.getFormat().wFormatTag))
        Assert.Equal(5, CInt(s.getFormat().nChannels))
    End Sub
End Class
