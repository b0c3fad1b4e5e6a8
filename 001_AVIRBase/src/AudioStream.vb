''' <summary>
''' Holds one audio track as an ordered list of IStreamData chunks plus its WAVEFORMATEX, and serves
''' it three ways. getData decodes one channel of integer samples into 32-bit values.
''' getFilteredData returns a byte range passed through the IAudioFilter chain. getAudioToOffset
''' hands out, call by call, the frames or bytes lying before a growing time position. dataOfst
''' caches each chunk's start offset for the binary search in getData and is built from dataList in
''' the constructor. addFilter replaces format with each filter's output format, and
''' initGettingAudio must run before getAudioToOffset because it resets the cursors and sets up the
''' parsers and frame rates that method reads.
''' </summary>
Public Class AudioStream
    Implements IFile
    ''' <summary>
    ''' Current format of the stream; after addFilter it is the last filter's output format, not the
    ''' format of the stored chunks.
    ''' </summary>
    Private format As WAVEFORMATEX
    Private dataList As ArrayList
    ''' <summary>
    ''' Entry i is the byte offset where chunk i starts, e.g. chunk sizes 1000, 1500 and 800 give 0,
    ''' 1000 and 2500; getData binary-searches these values.
    ''' </summary>
    Private dataOfst() As Long 'accumulated size, lentgh = dataList.Count
    Private filterList As ArrayList
    Private name As String
    ''' <summary>
    ''' initGettingAudio clears isFramePacked for formats other than the frame-timed ones, so
    ''' getAudioToOffset then slices by bytes instead.
    ''' </summary>
    Public isVBR, isFramePacked As Boolean  'isFramePacked: Indicate a frame-based or byte-based format
    ''' <summary>
    ''' Byte position up to which the byte-based path of getAudioToOffset has already returned data.
    ''' </summary>
    Private audPointer As Long
    ''' <summary>
    ''' Time offset, in seconds, passed to the previous getAudioToOffset call; later calls at or
    ''' before it return nothing.
    ''' </summary>
    Private lastTime As Double
    Private stmNum As Integer
    ''' <summary>
    ''' All chunks joined into one StreamDataList, used for byte slicing and handed to the format
    ''' parsers in initGettingAudio.
    ''' </summary>
    Private datas As StreamDataList
    Private mp3f As MP3File
    Private mp2f As MP2File
    Private ac3f As AC3File
    Private dtsf As DTSFile
    ''' <summary>
    ''' Index of the next frame that getAudioToOffset will return, in dataList or in a parser's
    ''' frameList.
    ''' </summary>
    Private framePtr As Integer
    ''' <summary>
    ''' Frames per second estimated from chunk sizes, and a frame-count correction, both used only
    ''' for the AC-3 tag in getAudioToOffset.
    ''' </summary>
    Private ac3FrameRate, ac3fofst As Double
    ''' <summary>
    ''' Samples per DTS frame, set in initGettingAudio and used to turn seconds into a frame count.
    ''' </summary>
    Private dtsFrameSamples As Integer

    ''' <summary>
    ''' A new WAVEFORMATEX is built from the caller's bytes, while dataList is kept by reference, so
    ''' chunks added to that list later are not reflected in dataOfst.
    ''' </summary>
    Public Sub New(ByVal format As WAVEFORMATEX, ByVal dataList As ArrayList, ByVal isFrameBase As Boolean)
        Me.format = New WAVEFORMATEX(format.getBytes(), 0, format.getSize)
        Me.dataList = dataList
        filterList = New ArrayList
        isFramePacked = isFrameBase
        updateOfst()
    End Sub

    ''' <summary>
    ''' Fills dataOfst with running totals of the chunk sizes, storing each chunk's start before
    ''' adding its size.
    ''' </summary>
    Private Sub updateOfst()
        Dim i As Integer = 0
        Dim accSize As Long = 0
        Dim data As IStreamData
        ' With an empty dataList this gives a zero-length array, and the loop does nothing.
        ReDim dataOfst(dataList.Count - 1)
        While (i < dataOfst.Length)
            data = dataList.Item(i)
            dataOfst(i) = accSize
            accSize += data.getSize
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Only format tag 1 is decoded by getData; every other tag makes it return Nothing.
    ''' </summary>
    Public Function isDecodable() As Boolean
        Return format.wFormatTag = 1
    End Function

    ''' <summary>
    ''' Returns one channel's samples from sampleStart to sampleEnd inclusive, each widened to a
    ''' 32-bit little-endian integer taking 4 output bytes, so the data can be shown at a single
    ''' scale whatever the source bit depth.
    ''' </summary>
    Public Function getData(ByVal channelNum As Integer, ByVal sampleStart As Long, ByVal sampleEnd As Long) As Byte()
        Dim tmpSample As Long
        Dim srcData As Byte()
        Dim data As IStreamData
        Dim byteStart, byteEnd As Long
        Dim accSize As Long = 0
        Dim i, m As Integer
        Dim sampleNum As Long
        Dim high As Integer
        Dim outData() As Byte
        Dim sampleInt32 As Integer
        ' The chunks hold the data from before the filters, so they are read in the first filter's
        ' source format.
        Dim format As WAVEFORMATEX = If(filterList.Count = 0, Me.format, DirectCast(filterList.Item(0), IAudioFilter).getSourceFormat)

        If (isDecodable() = True) Then
            'Searching raw data
            ReDim outData(DataConverter.uInt2Int(sampleEnd - sampleStart + 1) * 4 - 1)
            ' Byte range of whole sample frames, e.g. nBlockAlign 4 and samples 100 to 199 give
            ' bytes 400 up to (not including) 800.
            byteStart = sampleStart * format.nBlockAlign
            byteEnd = byteStart + (sampleEnd - sampleStart + 1) * format.nBlockAlign

            'Searching for data container & offset
            accSize = 0
            'Binary search
            m = 0
            ' After the loop high is the last index whose start offset is not above byteStart, or -1
            ' when there is none.
            high = dataOfst.Length - 1
            While (m <= high)
                i = (m + high) \ 2
                If (dataOfst(i) <= byteStart) Then
                    m = i + 1
                Else
                    high = i - 1
                End If
            End While
            ' A high below zero is raised to 0, so the forward walk starts at the first chunk.
            ' Trace: starts 0, 1000, 2500 with byteStart 1200 end with high = 1.
            If (high < 0) Then high = 0
            m = high
            'Going forward
            accSize = dataOfst(m)
            ' Walks forward from the found chunk, decoding every chunk that overlaps the byte
            ' range and stopping at the first one that does not.
            While (m < dataList.Count)
                data = dataList.Item(m)
                ' The chunk overlaps when it ends after byteStart and begins before byteEnd.
                If (accSize + data.getSize > byteStart And accSize < byteEnd) Then
                    Dim sOfst As Long
                    Dim sSize As Long
                    ' For a chunk that starts inside the range, the first sample number comes from
                    ' the chunk's start offset divided by the block size.
                    If (accSize > byteStart) Then
                        sOfst = 0
                        sampleNum = Math.Floor(accSize / format.nBlockAlign)
                    Else
                        sOfst = byteStart - accSize
                        sampleNum = sampleStart
                    End If
                    ' The final chunk is cut so that no bytes at or past byteEnd are read.
                    If (accSize + data.getSize > byteEnd) Then
                        sSize = byteEnd - sOfst - accSize
                    Else
                        sSize = data.getSize - sOfst
                    End If
                    srcData = data.getRealData(sOfst, sSize)
                    i = 0
                    ' Steps one sample frame (nBlockAlign bytes) at a time and picks the channel
                    ' by its byte offset inside the frame.
                    While (i < srcData.Length And sampleNum <= sampleEnd)
                        ' Each depth is shifted up to fill 32 bits: 16-bit values are multiplied
                        ' by 65536, 24-bit by 256, and 8-bit unsigned values are first centred by
                        ' subtracting 128.
                        Select Case (format.wBitsPerSamples)
                            Case 16
                                tmpSample = DataConverter.readInt16(srcData, i + channelNum * 2) * 65536
                            Case 8
                                tmpSample = (srcData(i + channelNum) - 128) * 16777216
                            Case 32
                                tmpSample = DataConverter.readInt32(srcData, i + channelNum * 4)
                            Case 24
                                tmpSample = DataConverter.readInt24(srcData, i + channelNum * 3) * 256
                            ' 20-bit samples are read as 3-byte values, the same as 24-bit.
                            Case 20
                                tmpSample = DataConverter.readInt24(srcData, i + channelNum * 3) * 256
                        End Select
                        ' tmpSample is a Long, so the result is clamped to the Integer range
                        ' before it is stored.
                        If (tmpSample > Integer.MaxValue) Then
                            sampleInt32 = Integer.MaxValue
                        ElseIf (tmpSample < Integer.MinValue) Then
                            sampleInt32 = Integer.MinValue
                        Else
                            sampleInt32 = tmpSample
                        End If
                        ' The output position is relative to sampleStart, so the first requested
                        ' sample lands at byte 0.
                        DataConverter.writeInt32(outData, DataConverter.uInt2Int((sampleNum - sampleStart) * 4), sampleInt32)
                        sampleNum += 1
                        i = i + format.nBlockAlign
                    End While
                Else
                    Exit While
                End If
                accSize += data.getSize
                m += 1
            End While
        Else
            Return Nothing
        End If
        Return outData
    End Function

    Public Function getDataList() As ArrayList
        Return dataList
    End Function

    ''' <summary>
    ''' Length in sample frames: filtered byte size divided by the current format's block size.
    ''' </summary>
    Public Function getAudioSize() As Long
        Return (getFilteredDataSize() / format.nBlockAlign)
    End Function

    Private Function getDataSize() As Long
        Dim i As Integer
        Dim accSize As Long = 0
        For i = 0 To dataList.Count - 1
            accSize += DirectCast(dataList.Item(i), IStreamData).getSize
        Next
        Return accSize
    End Function

    ''' <summary>
    ''' With filters, the size reported by the last filter is used, because it describes the final
    ''' output.
    ''' </summary>
    Public Function getFilteredDataSize() As Long
        If (filterList.Count = 0) Then
            Return getDataSize()
        Else
            Return DirectCast(filterList.Item(filterList.Count - 1), IAudioFilter).getSize
        End If
    End Function

    ''' <summary>
    ''' Calls start on every filter in list order, before filtered data is read.
    ''' </summary>
    Public Sub initFilters()
        Dim filter As IAudioFilter
        For Each filter In filterList
            filter.start()
        Next
    End Sub

    ''' <summary>
    ''' Returns size bytes starting at offset, measured in the output format. Without filters the
    ''' chunks are copied directly; with filters the matching source range is read and passed
    ''' through each filter in turn.
    ''' </summary>
    Public Function getFilteredData(ByVal offset As Long, ByVal size As Integer) As Byte()
        Dim dataSize As Long
        Dim i As Integer = 0
        Dim aud As Byte()
        Dim accSize As Long
        Dim data As IStreamData
        Dim byteStart, byteEnd As Long
        Dim outDataList, tmpData As Byte()
        Dim audChunk As IStreamData
        Dim audByteStart, audByteEnd As Long
        Dim ratio As Double
        Dim audData() As Byte
        Dim audSize As Long

        ' Without filters, offset and size are direct byte positions in the chunk data.
        If (filterList.Count = 0) Then
            outDataList = New Byte(size - 1) {}
            byteEnd = offset + size
            'Searching for data container & offset
            accSize = 0
            i = 0
            While (i < dataList.Count)
                data = dataList.Item(i)
                If (accSize + data.getSize > offset And accSize < byteEnd) Then
                    If (accSize > offset) Then
                        byteStart = 0
                    Else
                        byteStart = offset - accSize
                    End If
                    If (accSize + data.getSize > byteEnd) Then
                        dataSize = byteEnd - byteStart - accSize
                    Else
                        dataSize = data.getSize - byteStart
                    End If
                    tmpData = data.getRealData(byteStart, dataSize)
                    ' Copies to the chunk's absolute position minus offset, e.g. offset 900 and a
                    ' chunk starting at 1000 write at index 100.
                    DataConverter.copyBytes(tmpData, 0, outDataList, accSize + byteStart - offset, tmpData.Length)
                End If
                accSize += data.getSize
                i += 1
            End While
            Return outDataList
        Else
            ' Source bytes per output byte, e.g. a first source format of 176400 B/s and a last
            ' output format of 88200 B/s give 2.
            ratio = (1 / DirectCast(filterList.Item(filterList.Count - 1), IAudioFilter).getOutputFormat.nAvgBytesPerSec * DirectCast(filterList.Item(0), IAudioFilter).getSourceFormat.nAvgBytesPerSec)
            audData = New Byte(CInt(size * ratio) - 1) {}
            ' End of the source range, e.g. ratio 2, offset 5000 and size 1000 read source bytes
            ' from 10000 up to 12000.
            audSize = Math.Round((offset + size) * ratio)
            'Searching for data container & offset
            accSize = 0
            i = 0
            While (i < dataList.Count)
                audChunk = dataList.Item(i)
                If (accSize + audChunk.getSize > CLng(offset * ratio) And accSize < audSize) Then
                    If (accSize > CLng(offset * ratio)) Then
                        audByteStart = 0
                    Else
                        audByteStart = CLng(offset * ratio) - accSize
                    End If
                    If (accSize + audChunk.getSize > audSize) Then
                        audByteEnd = audSize - audByteStart - accSize
                    Else
                        audByteEnd = audChunk.getSize - audByteStart
                    End If
                    aud = audChunk.getRealData(audByteStart, audByteEnd)
                    ' The source position is scaled by ratio and rounded to get the byte index in
                    ' audData.
                    DataConverter.copyBytes(aud, 0, audData, Math.Round(accSize + audByteStart - (offset * ratio)), aud.Length)
                End If
                accSize += audChunk.getSize
                i += 1
            End While
            'do vertical filter
            aud = audData
            i = 0
            ' Filters run in the order they were added, each taking the previous one's output.
            While (i < filterList.Count)
                aud = DirectCast(filterList.Item(i), IAudioFilter).filterData(aud)
                i += 1
            End While
            Return aud
        End If
    End Function

    Public Function getFormat() As WAVEFORMATEX
        Return format
    End Function

    Public Function getFilterList() As ArrayList
        Return filterList
    End Function

    ''' <summary>
    ''' The filter must accept the current format as its source, since format is replaced with its
    ''' output format here.
    ''' </summary>
    Public Sub addFilter(ByVal filter As IAudioFilter)
        format = filter.getOutputFormat()
        filterList.Add(filter)
    End Sub

    ''' <summary>
    ''' Prepares getAudioToOffset: it resets the frame, byte and time cursors, parses byte-based
    ''' MP3, MP2, AC-3 or DTS data into frames, and computes the frame rates used for frame-packed
    ''' AC-3 and DTS.
    ''' </summary>
    Public Sub initGettingAudio(ByVal stmNum As Integer, ByVal percent As IProgressionViewer)
        Dim i As Integer
        Dim buffer As Byte()
        audPointer = 0
        Me.stmNum = stmNum
        lastTime = 0
        framePtr = 0
        ' Byte-based data is joined into one list and parsed into frames by the parser that
        ' matches the format tag.
        If (isFramePacked = False) Then
            datas = New StreamDataList
            For i = 0 To dataList.Count - 1
                datas.add(DirectCast(dataList.Item(i), IStreamData))
            Next
            If (format.wFormatTag = &H55) Then
                mp3f = New MP3File(datas, percent)
                ' The parsers set wFormatTag to 0 on failure or cancel; dropping the parser sends
                ' getAudioToOffset to the byte-slicing path.
                If (mp3f.format.wFormatTag = 0) Then mp3f = Nothing
            ElseIf (format.wFormatTag = &H50) Then
                mp2f = New MP2File(datas, percent)
                If (mp2f.format.wFormatTag = 0) Then mp2f = Nothing
            ElseIf (format.wFormatTag = &H2000) Then
                'AC-3
                ac3f = New AC3File(datas, percent)
                If (ac3f.format.wFormatTag = 0) Then ac3f = Nothing
            ElseIf (format.wFormatTag = &H2001) Then
                dtsf = New DTSFile(datas, percent)
                If (dtsf.format.wFormatTag = 0) Then dtsf = Nothing
            End If
        End If

        ' Estimates AC-3 frames per second as bytes per second divided by a frame size. When the
        ' first two chunks differ, the second chunk's size is used.
        If (format.wFormatTag = &H2000) Then
            If (dataList.Count < 2) Then
                'The worst case
                'Assume: all audio frame are similar in sizes
                ac3FrameRate = format.nAvgBytesPerSec / DirectCast(dataList.Item(0), IStreamData).getSize
                ac3fofst = 0
            Else
                If (DirectCast(dataList.Item(0), IStreamData).getSize = DirectCast(dataList.Item(1), IStreamData).getSize) Then
                    ac3FrameRate = format.nAvgBytesPerSec / DirectCast(dataList.Item(0), IStreamData).getSize
                    ac3fofst = 0
                Else
                    ac3FrameRate = format.nAvgBytesPerSec / DirectCast(dataList.Item(1), IStreamData).getSize
                    ' The correction is kept only when the first chunk is larger than the second;
                    ' it is then negative, so getAudioToOffset adds that many frames.
                    ac3fofst = format.nAvgBytesPerSec / (DirectCast(dataList.Item(1), IStreamData).getSize - DirectCast(dataList.Item(0), IStreamData).getSize)
                    If (ac3fofst > 0) Then ac3fofst = 0
                End If
            End If
        ElseIf (format.wFormatTag = &H2001 Or format.wFormatTag = &H190) Then
            'DTS
            Dim firstChunk As IStreamData = dataList.Item(0)
            Dim syncFrame As DTSsyncframe
            ' When the first chunk is not a DTSsyncframe, the cast throws and the catch scans that
            ' chunk byte by byte for the sync pattern and parses the header found there.
            Try
                syncFrame = DirectCast(dataList.Item(0), DTSsyncframe)
            Catch ex As Exception
                i = 0
                While (i < firstChunk.getSize())
                    buffer = firstChunk.getRealData(i, 16)
                    If (DTSsyncframe.isDTSFrame(buffer, 0)) Then
                        Exit While
                    End If
                    i = i + 1
                End While
                syncFrame = New DTSsyncframe(firstChunk.getRealData(i, 16), firstChunk, i)
            End Try
            ' Sample count per frame from the header field, e.g. nblks 15 gives 16 × 32 = 512
            ' samples.
            dtsFrameSamples = (syncFrame.nblks + 1) * 32
        ElseIf (format.wFormatTag <> &H50 And format.wFormatTag <> &H55) Then
            'Frame based indicate that the data is totally organized by its format,
            isFramePacked = False
            datas = New StreamDataList
            For i = 0 To dataList.Count - 1
                datas.add(DirectCast(dataList.Item(i), IStreamData))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Returns the data between the previous call's offset and this one, with offset in seconds:
    ''' whole frames for frame-based formats, or one byte slice otherwise.
    ''' </summary>
    Public Function getAudioToOffset(ByVal offset As Double) As IStreamData()
        Dim outData As IStreamData()
        ReDim outData(-1)
        ' An offset that does not move forward returns an empty array and leaves all cursors
        ' unchanged.
        If (offset > lastTime) Then
            If (isFramePacked = True) Then
                'Frame-based
                Dim endSample As Integer
                Dim stmOutput As IStreamData()

                If (format.wFormatTag = &H55) Then
                    ' Frames per second is sample rate / 1152, e.g. 48000 Hz and offset 0.5 give
                    ' ceiling(20.83) = 21 frames, capped at the chunk count.
                    endSample = Math.Min(Math.Ceiling((format.nSamplesPerSec / 144 / 8) * offset), dataList.Count)
                ElseIf (format.wFormatTag = &H50) Then
                    endSample = Math.Min(Math.Ceiling((format.nSamplesPerSec / 144 / 8) * offset), dataList.Count)
                ElseIf (format.wFormatTag = &H2001 Or format.wFormatTag = &H190) Then
                    endSample = Math.Min(Math.Ceiling((format.nSamplesPerSec / dtsFrameSamples) * offset), dataList.Count)
                ElseIf (format.wFormatTag = &H2000) Then
                    ' Frame count from the AC-3 rate, minus the negative correction from
                    ' initGettingAudio, capped at the chunk count.
                    endSample = Math.Min(CInt(Math.Ceiling(ac3FrameRate * offset) - ac3fofst), dataList.Count)
                End If

                ' Sized for the frames not yet returned; framePtr then advances to endSample.
                ReDim stmOutput(endSample - framePtr - 1)

                Dim i As Integer = 0
                While (framePtr < endSample)
                    stmOutput(i) = dataList.Item(framePtr)
                    framePtr += 1
                    i += 1
                End While
                outData = stmOutput
            Else
                ' For byte-based data that parsed into frames, frames come from the parser's
                ' frameList instead of dataList.
                If (format.wFormatTag = &H55 And (Not (mp3f Is Nothing))) Then
                    Dim endSample As Integer = Math.Min(Math.Ceiling((format.nSamplesPerSec / 144 / 8) * offset), mp3f.frameList.Count)
                    ReDim outData(endSample - framePtr - 1)
                    Dim i As Integer = 0
                    While (framePtr < endSample)
                        outData(i) = DirectCast(mp3f.frameList.Item(framePtr), IStreamData)
                        framePtr += 1
                        i += 1
                    End While
                ElseIf (format.wFormatTag = &H50 And (Not (mp2f Is Nothing))) Then
                    Dim endSample As Integer = Math.Min(Math.Ceiling((format.nSamplesPerSec / 144 / 8) * offset), mp2f.frameList.Count)
                    ReDim outData(endSample - framePtr - 1)
                    Dim i As Integer = 0
                    While (framePtr < endSample)
                        outData(i) = DirectCast(mp2f.frameList.Item(framePtr), MP2frame).data
                        framePtr += 1
                        i += 1
                    End While
                ElseIf (format.wFormatTag = &H2000 And (Not (ac3f Is Nothing))) Then
                    ' AC-3 frames per second here is bytes per second divided by the size of the
                    ' first parsed frame.
                    Dim endSample As Integer = Math.Min(Math.Ceiling((format.nAvgBytesPerSec / DirectCast(ac3f.frameList.Item(0), AC3syncframe).data.getSize) * offset), ac3f.frameList.Count)
                    ReDim outData(endSample - framePtr - 1)
                    Dim i As Integer = 0
                    While (framePtr < endSample)
                        outData(i) = DirectCast(ac3f.frameList.Item(framePtr), AC3syncframe).data
                        framePtr += 1
                        i += 1
                    End While
                Else
                    ' Target byte position rounded down to a whole block, e.g. 176400 B/s, block 4
                    ' and offset 1.5 give 264600.
                    Dim endSample As Long = (format.nAvgBytesPerSec * offset) \ format.nBlockAlign
                    endSample = (endSample * format.nBlockAlign)
                    ReDim outData(0)
                    Dim sd As IStreamData = datas.getPartialData(audPointer, (endSample - audPointer))
                    ' An empty slice yields an empty array instead of a one-element array.
                    If (sd.getSize = 0) Then
                        ReDim outData(-1)
                    Else
                        outData(0) = sd
                    End If
                    audPointer = endSample
                End If
            End If
            lastTime = offset
            Return outData
        Else
            ReDim outData(-1)
            Return outData
        End If
    End Function

    Public Sub setName(ByVal nam As String)
        name = nam
    End Sub

    Public Function getName() As String Implements IFile.getName
        Return name
    End Function

    Public Function getFileType() As FileType Implements IFile.getFileType
        Return FileType.Audio
    End Function

End Class
