' Models an AVI file as a list of RIFF segments held in chunkList: the first segment has form type
' "AVI " and later ones "AVIX". A file is either parsed from disk or a reader through readFile, or
' built by the multiplexing constructor from a video stream and audio streams. The stream
' accessors find a stream's number by its position among hdrl's strl lists and then gather that
' stream's chunks from every segment's movi. Edits to movi lists or headers set changed, clear the
' vsBuffer0 cache and usually call reMux, which replaces chunkList with a freshly multiplexed
' copy. Index offsets come from chunk sizes, so reconstructIndexes must run after any step that
' changes the layout, such as rebuildJunkChunk. Long operations report to an IProgressionViewer
' and stop early when it reports a cancel.
Imports System.IO

Public Class AVIFile
    Inherits RIFFFile
    Implements IVideoFile, IAudioFile
    ''' <summary>
    ''' Set by edits that change content or layout. saveAs rebuilds the indexes first while it is
    ''' True, and reconstructIndexes clears it.
    ''' </summary>
    Private changed As Boolean
    ''' <summary>
    ''' The reader the file was parsed from. saveAs passes it to each segment's saveChunk, so it
    ''' stays open until close.
    ''' </summary>
    Private reader As BinaryReader
    ''' <summary>
    ''' Set only by the path constructor. saveAs refuses to write to this name; after the reader
    ''' constructor it stays Nothing.
    ''' </summary>
    Private fName As String
    ''' <summary>
    ''' Random handle given to RIFF00dc.resetFrameNum and setFrameNum and to each parsed RIFFAVI, so
    ''' frame numbering is tied to this file.
    ''' </summary>
    Private frameHandle As Integer
    ''' <summary>
    ''' Progress is reported only at frame numbers that are multiples of 512, which keeps the calls
    ''' to the viewer few.
    ''' </summary>
    Private Shared ReadOnly frameViewInterval As Integer = 512
    ''' <summary>
    ''' Cache for getVideoStream(0). Every method that rewrites movi sets it to Nothing so that the
    ''' next call gathers the frames again.
    ''' </summary>
    Private vsBuffer0 As VideoStream
    ''' <summary>
    ''' Indexed by stream number, which is the strl position. Each slot holds that stream's
    ''' dwSampleSize; 0 means one frame per chunk. Its length also sets how many ixNN chunks each
    ''' segment gets in reconstructIndexes.
    ''' </summary>
    Private audsBlkAlign() As Integer
    ''' <summary>
    ''' Multiplexes into a new tree. The first segment gets hdrl (avih, one vids strl, one auds strl
    ''' per audio stream, odml). Then, before each video frame, the audio up to that frame's end
    ''' time goes into movi. A new AVIX segment starts once a segment's movi data passes 2^30 bytes.
    ''' audioDelay is in milliseconds. A cancel returns before the last segment is added and before
    ''' any index is built.
    ''' </summary>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal video As VideoStream, ByVal audioList() As AudioStream, ByVal audioDelay As Integer)
        frameHandle = CInt(Rnd() * Integer.MaxValue)
        Dim aviNode As New RIFFAVI
        Dim avihNode As New RIFFavih
        Dim hdrlNode As New RIFFLIST("hdrl")
        Dim strlNode As RIFFLIST
        Dim strhChunk As New RIFFstrh
        Dim dataChunk() As RIFF00wb
        Dim videoChunk As RIFF00dc
        Dim i, j, c, k As Integer
        Dim moviNode As RIFFLIST
        Dim tail As Long
        Dim odmlNode As RIFFLIST

        'build hdrl>avih,junk

        DataConverter.string2Byte("AVI ", aviNode.subType, 0)
        ' The header declares an index and trusted chunk types. The idx1 is produced later by
        ' reconstructIndexes.
        avihNode.dwFlags = AVIFlags.HASINDEX Or AVIFlags.TrustCkType

        avihNode.dwHeight = video.bmpInfoHdr.biHeight
        avihNode.dwInitialFrames = 0
        ' Microseconds per frame are scale/rate*1e6. For example, scale 1001 and rate 30000 give
        ' 33366.67, which CInt rounds to 33367.
        avihNode.dwMicroSecPerFrame = CInt(video.stmHeader.dwScale / video.stmHeader.dwRate * 1000000)
        avihNode.dwSuggestedBufferSize = video.stmHeader.dwSuggestedBufferSize
        avihNode.dwPaddingGranularity = 0
        ' One stream for the video plus one for each audio entry. An empty audioList gives 1.
        avihNode.dwStream = audioList.Length + 1
        ' An upper bound of audioList.Length gives Length+1 slots. Slot 0 belongs to the video
        ' stream and stays 0, and slot j+1 receives audio j's sample size further down.
        ReDim audsBlkAlign(audioList.Length) 'remember the sample sizes of audio streams
        ' This is the full frame count. If a split happens, it is lowered to the first segment's
        ' frames at the split, and recountFrames recomputes it at the end.
        avihNode.dwTotalFrames = video.VideoFrames.Count
        avihNode.dwWidth = video.bmpInfoHdr.biWidth
        ReDim avihNode.other(15) '16 bytes aligned
        hdrlNode.dataList.Add(avihNode)
        'strl>strh,strf,

        strlNode = New RIFFLIST("strl")
        ' The video strl is added first, so the video is stream 0, and RIFF00dc chunks are created
        ' with stream 0 below.
        strlNode.dataList.Add(New RIFFstrh(video.stmHeader))
        strlNode.dataList.Add(New RIFFstrfvids(video.bmpInfoHdr))
        ' A strn chunk is written only when the name is neither Nothing nor empty. The same check
        ' is used for audio names.
        If Not video.name Is Nothing Then If video.name <> "" Then _
            strlNode.dataList.Add(New RIFFstrn(video.name))
        hdrlNode.dataList.Add(strlNode)

        'strl>strh,strf,
        For j = 0 To audioList.Length - 1
            strlNode = New RIFFLIST("strl")
            strhChunk = New RIFFstrh
            DataConverter.string2Byte("auds", strhChunk.strType, 0)
            DataConverter.writeInt32(strhChunk.fccType, 0, 0)
            strhChunk.dwFlags = 0
            strhChunk.wPriority = 0
            strhChunk.wLanguage = 0
            ' Each audio header declares one initial frame, while avih declares none.
            strhChunk.dwInitialFrames = 1

            ' VBR streams get dwSampleSize 0. Format tag 85 uses scale 1152, the sample rate and
            ' one length unit per data item. Other tags use scale 1 and rate = nAvgBytesPerSec \
            ' nBlockAlign (for example 176400 \ 4 = 44100), with the audio size as length.
            If audioList(j).isVBR Then
                If audioList(j).getFormat.wFormatTag = 85 Then
                    strhChunk.dwScale = 1152
                    strhChunk.dwRate = audioList(j).getFormat.nSamplesPerSec
                    strhChunk.dwLength = audioList(j).getDataList.Count
                Else
                    strhChunk.dwScale = 1
                    strhChunk.dwRate = (audioList(j).getFormat.nAvgBytesPerSec \ audioList(j).getFormat.nBlockAlign)
                    strhChunk.dwLength = CInt(audioList(j).getAudioSize)
                End If
                strhChunk.dwSampleSize = 0
            Else
                ' Both CBR branches set the same fields. Scale and sample size are the block align
                ' and rate is bytes per second, so rate/scale gives blocks per second; for
                ' example, 176400/4 gives 44100.
                If audioList(j).getFormat.wFormatTag = 85 Then
                    strhChunk.dwScale = audioList(j).getFormat.nBlockAlign
                    strhChunk.dwRate = audioList(j).getFormat.nAvgBytesPerSec
                    strhChunk.dwSampleSize = audioList(j).getFormat.nBlockAlign
                    strhChunk.dwLength = CInt(audioList(j).getAudioSize)
                Else
                    strhChunk.dwScale = audioList(j).getFormat.nBlockAlign
                    strhChunk.dwRate = audioList(j).getFormat.nAvgBytesPerSec
                    strhChunk.dwSampleSize = audioList(j).getFormat.nBlockAlign
                    strhChunk.dwLength = CInt(audioList(j).getAudioSize)
                End If
            End If
            strhChunk.dwStart = 0
            ' Format tag 2 gets a fixed buffer size and quality. Every other tag gets half a
            ' second of data as its buffer, for example 192000 \ 2 = 96000 bytes, and quality 0.
            If audioList(j).getFormat.wFormatTag = 2 Then
                strhChunk.dwSuggestedBufferSize = 22528
                strhChunk.dwQuality = 10000
            Else
                strhChunk.dwSuggestedBufferSize = audioList(j).getFormat.nAvgBytesPerSec \ 2
                strhChunk.dwQuality = 0
            End If
            strhChunk.rcFrame.Bottom = 0
            strhChunk.rcFrame.Left = 0
            strhChunk.rcFrame.Right = 0
            strhChunk.rcFrame.Top = 0
            ' Recording dwSampleSize here lets reconstructIndexes turn an ix chunk's byte total
            ' into a frame count for this stream.
            audsBlkAlign(j + 1) = strhChunk.dwSampleSize

            strlNode.dataList.Add(strhChunk)
            strlNode.dataList.Add(New RIFFstrfauds(audioList(j).getFormat))
            If Not audioList(j).getName Is Nothing Then If audioList(j).getName <> "" Then _
                strlNode.dataList.Add(New RIFFstrn(audioList(j).getName))
            hdrlNode.dataList.Add(strlNode)
        Next j
        ' The dmlh in odml carries the frame count across all segments, unlike avih, which is cut
        ' to the first segment after a split.
        odmlNode = New RIFFLIST("odml")
        odmlNode.dataList.Add(New RIFFdmlh)
        CType(odmlNode.dataList(0), RIFFdmlh).dwFrames = video.VideoFrames.Count
        hdrlNode.dataList.Add(odmlNode)
        aviNode.dataList.Add(hdrlNode)

        'build movi


        moviNode = New RIFFLIST("movi")
        aviNode.dataList.Add(moviNode)
        ' Each audio stream is bound to its stream number and first asked for the time
        ' -audioDelay/1000 seconds; for example, a delay of 500 gives -0.5.
        For j = 0 To audioList.Length - 1
            audioList(j).initGettingAudio(j + 1, percent)
            audioList(j).getAudioToOffset(-audioDelay / 1000)
        Next

        ''''''////////////////  Main Stream

        percent.resetPercentage("Multiplexing...", Color.Lavender)
        ' The progress range is the number of video frames, updated every 64 frames inside the
        ' loop.
        percent.changePercentage(CType(0, Long), CType(video.VideoFrames.Count, Long))
        ' c is ceil(frames per second / 30). Rate 60000 with scale 1001 gives ceil(1.998) = 2, and
        ' 30000/1001 gives 1. Format tag 1 audio is therefore written only every c-th frame.
        c = CInt(System.Math.Ceiling(video.stmHeader.dwRate / video.stmHeader.dwScale / 30))
        j = 0
        ' Audio for frame j is written before the frame itself. It is requested up to
        ' (j+1)*scale/rate minus the delay in seconds; for example, j = 0 at 30000/1001 with no
        ' delay asks up to 0.0334 s.
        While j < video.VideoFrames.Count And Not percent.isCancelled
            For i = 0 To audioList.Length - 1
                ' Tags other than 1 are written every frame. Tag 1 is written only on frames where
                ' j Mod c = 0, so its chunks cover about c frame durations.
                If audioList(i).getFormat.wFormatTag <> 1 Then
                    dataChunk = stmdata200wb(i + 1, audioList(i).getAudioToOffset(video.stmHeader.dwScale / video.stmHeader.dwRate * (j + 1) - audioDelay / 1000))
                    For k = 0 To dataChunk.Length - 1
                        moviNode.dataList.Add(dataChunk(k))
                        ' tail sums the bytes added to the current segment's movi. It is compared
                        ' with 2^30 to decide when to split.
                        tail += dataChunk(k).getSize()
                    Next
                Else
                    If j Mod c = 0 Then
                        dataChunk = stmdata200wb(i + 1, audioList(i).getAudioToOffset(video.stmHeader.dwScale / video.stmHeader.dwRate * (j + 1) - audioDelay / 1000))
                        For k = 0 To dataChunk.Length - 1
                            moviNode.dataList.Add(dataChunk(k))
                            tail += dataChunk(k).getSize()
                        Next
                    End If
                End If
            Next

            With CType(video.VideoFrames(j), IVideoFrame)
                ' An empty source frame becomes a DropFrame. removeDrop later recognizes such
                ' chunks by their 8-byte size.
                If .getFrameDataSize = 0 Then
                    videoChunk = New DropFrame
                Else
                    ' Real frames go to stream 0 with the source frame's key flag.
                    videoChunk = New RIFF00dc(0, .isKeyFrame, .getFrameData)
                End If
            End With
            moviNode.dataList.Add(videoChunk)
            tail += videoChunk.getSize

            ' The frame that crosses 2^30 stays in the current segment, and the next frame starts
            ' the new AVIX one. Only the first split, when chunkList is still empty, sets avih's
            ' total to j+1, the frames in the first segment.
            If tail > 1073741824 Then
                If chunkList.Count = 0 Then
                    CType(aviNode.findChunk("avih"), RIFFavih).dwTotalFrames = j + 1
                End If
                chunkList.Add(aviNode)
                ' Later segments hold only a movi list; all stream headers stay in the first
                ' segment.
                aviNode = New RIFFAVI
                DataConverter.string2Byte("AVIX", aviNode.subType, 0)
                moviNode = New RIFFLIST("movi")
                aviNode.dataList.Add(moviNode)
                tail = 0
            End If

            If j Mod 64 = 0 Then percent.changePercentage(CType(j, Long))
            j += 1
        End While

        ' A cancel leaves chunkList holding only the segments that were split off, and no indexes
        ' are built.
        If percent.isCancelled Then Return        'Cancel by Esc
        ''''''////////////////

        chunkList.Add(aviNode)
        ' Order matters: the JUNK padding changes chunk offsets, so it must come before
        ' reconstructIndexes, which computes offsets from sizes. Frame numbers and counts are set
        ' before the indexes are written.
        rebuildJunkChunk()
        rebuildFrameNumber(percent)
        recountFrames()
        reconstructIndexes(percent)
    End Sub
    ''' <summary>
    ''' Wraps each stream data item in a RIFF00wb for stream stmnum, keeping their order. An empty
    ''' source gives an empty array.
    ''' </summary>
    Private Function stmdata200wb(ByVal stmnum As Integer, ByVal source() As IStreamData) As RIFF00wb()
        Dim rev(source.Length - 1) As RIFF00wb
        Dim i As Integer
        For i = 0 To rev.Length - 1
            rev(i) = New RIFF00wb(stmnum, source(i))
        Next i
        Return rev
    End Function
    Private Sub addToList(ByVal audio() As RIFF00wb, ByVal movi As RIFFLIST)
        Dim i As Integer
        For i = 0 To audio.Length - 1
            movi.dataList.Add(audio(i))
        Next i
    End Sub

    ''' <summary>
    ''' The file stays open through reader until close. An IOException while opening is rethrown as
    ''' a plain Exception.
    ''' </summary>
    Public Sub New(ByVal fileName As String, ByVal percent As IProgressionViewer)
        Try
            fName = fileName
            readFile(New BinaryReader(New StreamReader(fileName).BaseStream), percent)
        Catch ex As IOException
            Throw New Exception("Error in opening the file")
        End Try
    End Sub

    ''' <summary>
    ''' fName stays Nothing here, so saveAs accepts any target name.
    ''' </summary>
    Public Sub New(ByVal reader As BinaryReader, ByVal percent As IProgressionViewer)
        readFile(reader, percent)
    End Sub

    ''' <summary>
    ''' Reads the 12-byte RIFF header and checks it. It then parses the first "AVI " segment and any
    ''' directly following "AVIX" segments, applies each segment's idx1 to its movi, and fills
    ''' audsBlkAlign from the first segment's strl lists in order.
    ''' </summary>
    Private Sub readFile(ByVal reader As BinaryReader, ByVal percent As IProgressionViewer)
        Dim buf(11) As Byte
        Dim hdrl As RIFFLIST

        frameHandle = CInt(Rnd() * Integer.MaxValue)
        ' Numbering for this handle is reset before any segment is parsed, so frames created by
        ' the parse are numbered afresh.
        RIFF00dc.resetFrameNum(frameHandle)
        changed = False
        vsBuffer0 = Nothing
        Me.reader = reader
        percent.resetPercentage("Loading (Esc to cancel)... ", Color.Violet)
        Try
            percent.changePercentage(reader.BaseStream.Position, reader.BaseStream.Length)
            ' buf receives "RIFF", the 32-bit size and the form type.
            reader.Read(buf, 0, 12)
            If Not isThisSupported(buf, 0) Then
                ' The format error is a plain Exception, so the IOException handler below does not
                ' catch it; the reader is closed here instead.
                reader.Close()
                Throw New Exception("Error in file format")
            End If

            'leave signature at beginning, build file list
            reader.BaseStream.Seek(8, SeekOrigin.Begin)
            chunkList.Add(New RIFFAVI(percent, reader, DataConverter.readInt32(buf, 4), frameHandle))
            ' After a cancel only the first segment is kept, and audsBlkAlign is left unset.
            If percent.isCancelled Then Exit Sub            'Cancel by Esc
            ' The loop ends at end of stream, when fewer than 12 bytes remain, or at the first
            ' chunk that is not a RIFF AVIX.
            While reader.Read(buf, 0, 12) = 12
                If DataConverter.byte2String(buf, 0, 4) = "RIFF" And DataConverter.byte2String(buf, 8, 4) = "AVIX" Then
                    ' Reading 12 bytes passed the form type, so stepping back 4 leaves the reader
                    ' at byte 8 of this segment's header, as for the first segment.
                    reader.BaseStream.Seek(-4, SeekOrigin.Current)
                    chunkList.Add(New RIFFAVI(percent, reader, DataConverter.readInt32(buf, 4), frameHandle))
                Else
                    Exit While
                End If
            End While
            Dim j As Integer
            ' Only segments with both a movi list and an idx1 chunk get readIdx1.
            For j = 0 To chunkList.Count - 1
                If (Not CType(chunkList.Item(j), RIFFLIST).findChunk("movi") Is Nothing) And (Not CType(chunkList.Item(j), RIFFLIST).findChunk("idx1") Is Nothing) Then _
                    CType(CType(chunkList.Item(j), RIFFLIST).findChunk("movi"), RIFFLIST).readIdx1(percent, CType(CType(chunkList.Item(j), RIFFLIST).findChunk("idx1"), RIFFidx1))
            Next
            ' Stream headers exist only in the first segment, so only its hdrl is scanned.
            hdrl = CType(CType(chunkList(0), RIFFLIST).findChunk("hdrl"), RIFFLIST)
            Dim num As Integer = 0
            ' The first pass counts strl lists to size the array, and the second fills it. With no
            ' strl, ReDim(-1) gives an empty array.
            For j = 0 To hdrl.dataList.Count - 1
                If CType(hdrl.dataList(j), IRIFFFormat).isList Then
                    If DataConverter.byte2String(CType(hdrl.dataList(j), RIFFLIST).getSubType, 0, 4) = "strl" Then num += 1
                End If
            Next j
            ReDim audsBlkAlign(num - 1)
            num = 0
            For j = 0 To hdrl.dataList.Count - 1
                If CType(hdrl.dataList(j), IRIFFFormat).isList Then
                    If DataConverter.byte2String(CType(hdrl.dataList(j), RIFFLIST).getSubType, 0, 4) = "strl" Then
                        ' The slot index is the strl position, the same number used in chunk ids
                        ' such as "01wb".
                        audsBlkAlign(num) = CType(CType(hdrl.dataList(j), RIFFLIST).findChunk("strh"), RIFFstrh).dwSampleSize
                        num += 1
                    End If
                End If
            Next j
        Catch ex As IOException
            reader.Close()
            Throw New Exception("Error in reading the file")
        End Try
    End Sub

    ''' <summary>
    ''' Refuses the name the file was opened from, because segments are saved through the still-open
    ''' reader. Indexes are rebuilt first if anything changed. The progress range is the padded size
    ''' from getFileSize.
    ''' </summary>
    Public Overrides Sub saveAs(ByVal percent As IProgressionViewer, ByVal fileName As String)
        If fName = fileName Then Throw New Exception("Cannot write to original file in current version.")
        If changed Then
            reconstructIndexes(percent)
        End If
        percent.resetPercentage("Saving...", Color.Khaki)
        Dim writer As BinaryWriter
        Dim i As Integer
        Try
            ' StreamWriter creates or overwrites the target, and its BaseStream is written
            ' directly in binary.
            writer = New BinaryWriter(New StreamWriter(fileName).BaseStream)
            percent.changePercentage(CType(0, Long), getFileSize)
            i = 0
            ' Segments are written in chunkList order. After a cancel the loop stops, and the
            ' writer is closed on a partly written file.
            While i < chunkList.Count And Not percent.isCancelled
                CType(chunkList.Item(i), RIFFAVI).saveChunk(percent, reader, writer)
                i += 1
            End While
            writer.Close()
        Catch ex As IOException
            Throw New Exception("Error in writing destination file")
        End Try
    End Sub

    ''' <summary>
    ''' Setting reader to Nothing means a second close does not touch it again.
    ''' </summary>
    Public Overrides Sub close()
        If reader IsNot Nothing Then
            reader.Close()
            reader = Nothing
        End If
        Finalize()
    End Sub
    ''' <summary>
    ''' index counts only vids streams, while stmNum counts every strl before the match, so it is
    ''' the number in chunk ids. If hdrl holds auds then vids, index 0 gives stmNum 1. Returns
    ''' Nothing when there is no such stream; index 0 is served from vsBuffer0 when cached.
    ''' </summary>
    Public Function getVideoStream(ByVal index As Integer) As VideoStream Implements IVideoFile.getVideoStream
        If index = 0 And (vsBuffer0 IsNot Nothing) Then Return vsBuffer0

        'for a vdeo stream there will always be just one strl chunk
        Dim hdrl As RIFFLIST, strl As RIFFLIST
        Dim j, i, stmNum As Integer
        Dim video As VideoStream
        Dim movi As RIFFLIST

        ' findChunk searches segments in order, so this is the first segment's hdrl.
        stmNum = 0 : hdrl = CType(findChunk("hdrl"), RIFFLIST)
        video = Nothing
        j = 0 : i = 0
        While j < hdrl.dataList.Count
            If CType(hdrl.dataList(j), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(j), RIFFLIST).subType, 0, 4) = "strl" Then
                    strl = CType(hdrl.dataList(j), RIFFLIST)
                    If DataConverter.byte2String(CType(strl.findChunk("strh"), RIFFstrh).strType, 0, 4) = "vids" Then
                        If i = index Then
                            video = New VideoStream(CType(strl.findChunk("strh"), RIFFstrh), CType(strl.findChunk("strf"), RIFFstrfvids))
                            If Not strl.findChunk("strn") Is Nothing Then _
                                video.name = CType(strl.findChunk("strn"), RIFFstrn).getString
                            Exit While
                        Else
                            i += 1
                        End If
                    End If
                    ' Every strl that is not the match raises stmNum, including other vids
                    ' streams.
                    stmNum += 1
                End If
            End If
            j += 1
        End While
        If Not video Is Nothing Then
            ' Frames are gathered from every segment in order, so VideoFrames spans AVIX segments.
            j = 0 : While j < chunkList.Count
                movi = CType(CType(chunkList.Item(j), RIFFLIST).findChunk("movi"), RIFFLIST)
                addVideoFrames(video.VideoFrames, movi, stmNum)
                j += 1
            End While
        End If
        ' Only index 0 is cached. A Nothing result simply leaves the cache empty.
        If index = 0 Then vsBuffer0 = video
        Return video
    End Function

    ''' <summary>
    ''' Walks movi in file order and descends into nested lists. It appends the chunks, not their
    ''' data, of video frames whose stream number matches.
    ''' </summary>
    Private Sub addVideoFrames(ByVal vfList As ArrayList, ByVal movi As RIFFLIST, ByVal stmNum As Integer)
        Dim i As Integer
        Dim temp As IRIFFFormat
        For i = 0 To movi.dataList.Count - 1
            temp = CType(movi.dataList(i), IRIFFFormat)
            If temp.isVideoFrame() Then
                If CType(temp, IAVIStreamFrame).getStreamNumber = stmNum Then _
                    vfList.Add(temp)
            ElseIf temp.isList Then
                addVideoFrames(vfList, CType(temp, RIFFLIST), stmNum)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts strl lists in the first segment's hdrl whose stream header type is "vids".
    ''' </summary>
    Public Function getVideoStreamCount() As Integer Implements IVideoFile.getVideoStreamCount
        Dim hdrl As RIFFLIST, strl As RIFFLIST
        Dim i, j As Integer
        hdrl = CType(findChunk("hdrl"), RIFFLIST)
        j = 0 : For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).subType, 0, 4) = "strl" Then
                    strl = CType(hdrl.dataList(i), RIFFLIST)
                    If DataConverter.byte2String(CType(strl.findChunk("strh"), RIFFstrh).strType, 0, 4) = "vids" Then j += 1
                End If
            End If
        Next i
        Return j
    End Function

    ''' <summary>
    ''' Uses the same strl scan as getVideoStream, but for "auds". strl still refers to the matched
    ''' list after Exit While and is used for strf, strn and strh. Returns Nothing when index is out
    ''' of range.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim i, j, stmNum As Integer
        Dim hdrl As RIFFLIST, strl As RIFFLIST
        Dim audio As AudioStream, found As Boolean = False
        Dim movi As RIFFLIST, frl As ArrayList

        stmNum = 0 : hdrl = CType(findChunk("hdrl"), RIFFLIST)
        audio = Nothing : frl = New ArrayList
        strl = Nothing
        j = 0 : i = 0
        While j < hdrl.dataList.Count
            If CType(hdrl.dataList(j), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(j), RIFFLIST).subType, 0, 4) = "strl" Then
                    strl = CType(hdrl.dataList(j), RIFFLIST)
                    If DataConverter.byte2String(CType(strl.findChunk("strh"), RIFFstrh).strType, 0, 4) = "auds" Then
                        If i = index Then
                            found = True
                            Exit While
                        Else
                            i += 1
                        End If
                    End If
                    stmNum += 1
                End If
            End If
            j += 1
        End While
        If found Then
            j = 0 : While j < chunkList.Count
                movi = CType(CType(chunkList.Item(j), RIFFLIST).findChunk("movi"), RIFFLIST)
                addAudioFrames(frl, movi, stmNum)
                j += 1
            End While
            ' The stream computes its offsets from the list, so it is made once the list is filled.
            audio = New AudioStream(CType(strl.findChunk("strf"), RIFFstrfauds).waveformat_extended_tag, frl, False)
            If Not strl.findChunk("strn") Is Nothing Then _
                audio.setName(CType(strl.findChunk("strn"), RIFFstrn).getString)
            ' VBR is assumed when the stream header's dwSampleSize is 0, as the muxer writes it.
            audio.isVBR = CType(strl.findChunk("strh"), RIFFstrh).dwSampleSize = 0
        End If
        Return audio
    End Function

    ''' <summary>
    ''' Unlike addVideoFrames, this collects each matching chunk's payload from getData, which is
    ''' what AudioStream is built from.
    ''' </summary>
    Private Sub addAudioFrames(ByVal dataList As ArrayList, ByVal movi As RIFFLIST, ByVal stmNum As Integer)
        Dim i As Integer
        Dim temp As IRIFFFormat
        For i = 0 To movi.dataList.Count - 1
            temp = CType(movi.dataList(i), IRIFFFormat)
            If temp.isAudioFrame() Then
                If CType(temp, IAVIStreamFrame).getStreamNumber = stmNum Then _
                    dataList.Add(CType(temp, RIFF00wb).getData)
            ElseIf temp.isList Then
                addAudioFrames(dataList, CType(temp, RIFFLIST), stmNum)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Counts "auds" strl lists in the first segment's hdrl. reMux uses it to size its audio array.
    ''' </summary>
    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Dim hdrl As RIFFLIST, strl As RIFFLIST
        Dim i, j As Integer
        hdrl = CType(findChunk("hdrl"), RIFFLIST)
        j = 0 : For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).subType, 0, 4) = "strl" Then
                    strl = CType(hdrl.dataList(i), RIFFLIST)
                    If DataConverter.byte2String(CType(strl.findChunk("strh"), RIFFstrh).strType, 0, 4) = "auds" Then j += 1
                End If
            End If
        Next i
        Return j
    End Function
    '/////////////////////////////////////////////////////////////////////////////////////////////////
    'ASC changing frame rate
    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Sub changeVideoFrameRate(ByVal rate As Integer, ByVal scale As Integer)
        ' Non-positive values leave the headers untouched. Only vids stream headers and avih's
        ' frame duration change, and changed is not set.
        If rate <= 0 Or scale <= 0 Then Exit Sub
        Dim hdrl As RIFFLIST, strl As RIFFLIST, strh As RIFFstrh
        Dim i As Integer
        hdrl = CType(findChunk("hdrl"), RIFFLIST)
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                strl = CType(hdrl.dataList(i), RIFFLIST)
                If DataConverter.byte2String(strl.getSubType, 0, 4) = "strl" Then
                    strh = CType(strl.findChunk("strh"), RIFFstrh)
                    If DataConverter.byte2String(strh.strType, 0, 4) = "vids" Then
                        strh.dwRate = rate
                        strh.dwScale = scale
                        ' avih follows the new rate; for example, rate 24000 and scale 1001 give
                        ' 41708.33, stored as 41708.
                        CType(findChunk("avih"), RIFFavih).dwMicroSecPerFrame = CInt(scale / rate * 1000000)
                    End If
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Rebuilds the whole file: it saves INFO, extracts every audio stream and video stream 0,
    ''' multiplexes them again with no delay, and adopts the new segments. The second isCancelled
    ''' check also covers a cancel during the mux itself, whose chunkList would be incomplete.
    ''' </summary>
    Public Sub reMux(ByVal percent As IProgressionViewer)
        Dim audio(getAudioStreamCount - 1) As AudioStream
        Dim Video As VideoStream
        Dim file As AVIFile
        Dim info As RIFFLIST, i As Integer

        info = getInfoChunk
        For i = 0 To audio.Length - 1
            audio(i) = getAudioStream(i)
        Next i
        Video = getVideoStream(0)
        If Not percent.isCancelled Then file = New AVIFile(percent, Video, audio, 0)
        If Not percent.isCancelled Then
            ' reader and fName are kept, so saveAs still writes through the original reader.
            chunkList = file.chunkList
            vsBuffer0 = Nothing
            ' The new segments have no INFO and their indexes were just built, so this re-adds
            ' INFO at the end of the first segment. It sets changed when INFO holds entries, which
            ' makes saveAs rebuild the indexes.
            changeInfoChunk(info)
        End If

    End Sub

    ''' <summary>
    ''' Returns the first match searching segment by segment, so header chunks come from the first
    ''' segment when present, or Nothing if no segment has one.
    ''' </summary>
    Public Overrides Function findChunk(ByVal fccType As String) As IRIFFFormat
        Dim i As Integer : Dim temp As IRIFFFormat = Nothing
        While i < chunkList.Count And (temp Is Nothing)
            temp = CType(chunkList(i), RIFFAVI).findChunk(fccType)
            i += 1
        End While
        Return temp
    End Function

    ''' <summary>
    ''' True when any segment contains this exact chunk object.
    ''' </summary>
    Public Overloads Function findChunk(ByVal format As IRIFFFormat) As Boolean
        Dim i As Integer
        For i = 0 To chunkList.Count - 1
            If CType(chunkList.Item(i), RIFFLIST).findChunk(format) Then Return True
        Next i
        Return False
    End Function

    ''' <summary>
    ''' Adds the sizes of the segments before the one holding format, each rounded up to even, then
    ''' the offset inside that segment, again rounded up. For example, a first segment of 1001 bytes
    ''' becomes 1002, and an inner offset of 100 gives 1102. If no segment holds it, the padded
    ''' total of all segments is returned.
    ''' </summary>
    Public Function getBaseOffset(ByVal format As IRIFFFormat) As Long
        Dim temp As Long = 0, i As Integer
        While (i < chunkList.Count)
            If CType(chunkList.Item(i), RIFFLIST).findChunk(format) Then
                'match
                temp += CType(chunkList.Item(i), RIFFLIST).getBaseOffset(format)
                temp += temp And 1
                Exit While
            Else
                temp += CType(chunkList.Item(i), RIFFLIST).getSize : temp += temp And 1
            End If
            i += 1
        End While
        Return temp
    End Function

    ''' <summary>
    ''' Only the first segment is touched. Nothing or an empty list removes an existing INFO. A
    ''' non-empty list replaces the existing INFO's entries while keeping the node, or is appended
    ''' when there is none. Passing Nothing with no existing INFO changes nothing and leaves changed
    ''' alone.
    ''' </summary>
    Public Sub changeInfoChunk(ByVal infoChunk As RIFFLIST)
        Dim info As RIFFLIST
        info = CType(CType(chunkList(0), RIFFLIST).findChunk("INFO"), RIFFLIST)
        If infoChunk Is Nothing Then
            If Not info Is Nothing Then
                CType(chunkList(0), RIFFLIST).dataList.Remove(info)  'for remove by old versions of VAIO
                changed = True
            End If
        Else
            If Not info Is Nothing Then
                If infoChunk.dataList.Count > 0 Then
                    info.dataList = infoChunk.dataList
                    changed = True
                Else
                    CType(chunkList(0), RIFFLIST).dataList.Remove(info)
                    changed = True
                End If
            Else
                If infoChunk.dataList.Count > 0 Then
                    CType(Me.chunkList(0), RIFFAVI).dataList.Add(infoChunk)
                    changed = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' This overload always remuxes after a removal.
    ''' </summary>
    Public Sub removeDrop(ByVal percent As IProgressionViewer, ByVal startpos As Integer, ByVal endPos As Integer)
        removeDrop(percent, startpos, endPos, True)
    End Sub
    ''' <summary>
    ''' Rebuilds each segment's movi, last segment first, dropping 8-byte video chunks whose frame
    ''' number lies in [startPos, endPos] inclusive; range 10..12 removes drops numbered 10, 11 and
    ''' 12. All other chunks keep their order. count tracks removals, and only a completed pass with
    ''' removals marks the file changed.
    ''' </summary>
    Public Sub removeDrop(ByVal percent As IProgressionViewer, ByVal startPos As Integer, ByVal endPos As Integer, ByVal toRemux As Boolean)
        Dim count As Integer = 0, rev As DropFrame
        Dim i, j As Integer, temp As IRIFFFormat, frameNumber As Integer
        Dim film As RIFFLIST, dataList As ArrayList
        Dim totalFrameCount As Integer = getTotalVideoFrame - 1

        percent.resetPercentage("Removing Drop Frames...", Color.LightGoldenrodYellow)
        percent.changePercentage(CType(0, Long), CType(totalFrameCount, Long))
        For j = chunkList.Count - 1 To 0 Step -1 ' for each AVI in the chunk
            film = CType(CType(chunkList.Item(j), RIFFAVI).findChunk("movi"), RIFFLIST)
            dataList = New ArrayList
            i = 0
            While i < film.dataList.Count And Not percent.isCancelled
                temp = CType(film.dataList(i), IRIFFFormat)
                If temp.isVideoFrame Then

                    ' An 8-byte chunk is a bare chunk header with no payload, which is how
                    ' DropFrame chunks appear.
                    If temp.getSize = 8 Then
                        rev = CType(temp, DropFrame)
                        If startPos <= rev.getFrameNumber And endPos >= rev.getFrameNumber Then
                            count += 1
                        Else
                            dataList.Add(temp)
                        End If
                    Else
                        dataList.Add(temp)
                    End If
                    ' The frame number is read for every video chunk, real or drop, only to drive
                    ' the progress display.
                    frameNumber = CType(temp, RIFF00dc).getFrameNumber
                    If frameNumber Mod frameViewInterval = 0 Then percent.changePercentage(CType(frameNumber, Long))

                Else
                    dataList.Add(temp)
                End If
                i += 1
            End While
            ' A cancelled pass leaves this segment's list as it was.
            If Not percent.isCancelled Then film.dataList = dataList

        Next
        ' toRemux is False only from scriptErrorCheck, which strips drops before its own checks
        ' and lets the caller remux later.
        If count <> 0 And Not percent.isCancelled Then
            changed = True
            vsBuffer0 = Nothing
            If toRemux Then reMux(percent)
        End If
    End Sub

    ''' <summary>
    ''' After each video frame numbered in [startPos, endPos], adds rate drop frames and multiplies
    ''' the vids dwRate by rate+1. With rate 1, each frame in range gets one drop after it and 30000
    ''' becomes 60000. A rate of 0 or less does nothing.
    ''' </summary>
    Public Sub insertDrop(ByVal percent As IProgressionViewer, ByVal startPos As Integer, ByVal endPos As Integer, ByVal rate As Integer)
        If rate <= 0 Then Exit Sub
        Dim count As Integer = 0, rev As RIFF00dc
        Dim i, j, l As Integer
        Dim temp As IRIFFFormat, frameNumber As Integer
        Dim film, hdrl As RIFFLIST, dataList As ArrayList
        Dim totalFrameCount As Integer = getTotalVideoFrame - 1, vsStrh As RIFFstrh

        percent.resetPercentage("Inserting Drop Frames...", Color.Blue)
        percent.changePercentage(CType(0, Long), CType(totalFrameCount, Long))
        j = 0
        While j < chunkList.Count And Not percent.isCancelled ' for each AVI in the chunk
            film = CType(CType(chunkList.Item(j), RIFFAVI).findChunk("movi"), RIFFLIST)
            dataList = New ArrayList
            i = 0
            While i < film.dataList.Count And Not percent.isCancelled
                ' The original chunk is added before its drops, so inserted drops follow the frame
                ' they belong to.
                temp = CType(film.dataList(i), IRIFFFormat) : dataList.Add(temp)
                If temp.isVideoFrame Then
                    rev = CType(temp, RIFF00dc)
                    If startPos <= rev.getFrameNumber And endPos >= rev.getFrameNumber Then
                        For l = 0 To rate - 1
                            dataList.Add(New DropFrame)
                            count += 1
                        Next l
                    End If

                    frameNumber = CType(temp, RIFF00dc).getFrameNumber
                    If frameNumber Mod frameViewInterval = 0 Then percent.changePercentage(CType(frameNumber, Long))
                End If
                i += 1
            End While

            If Not percent.isCancelled Then film.dataList = dataList
            j += 1
        End While

        hdrl = CType(Me.findChunk("hdrl"), RIFFLIST)
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).getSubType, 0, 4) = "strl" Then
                    vsStrh = CType(CType(hdrl.dataList(i), RIFFLIST).findChunk("strh"), RIFFstrh)
                    ' The rate changes even when no frame fell in the range, but not on cancel; the
                    ' remux below runs only when some were added.
                    If DataConverter.byte2String(vsStrh.strType, 0, 4) = "vids" And Not percent.isCancelled Then vsStrh.dwRate *= rate + 1
                End If
            End If
        Next i
        If count <> 0 Then
            changed = True
            vsBuffer0 = Nothing
            reMux(percent)
        End If
    End Sub

    ''' <summary>
    ''' Runs the script's own check, strips every drop frame without remuxing, and then requires the
    ''' script's last output frame to be below the file's frame count. The error shows the last
    ''' source frame halved with one decimal; for example, 1235 shows 617.5.
    ''' </summary>
    Private Sub scriptErrorCheck(ByVal percent As IProgressionViewer, ByVal scriptFile As ASCFile)
        scriptFile.scriptErrorCheck(percent)
        removeDrop(percent, 0, getTotalVideoFrame(), False)
        If scriptFile.getLastOutputFrame >= getTotalVideoFrame() Then Throw New Exception("Error in script content, Source frame = " & (scriptFile.getLastSourceFrame() / 2).ToString("0.0"))
    End Sub

    ''' <summary>
    ''' Copies movi chunks segment by segment into frameList and inserts drop frames after video
    ''' frames according to the script entries. k counts output chunks (real frames plus drops), i
    ''' indexes the next entry, curIndex the position in the current movi, l the segment and curSize
    ''' the drops per frame for the current pattern. The vids stream is then set to 120000/1001 and
    ''' the file remuxed.
    ''' </summary>
    Public Sub insertDrop120(ByVal percent As IProgressionViewer, ByVal frameDelay As Integer, ByVal scriptFile As ASCFile)
        scriptErrorCheck(percent, scriptFile)
        Dim temp As IRIFFFormat, hdrl As RIFFLIST
        Dim i, j, k, l As Integer, film As RIFFLIST, frameList As ArrayList
        Dim scriptRev As AVIScript, rev As RIFF00dc
        Dim curIndex As Integer, curSize, curChunk As Integer
        Dim Script As ArrayList = scriptFile.getScriptList()
        Dim preScript As AVIScript
        percent.resetPercentage("Inserting drop frame ", Color.MediumSlateBlue)
        percent.changePercentage(CType(0, Long), CType(getTotalVideoFrame - 1, Long))

        'preprocessing
        i = 0 : j = 0 : k = 0
        curIndex = 0 : l = 0
        's.frame, frame, index, virtual frame, preScript size, preScript index ,cur chunk

        film = CType(CType(chunkList.Item(0), RIFFAVI).findChunk("movi"), RIFFLIST)
        frameList = New ArrayList
        k = 0
        ' scriptRev is always the entry not yet reached, and preScript the one being applied.
        scriptRev = Script.Item(0)
        While i <= Script.Count And l < chunkList.Count And Not percent.isCancelled
            ' for each drop frame
            temp = CType(film.dataList(curIndex), IRIFFFormat) : frameList.Add(temp)
            curIndex += 1
            If temp.isVideoFrame Then

                rev = CType(temp, RIFF00dc)
                If (rev.getFrameNumber Mod frameViewInterval) = 0 Then percent.changePercentage(CType(rev.getFrameNumber, Long))
                k += 1
                ' An entry starts when the frame number equals its output frame shifted by
                ' frameDelay. The next entry, or a sentinel at the end, becomes scriptRev.
                If rev.getFrameNumber = scriptRev.outputFrame + frameDelay Then
                    i += 1

                    preScript = scriptRev
                    If i < Script.Count Then
                        scriptRev = CType(Script.Item(i), AVIScript)
                    Else
                        ' The sentinel's outputFrame + frameDelay equals Integer.MaxValue, which
                        ' no frame number reaches, so the last pattern runs to the end.
                        scriptRev = New AVIScript : scriptRev.sourceFrame = 0
                        scriptRev.outputFrame = Integer.MaxValue - frameDelay : scriptRev.sequence = "1"
                    End If

                    'process preScript
                    If preScript.sequence.IndexOf(" ") = -1 Then
                        ' curSize is length*2/ones - 1 drops per real frame; "10010" gives 5*2/2 -
                        ' 1 = 4, and "1" gives 1.
                        curSize = CInt(preScript.sequence.Length * 2 / AVIScript.oneCount(preScript.sequence)) - 1
                        If preScript.sequence = "10010" And (preScript.sourceFrame <> 0 Or frameDelay > 0) Then ' default drop frame pattern
                            ' Inserting at Count-1 puts the extra drop before the frame just
                            ' added.
                            frameList.Insert(frameList.Count - 1, New DropFrame)
                            k += 1 : curChunk += 1 'default drop frame pattern
                        End If
                        ' When l equals frameDelay, up to curSize drops of this frame are skipped
                        ' to absorb the delay. Any remainder stays in frameDelay and is shown in
                        ' ms; for example, frameDelay 12 with curSize 4 leaves 8 and shows about
                        ' 66.73.
                        If l = frameDelay Then
                            If frameDelay <= curSize Then
                                j = frameDelay : frameDelay = 0
                            Else
                                j = curSize : frameDelay -= curSize
                                MessageBox.Show("Audio Delay = " & (frameDelay * 1001000 / 120000).ToString & "ms")
                            End If
                        Else
                            j = 0 'same drop frame pattern
                        End If
                        While j < curSize
                            frameList.Add(New DropFrame) : k += 1 : curChunk += 1
                            j += 1
                        End While
                        ' If the next entry starts at the following frame, this frame pads k up to
                        ' twice the next entry's source frame plus frameDelay, and the per-frame
                        ' drops stop.
                        If rev.getFrameNumber = scriptRev.outputFrame + frameDelay - 1 Then
                            While k < scriptRev.sourceFrame * 2 + frameDelay
                                frameList.Add(New DropFrame)
                                k += 1 : curChunk += 1
                            End While
                            curSize = 0
                        End If
                    ElseIf AVIScript.oneCount(preScript.sequence.Substring(preScript.sequence.IndexOf(" ") + 1)) = 0 Then
                        If i <> Script.Count Then
                            While k < scriptRev.sourceFrame * 2 + frameDelay
                                frameList.Add(New DropFrame)
                                k += 1 : curChunk += 1
                            End While
                        End If
                        curSize = 0
                    ElseIf AVIScript.oneCount(preScript.sequence.Substring(0, preScript.sequence.IndexOf(" "))) = 1 Then
                        j = 0 'process the drop frame fraction
                        If rev.getFrameNumber <> 0 Then
                            While j < preScript.sequence.IndexOf("1") * 2
                                frameList.Insert(frameList.Count - 1, New DropFrame)
                                k += 1 : curChunk += 1
                                j += 1
                            End While
                        End If
                        While j < preScript.sequence.IndexOf(" ") * 2 - 1
                            frameList.Add(New DropFrame)
                            k += 1 : curChunk += 1
                            j += 1
                        End While
                        curSize = CInt((preScript.sequence.Length - preScript.sequence.IndexOf(" ") - 1) * 2 / AVIScript.oneCount(preScript.sequence.Substring(preScript.sequence.IndexOf(" ") + 1))) - 1
                        If preScript.sequence.Substring(preScript.sequence.IndexOf(" ") + 1) = "10010" Then
                            frameList.Add(New DropFrame) : k += 1 : curChunk += 1
                        End If
                    Else
                        Throw New Exception("Unknown error of the script file.")
                    End If
                Else
                    ' Frames between entries get curSize drops; the frame just before the next
                    ' entry instead pads until k reaches that entry's doubled source frame.
                    If rev.getFrameNumber = (scriptRev.outputFrame + frameDelay - 1) And rev.getFrameNumber <> 0 Then
                        While k < scriptRev.sourceFrame * 2 + frameDelay
                            frameList.Add(New DropFrame) : k += 1 : curChunk += 1
                        End While
                    Else
                        j = 0
                        While j < curSize
                            frameList.Add(New DropFrame) : k += 1 : curChunk += 1
                            j += 1
                        End While
                    End If
                End If
            End If
            ' When a movi is used up, its rebuilt list is stored and the next segment begins.
            ' After the last one, l reaches chunkList.Count and the loop ends.
            If curIndex >= film.dataList.Count Then
                curIndex = 0 : l += 1
                If l < chunkList.Count Then
                    film.dataList = frameList
                    film = CType(CType(chunkList.Item(l), RIFFAVI).findChunk("movi"), RIFFLIST)
                    frameList = New ArrayList
                End If
            End If
        End While
        ' The last segment's list is stored here, because the swap inside the loop runs only when
        ' another segment follows.
        film.dataList = frameList
        hdrl = CType(findChunk("hdrl"), RIFFLIST)
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType() = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).getSubType, 0, 4) = "strl" Then
                    Dim strh As RIFFstrh = CType(CType(hdrl.dataList(i), RIFFLIST).findChunk("strh"), RIFFstrh)
                    If DataConverter.byte2String(strh.strType, 0, 4) = "vids" Then
                        ' Only vids headers change; the avih frame duration is rebuilt by the
                        ' remux from this rate.
                        strh.dwRate = 120000 : strh.dwScale = 1001
                    End If
                End If
            End If
        Next i

        ' reMux itself does nothing after a cancel, so a cancelled run keeps the partly rebuilt
        ' lists without remuxing.
        changed = True
        vsBuffer0 = Nothing
        reMux(percent)
    End Sub

    ''' <summary>
    ''' Same segment walk as insertDrop120, but drops come from stepping through the current pattern
    ''' one character per output slot. Each '0' adds a drop and a '1' ends the run at that real
    ''' frame. Entries switch when k reaches the next entry's source frame plus frameDelay, and the
    ''' vids rate becomes 60000/1001.
    ''' </summary>
    Public Sub insertDrop60(ByVal percent As IProgressionViewer, ByVal frameDelay As Integer, ByVal scriptFile As ASCFile)
        scriptErrorCheck(percent, scriptFile)
        Dim temp As IRIFFFormat, hdrl As RIFFLIST
        Dim i, j, k, l As Integer : Dim film As RIFFLIST : Dim frameList As ArrayList
        Dim preScript As AVIScript, rev As RIFF00dc
        Dim curIndex As Integer, curSize, curChunk As Integer
        Dim Script As ArrayList = scriptFile.getScriptList()
        Dim scriptRev As AVIScript
        percent.resetPercentage("Inserting drop frame ", Color.MediumSlateBlue)
        percent.changePercentage(CType(0, Long), CType(getTotalVideoFrame - 1, Long))

        'preProcessing
        i = 0 : j = 0 : k = 0
        curIndex = 0 : l = 0

        film = CType(CType(chunkList.Item(0), RIFFAVI).findChunk("movi"), RIFFLIST)
        frameList = New ArrayList
        k = 0
        ' The starting pattern "1" adds no drops, so frames before the first entry pass through
        ' unchanged.
        preScript = New AVIScript : preScript.outputFrame = -1 : preScript.sourceFrame = Integer.MinValue
        preScript.sequence = "1" : scriptRev = CType(Script.Item(0), AVIScript)
        'script pre processing

        i += 1
        While l < chunkList.Count And Not percent.isCancelled

            temp = CType(film.dataList(j), IRIFFFormat)
            frameList.Add(temp) : j += 1 ' for each drop frame

            If temp.isVideoFrame Then

                ' An entry takes over once k reaches its source frame plus frameDelay. curSize is
                ' reset so the pattern is read from its start.
                If k >= scriptRev.sourceFrame + frameDelay Then
                    preScript = scriptRev
                    If i < Script.Count Then
                        scriptRev = CType(Script.Item(i), AVIScript)
                    Else
                        scriptRev = New AVIScript : scriptRev.sourceFrame = Integer.MaxValue - frameDelay
                        scriptRev.outputFrame = Integer.MaxValue : scriptRev.sequence = "1"
                        ' i is held at Script.Count, so the sentinel is created again at each
                        ' later switch.
                        i -= 1
                    End If
                    i += 1 : curSize = 0
                End If

                rev = CType(temp, RIFF00dc)
                If (rev.getFrameNumber Mod frameViewInterval) = 0 Then percent.changePercentage(CType(rev.getFrameNumber, Long))

                ' For "10010": the first frame reads '0','0','1' for 2 drops, and the next reads
                ' '0', wraps to '1' for 1 drop. Each wrap restarts just past the space, or at 0
                ' when there is none. Steps stop one before the next entry's source frame.
                While k < scriptRev.sourceFrame + frameDelay - 1 And (rev.getFrameNumber - frameDelay) < scriptRev.outputFrame

                    curSize += 1          ' for the whole sequence
                    If curSize >= preScript.sequence.Length Then curSize = preScript.sequence.IndexOf(" ") + 1
                    If preScript.sequence(curSize) = " " Then curSize += 1
                    If preScript.sequence(curSize) = "1" Then

                        Exit While
                    Else
                        frameList.Add(New DropFrame)        ' the frame should be dropped
                        k += 1 : curChunk += 1
                    End If
                End While
                ' The frame just before the next entry's output frame pads k up to that entry's
                ' source frame plus frameDelay minus 1.
                If (rev.getFrameNumber - frameDelay + 1) = scriptRev.outputFrame Then
                    While k < scriptRev.sourceFrame + frameDelay - 1
                        frameList.Add(New DropFrame) : curChunk += 1
                        k += 1 ' retain the following dropFrames
                    End While
                End If
                ' The real frame itself takes one output slot.
                k += 1
            End If

            If j >= film.dataList.Count Then
                j = 0
                l += 1
                If l < chunkList.Count Then
                    film.dataList = frameList
                    film = CType(CType(chunkList.Item(l), RIFFAVI).findChunk("movi"), RIFFLIST)
                    frameList = New ArrayList
                End If
            End If
        End While
        film.dataList = frameList
        hdrl = CType(findChunk("hdrl"), RIFFLIST)
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType() = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).getSubType, 0, 4) = "strl" Then
                    Dim strh As RIFFstrh = CType(CType(hdrl.dataList(i), RIFFLIST).findChunk("strh"), RIFFstrh)
                    If DataConverter.byte2String(strh.strType, 0, 4) = "vids" Then
                        strh.dwRate = 60000 : strh.dwScale = 1001
                    End If
                End If
            End If
        Next i

        changed = True
        vsBuffer0 = Nothing
        reMux(percent)
    End Sub

    '////////////////////////////////////////////////////////////
    'File Fixing Utilities
    '///////////////////////////////////////////////////////////////////
    'rebuild JUNK and INDX chunk
    '///////////////////////////////////////////////////////////////////

    Public Sub rebuildJunkChunk()
        Dim i As Integer, hdrl As RIFFLIST, movi As RIFFLIST
        Dim junk As RIFFJUNK

        For i = 0 To chunkList.Count - 1
            junk = CType(CType(chunkList.Item(i), RIFFAVI).findChunk("JUNK"), RIFFJUNK)
            While Not junk Is Nothing
                CType(chunkList.Item(i), RIFFAVI).remove(junk)
                junk = CType(CType(chunkList.Item(i), RIFFAVI).findChunk("JUNK"), RIFFJUNK)
            End While
        Next
        movi = CType(CType(chunkList.Item(0), RIFFAVI).findChunk("movi"), RIFFLIST)
        ' Without a movi in the first segment, only the removal is done.
        If movi Is Nothing Then Exit Sub
        hdrl = CType(CType(chunkList.Item(0), RIFFAVI).findChunk("hdrl"), RIFFLIST)
        ' The strl JUNK chunks are added before the movi offset is measured, so the padding before
        ' movi already accounts for them.
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).isList Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).subType, 0, 4).Equals("strl") Then
                    CType(hdrl.dataList(i), RIFFLIST).dataList.Add(New RIFFJUNK(4120))
                End If
            End If
        Next
        ' Size is 2048 minus the offset's remainder, minus 8 for the JUNK header; e.g. offset 5000
        ' gives 2048 - 904 - 8 = 1136. A remainder of 0 still gives 2040, and one above 2040, which
        ' leaves no room for the header, pads on to the boundary after next.
        CType(chunkList.Item(0), RIFFAVI).dataList.Insert(CType(chunkList.Item(0), RIFFAVI).dataList.IndexOf(movi), New RIFFJUNK(CInt((4096 - CType(chunkList.Item(0), RIFFAVI).getBaseOffset(movi) Mod 2048 - 8) Mod 2048)))
    End Sub

    ''' <summary>
    ''' Restarts this file's numbering and numbers video stream 0's frames in file order across all
    ''' segments. Because getVideoStream(0) may return vsBuffer0, callers clear the cache after
    ''' editing movi.
    ''' </summary>
    Public Sub rebuildFrameNumber(ByVal percent As IProgressionViewer)
        Dim frameList As ArrayList
        Dim temp As RIFF00dc, i As Integer
        RIFF00dc.resetFrameNum(frameHandle)
        frameList = getVideoStream(0).VideoFrames
        For i = 0 To frameList.Count - 1
            If CType(frameList(i), IRIFFFormat).isVideoFrame Then
                temp = CType(frameList(i), RIFF00dc)
                temp.setFrameNum(frameHandle)
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Counts top-level video chunks per stream number in each segment's movi, after zeroing vids
    ''' lengths. avih gets stream 0's count after the first segment only, and dmlh the total.
    ''' Segments of 900 and 300 frames give avih 900 and dmlh 1200. Audio lengths are left as they
    ''' are.
    ''' </summary>
    Public Sub recountFrames()
        Dim avih As RIFFavih = CType(findChunk("avih"), RIFFavih)
        Dim dmlh As RIFFdmlh = CType(findChunk("dmlh"), RIFFdmlh)
        Dim stmHeader As New ArrayList                    'sort by stream ID
        Dim temp As IRIFFFormat, hdrl As RIFFLIST, j As Integer, k As Integer, movi As RIFFLIST

        hdrl = CType(findChunk("hdrl"), RIFFLIST) : j = 0
        For j = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(j), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(j), RIFFLIST).getSubType, 0, 4) = "strl" Then
                    ' The list index equals the strl position, which is the stream number used to
                    ' look up counts below.
                    stmHeader.Add(CType(CType(hdrl.dataList(j), RIFFLIST).findChunk("strh"), RIFFstrh))
                    If DataConverter.byte2String(CType(stmHeader(stmHeader.Count - 1), RIFFstrh).strType, 0, 4) = "vids" Then _
                        CType(stmHeader(stmHeader.Count - 1), RIFFstrh).dwLength = 0
                End If
            End If
        Next

        For j = 0 To chunkList.Count - 1 ' for each AVI chunk
            movi = CType(CType(chunkList.Item(j), RIFFAVI).findChunk("movi"), RIFFLIST)
            For k = 0 To movi.dataList.Count - 1
                temp = CType(movi.dataList(k), IRIFFFormat)
                If temp.isVideoFrame Then
                    CType(stmHeader.Item(CType(temp, RIFF00dc).getStreamNumber), RIFFstrh).dwLength += 1
                End If
            Next

            If j = 0 Then avih.dwTotalFrames = CType(stmHeader.Item(0), RIFFstrh).dwLength
        Next j
        If Not dmlh Is Nothing Then dmlh.dwFrames = CType(stmHeader.Item(0), RIFFstrh).dwLength
    End Sub

    ''' <summary>
    ''' Removes idx1 and indx from the first segment and rebuilds idx1 over the first movi. For
    ''' multi-segment files, it then also builds one ixNN per stream in every segment's movi and an
    ''' indx in each strl that points at them. Old ix chunks are dropped from movi during the
    ''' rebuild, so repeated calls do not pile them up.
    ''' </summary>
    Public Sub reconstructIndexes(ByVal percent As IProgressionViewer)
        Dim temp As IRIFFFormat, movi As RIFFLIST
        Dim avi As RIFFAVI
        Dim cindx As RIFFix00, i As Integer
        Dim ixList As ArrayList
        Dim sIndex As Integer, baseVal As Long
        While CType(chunkList(0), RIFFLIST).findChunk("idx1") IsNot Nothing
            'remove indexes built from last ix00 Block, cause they are different from actual location
            CType(chunkList(0), RIFFLIST).remove(CType(chunkList(0), RIFFLIST).findChunk("idx1"))
        End While
        While CType(chunkList(0), RIFFLIST).findChunk("indx") IsNot Nothing
            CType(chunkList(0), RIFFLIST).remove(CType(chunkList(0), RIFFLIST).findChunk("indx"))
        End While
        movi = CType(CType(chunkList(0), RIFFLIST).findChunk("movi"), RIFFLIST)
        If movi Is Nothing Then Exit Sub
        ' Starting at -8, rebuildIdx1 adds 12, so the first chunk after movi's type code gets
        ' offset 4.
        i = -8
        Dim idx1 As New RIFFidx1
        rebuildIdx1(idx1, movi, percent, i)
        ' changeInfoChunk appends INFO as the first segment's last chunk, so inserting at Count-1
        ' places idx1 just before it.
        If CType(chunkList(0), RIFFLIST).findChunk("INFO") Is Nothing Then
            CType(chunkList(0), RIFFLIST).dataList.Add(idx1)
        Else
            CType(chunkList(0), RIFFLIST).dataList.Insert(CType(chunkList(0), RIFFLIST).dataList.Count - 1, idx1)
        End If
        ' A single segment gets only idx1; indx and ix chunks are built only when AVIX segments
        ' exist.
        If chunkList.Count <= 1 Then Exit Sub
        'Reconstruct Indexes Only for OpenDML
        Dim hdrl As RIFFLIST = CType(CType(chunkList(0), RIFFLIST).findChunk("hdrl"), RIFFLIST)
        For i = 0 To hdrl.dataList.Count - 1
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).getSubType, 0, 4) = "strl" Then _
                    CType(hdrl.dataList(i), RIFFLIST).dataList.Add(New RIFFindx(chunkList.Count))
            End If
        Next

        'Reconstruct indexes in each stream each AVI
        For sIndex = 0 To chunkList.Count - 1
            avi = CType(chunkList.Item(sIndex), RIFFAVI)
            ' baseVal starts at 12 and adds each earlier segment's size rounded up to even, then
            ' every chunk before this segment's movi, also padded.
            baseVal = 12
            For i = 0 To sIndex - 1
                baseVal += CType(chunkList(i), IRIFFFormat).getSize()
                baseVal += baseVal And 1
            Next

            For i = 0 To avi.dataList.Count - 1
                temp = CType(avi.dataList(i), IRIFFFormat)
                If temp.getRIFFType() = "LIST" Then
                    If DataConverter.byte2String(CType(temp, RIFFLIST).getSubType, 0, 4) = "movi" Then
                        movi = CType(temp, RIFFLIST) : Exit For
                    Else
                        baseVal += temp.getSize() + (temp.getSize() And 1)
                    End If
                Else
                    baseVal += temp.getSize() + (temp.getSize() And 1)
                End If
            Next i

            ixList = New ArrayList
            ' The muxer writes audio before each video frame, so without this entry rebuildIx00
            ' would meet stream 1 first and create slot 0 with a "00wb" id.
            ixList.Add(New RIFFix00(0))                         'just for streamNumber of video = 0
            CType(ixList(0), RIFFix00).qwBaseOffset = baseVal + 12
            CType(ixList(0), RIFFix00).dwChunkId = DataConverter.string2Byte("00dc")

            ' Entry offsets start at 8 and grow by each padded chunk size.
            rebuildIx00(ixList, movi, baseVal, 8)
            ' A stream with no chunk in this segment, e.g. audio that ended earlier, gets an empty one.
            While ixList.Count < audsBlkAlign.Length
                ixList.Add(New RIFFix00(ixList.Count)) : CType(ixList(ixList.Count - 1), RIFFix00).qwBaseOffset = baseVal + 12
                CType(ixList(ixList.Count - 1), RIFFix00).dwChunkId = DataConverter.string2Byte((ixList.Count - 1).ToString("00") + "wb")
            End While
            For i = 0 To ixList.Count - 1
                ' clean next pointer
                CType(ixList(i), RIFFix00).nEntriesInUse = CType(ixList(i), RIFFix00).indexes.Count
                CType(ixList(i), RIFFix00).addData(New IX01Data(0, 0))
                movi.dataList.Add(ixList(i))
            Next i
        Next sIndex
        'Reconstruct indexes points from ix00 chunk to Indx chunk
        hdrl = CType(CType(chunkList(0), RIFFLIST).findChunk("hdrl"), RIFFLIST)
        Dim j As Integer = 0
        For i = 0 To hdrl.dataList.Count - 1 'all indx chunk
            If CType(hdrl.dataList(i), IRIFFFormat).getRIFFType = "LIST" Then
                If DataConverter.byte2String(CType(hdrl.dataList(i), RIFFLIST).getSubType, 0, 4) = "strl" Then
                    For sIndex = 0 To chunkList.Count - 1
                        ' Each segment holds an ixNN for every strl, with NN the strl's position.
                        cindx = CType(CType(chunkList(sIndex), RIFFLIST).findChunk("ix" & j.ToString("00")), RIFFix00)
                        baseVal = getBaseOffset(cindx)
                        ' The strl's last chunk is the RIFFindx appended above. Its slot sIndex
                        ' receives this segment's ix offset, size and frame count.
                        CType(CType(hdrl.dataList(i), RIFFLIST).dataList(CType(hdrl.dataList(i), RIFFLIST).dataList.Count - 1), RIFFindx).dwChunkId = cindx.dwChunkId
                        CType(CType(CType(hdrl.dataList(i), RIFFLIST).dataList(CType(hdrl.dataList(i), RIFFLIST).dataList.Count - 1), RIFFindx).indexes(sIndex), IndxData).baseOffset = baseVal
                        CType(CType(CType(hdrl.dataList(i), RIFFLIST).dataList(CType(hdrl.dataList(i), RIFFLIST).dataList.Count - 1), RIFFindx).indexes(sIndex), IndxData).length = cindx.getSize
                        If DataConverter.byte2String(cindx.dwChunkId, 0, 4).Substring(2) = "wb" Then
                            ' The stream number is taken from the first two characters of the
                            ' chunk id. An audio frame count is the entry size divided by that
                            ' stream's dwSampleSize from audsBlkAlign; a VBR stream (0) counts
                            ' one frame per chunk.
                            CType(CType(CType(hdrl.dataList(i), RIFFLIST).dataList(CType(hdrl.dataList(i), RIFFLIST).dataList.Count - 1), RIFFindx).indexes(sIndex), IndxData).frameNum = If(audsBlkAlign(DataConverter.byte2String(cindx.dwChunkId, 0, 2)) = 0, cindx.nEntriesInUse, cindx.getEntrySize \ audsBlkAlign(DataConverter.byte2String(cindx.dwChunkId, 0, 2)))
                        Else
                            ' For video, the frame count is taken from the ix chunk's
                            ' getEntrySize.
                            CType(CType(CType(hdrl.dataList(i), RIFFLIST).dataList(CType(hdrl.dataList(i), RIFFLIST).dataList.Count - 1), RIFFindx).indexes(sIndex), IndxData).frameNum = cindx.getEntrySize
                        End If
                    Next
                    j += 1
                End If
            End If
        Next
        ' Indexes now match the layout, so saveAs will not rebuild them until another edit.
        changed = False
    End Sub

    ''' <summary>
    ''' Adds one entry per stream chunk to ixList slot getStreamNumber, recursing into nested lists.
    ''' j is the running offset: it starts at startOfst, and a nested list's children begin 12 bytes
    ''' past it, the size of a LIST header.
    ''' </summary>
    Private Sub rebuildIx00(ByVal ixList As ArrayList, ByVal movi As RIFFLIST, ByVal baseOffset As Long, ByVal startOfst As Integer)
        Dim j, i As Integer : Dim temp As IRIFFFormat

        j = startOfst
        i = 0
        While i < movi.dataList.Count
            temp = CType(movi.dataList(i), IRIFFFormat)
            If temp.isAudioFrame Or temp.isVideoFrame Then
                With CType(temp, IAVIStreamFrame)
                    ' Missing slots up to this stream number are created. The frame's own slot
                    ' takes its chunk type as id, and skipped slots get "NNwb".
                    While .getStreamNumber >= ixList.Count
                        ixList.Add(New RIFFix00(ixList.Count())) : CType(ixList(ixList.Count - 1), RIFFix00).qwBaseOffset = baseOffset + 12
                        If .getStreamNumber = ixList.Count - 1 Then
                            CType(ixList(ixList.Count - 1), RIFFix00).dwChunkId = DataConverter.string2Byte(temp.getRIFFType)
                        Else
                            CType(ixList(ixList.Count - 1), RIFFix00).dwChunkId = DataConverter.string2Byte((ixList.Count - 1).ToString("00") + "wb")
                        End If

                    End While
                    ' Sizes exclude the 8-byte header, and non-key frames set the top bit. A
                    ' getSize of 1008 stores 1000 for a key frame and 1000 Or &H80000000
                    ' otherwise.
                    If CType(temp, IIndexable).idxtype <> VFW32.AVIIF_KEYFRAME Then
                        CType(ixList(.getStreamNumber), RIFFix00).addData(New IX01Data(j, DataConverter.uInt2Int(temp.getSize - 8) Or Integer.MinValue))
                    Else
                        CType(ixList(.getStreamNumber), RIFFix00).addData(New IX01Data(j, DataConverter.uInt2Int(temp.getSize - 8)))
                    End If
                End With
            ElseIf temp.isList Then
                rebuildIx00(ixList, CType(temp, RIFFLIST), baseOffset, j + 12)
            ElseIf temp.getRIFFType().Substring(0, 2) = "ix" Then
                ' Old ix chunks are taken out of movi without advancing j, as in rebuildIdx1.
                movi.dataList.RemoveAt(i) : Continue While
            End If
            ' Offsets advance by the size rounded up to even, so 1009 adds 1010.
            j += DataConverter.uInt2Int(temp.getSize + (temp.getSize And 1))
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' Sums segment sizes, padding each running total to even; for example, 1001 and 501 give 1002,
    ''' then 1504.
    ''' </summary>
    Public Overrides Function getFileSize() As Long
        Dim i As Integer, len As Long
        For i = 0 To chunkList.Count - 1
            len += CType(chunkList(i), RIFFAVI).getSize
            If len And 1 Then len += 1L
        Next i
        Return len
    End Function

    ''' <summary>
    ''' Appends an entry for every audio or video chunk with its type, flags, offset and size
    ''' without the 8-byte header. i is ByRef so nested lists continue the same count. A chunk at 4
    ''' with getSize 1008 puts the next at 1012. Other chunks advance i without an entry.
    ''' </summary>
    Private Sub rebuildIdx1(ByVal idx1 As RIFFidx1, ByVal movi As RIFFLIST, ByVal percent As IProgressionViewer, ByRef i As Integer)
        'i.e = location of data  - ( initial i + 8)
        Dim entry As IDX1Data

        i += 12
        Dim j As Integer, temp As IRIFFFormat

        j = 0
        While j < movi.dataList.Count
            temp = CType(movi.dataList(j), IRIFFFormat)
            If temp.isAudioFrame Or temp.isVideoFrame Then
                entry = New IDX1Data
                DataConverter.string2Byte(temp.getRIFFType, entry.chunkType, 0)
                entry.dwFlags = CType(temp, IIndexable).idxtype
                entry.startLocation = i
                entry.length = DataConverter.uInt2Int(temp.getSize - 8)
                idx1.addData(entry)
                i += DataConverter.uInt2Int(temp.getSize + (temp.getSize And 1))
            ElseIf temp.isList Then
                rebuildIdx1(idx1, CType(temp, RIFFLIST), percent, i)
            ElseIf temp.getRIFFType().Substring(0, 2) = "ix" Then
                ' The j -= 1 offsets the j += 1 below so the chunk that moved into this position
                ' is not skipped, and i does not advance for the removed chunk.
                movi.dataList.RemoveAt(j) : j -= 1
            Else
                i += DataConverter.uInt2Int(temp.getSize + (temp.getSize And 1))
            End If
            j += 1
        End While
    End Sub


    Public Overrides Function getFileName() As String
        Return fName
    End Function
    ''' <summary>
    ''' Prefers dmlh, which counts frames across all segments. Otherwise it uses the dwLength of the
    ''' first strh in the first segment, which is the video stream in files this class multiplexes.
    ''' </summary>
    Public Function getTotalVideoFrame() As Integer Implements IVideoFile.getTotalVideoFrame
        If Not CType(findChunk("dmlh"), RIFFdmlh) Is Nothing Then
            Return CType(findChunk("dmlh"), RIFFdmlh).dwFrames
        End If
        Return CType(CType(chunkList.Item(0), RIFFLIST).findChunk("strh"), RIFFstrh).dwLength
    End Function
    ''' <summary>
    ''' Only the first segment is searched; returns Nothing when it has no INFO list.
    ''' </summary>
    Public Function getInfoChunk() As RIFFLIST
        Return CType(CType(chunkList.Item(0), RIFFLIST).findChunk("INFO"), RIFFLIST)
    End Function
    ''' <summary>
    ''' Accepts only "RIFF" with form type "AVI " at offset+8, so a buffer starting with an AVIX
    ''' segment is rejected. The buffer must hold at least offset+12 bytes, since both tests always
    ''' run.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset + 0, 4) = "RIFF" And _
               DataConverter.byte2String(buffer, offset + 8, 4) = "AVI "
    End Function
End Class
