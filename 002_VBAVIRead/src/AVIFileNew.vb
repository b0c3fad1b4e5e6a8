''' -----------------------------------------------------------------------------
''' <summary>
''' AVIFileNew represents AVI files
''' </summary>
''' 
Public Class AVIFileNew
  Implements IDisposable
  Implements IVideoFile
  Implements IAudioFile

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Convert other streams to AVI files
  ''' </summary>
  ''' 
  Public Sub New(ByVal percent As IProgressionViewer, ByVal video As VideoStream, ByVal audioList As AudioStream(), ByVal delay As Integer)
    ' The percent argument is not read by this constructor, and readerList stays empty, so close()
    ' has nothing to release for an instance built from existing streams. infoChunk is left
    ' Nothing until changeInfoChunk is called.
    disposed = False
    Me.video = video
    Me.audioList = New ArrayList
    Dim a As Integer
    ' The caller's array is copied into a fresh ArrayList, so adding or removing audio streams
    ' here does not touch the caller's array. audioList must not be Nothing, since its Length is
    ' read.
    For a = 0 To audioList.Length - 1
      Me.audioList.Add(audioList(a))
    Next
    fileName = "Multiplexed streams.avi"
    readerList = New ArrayList
    audDelay = 0

    ' setAVDelay keeps only zero or negative values, so a positive delay leaves audDelay at the 0
    ' set just above.
    setAVDelay(delay)
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Read the file from file into RIFF elements
  ''' </summary>
  ''' 
  Public Sub New(ByVal fileName As String, ByVal percent As IProgressionViewer)
    MyBase.New()
    disposed = False
    Me.fileName = fileName
    readerList = New ArrayList
    ' The StreamReader's underlying stream is wrapped directly in a BinaryReader. readFile adds
    ' that reader to readerList, so it stays open until close() or Dispose.
    readFile(New IO.BinaryReader(New IO.StreamReader(fileName).BaseStream), percent)
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Constructor to read AVI File from the stream given
  ''' </summary>
  ''' 
  Public Sub New(ByVal reader As IO.BinaryReader, ByVal percent As IProgressionViewer)
    MyBase.New()
    disposed = False
    ' The caller's reader is taken over. readFile closes it when the format is rejected, and
    ' close() or Dispose closes it afterwards.
    fileName = "Untitled.avi"
    readerList = New ArrayList
    readFile(reader, percent)
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Reading actions
  ''' </summary>
  ''' 
  Private Sub readFile(ByVal reader As IO.BinaryReader, ByVal percent As IProgressionViewer)
    Dim sChunk() As Byte
    Dim lastChunk() As Byte
    Dim twelveBytes() As Byte
    ' ReDim with upper bound 11 gives 12 bytes. That is enough for a RIFF header (fourcc, size,
    ' form type) or a LIST header (fourcc, size, list type).
    ReDim twelveBytes(11)
    ReDim lastChunk(11)

    ' Reset before parsing so a reader that finds no vids stream leaves video as Nothing, and
    ' getVideoStreamCount then returns 0.
    video = Nothing
    audioList = New ArrayList
    audDelay = 0

    ' Each frame and audio chunk created below is given this reader together with an offset and
    ' size. The reader is therefore kept in readerList rather than closed at the end of parsing.
    readerList.Add(reader)
    percent.resetPercentage("Loading (Esc to cancel)... ", Color.Violet)

    Try

      percent.changePercentage(reader.BaseStream.Position, reader.BaseStream.Length)

      'Read first 12 bytes to locate the main AVI space
      reader.Read(twelveBytes, 0, 12)
      ' Bytes 0..3 must read "RIFF" and bytes 8..11 "AVI ". Bytes 4..7 hold the RIFF size, which
      ' later bounds the top-level chunk loop.
      If isThisSupported(twelveBytes, 0) = False Then
        reader.Close()
        Throw New Exception("Error in file format (RIFF AVI)")
      End If

      ' The first chunk inside the RIFF must be a LIST whose type, at bytes 8..11, is "hdrl".
      reader.Read(lastChunk, 0, 12)
      If DataConverter.byte2String(lastChunk, 0, 4) <> "LIST" Then
        reader.Close()
        Throw New Exception("Error in file Format (no hdrl)")
      ElseIf DataConverter.byte2String(lastChunk, 8, 4) <> "hdrl" Then
        reader.Close()
        Throw New Exception("Error in file format (not hdrl)")
      End If

      ' Reads an 8-byte chunk header: a four-character id followed by a 32-bit size. Inside hdrl
      ' the first one must be the main header, "avih".
      reader.Read(lastChunk, 0, 8)
      If DataConverter.byte2String(lastChunk, 0, 4) <> "avih" Then
        reader.Close()
        Throw New Exception("Error in file format (avih)")
      End If
      ' The declared avih size is clamped by newChunkBuffer to the bytes left in the stream, so a
      ' corrupt size cannot cause a buffer larger than the file.
      sChunk = newChunkBuffer(reader, CLng(DataConverter.readInt32(lastChunk, 4)))

      reader.Read(sChunk, 0, sChunk.Length)

      'Determine how many stream is available in this file
      Dim a As Integer
      ' The stream count is the 32-bit value at offset 24 of the avih payload.
      Dim streamCount As Integer = DataConverter.readInt32(sChunk, 24)
      ' Each stream needs at least an 8-byte LIST header, so the count cannot exceed the remaining
      ' bytes divided by 8. For example, with 1000 bytes left, at most 125 streams are accepted.
      ' Negative counts are rejected as well.
      If streamCount < 0 Or CLng(streamCount) > (reader.BaseStream.Length - reader.BaseStream.Position) \ 8 Then
        reader.Close()
        Throw New Exception("Error in file format (stream list)")
      End If
      ' A count of zero gives an empty array. The stream loops then do nothing, and the file loads
      ' with no streams.
      Dim streamList(streamCount - 1) As RIFFLIST
      For a = 0 To streamList.Length - 1
        reader.Read(lastChunk, 0, 8)
        If DataConverter.byte2String(lastChunk, 0, 4) <> "LIST" Then
          reader.Close()
          Throw New Exception("Error in file format (stream list)")
        End If
        ' Each stream's LIST is parsed in place by RIFFLIST from the current position, using its
        ' declared size. The code below relies on dataList(0) being the stream header and
        ' dataList(1) the stream format.
        streamList(a) = New RIFFLIST(percent, reader, DataConverter.readInt32(lastChunk, 4), 0)
      Next

      'Search for extra information: audio structure, information, etc. if available
      Dim idx1 As RIFFidx1 = Nothing
      ' Stays 0 unless a "movi" LIST or an idx1 chunk is met. idx1 offsets are resolved against
      ' it, so the movi list must come before idx1 for those offsets to be right.
      Dim moviLocation As Long

      ' Walks the remaining top-level chunks up to the RIFF size plus 4. It also stops early when
      ' an 8-byte header cannot be read in full.
      While reader.BaseStream.Position < DataConverter.readUInt32(twelveBytes, 4) + 4
        If reader.Read(lastChunk, 0, 8) <> 8 Then Exit While

        If DataConverter.byte2String(lastChunk, 0, 4) = "idx1" Then
          idx1 = New RIFFidx1(percent, reader, DataConverter.readInt32(lastChunk, 4))
          ' idx1 offsets may be relative to the "movi" id or absolute in the file, and this turns
          ' either kind into a base for the chunk data. For movi at 2048 with a first entry at 4,
          ' the base becomes 2048-(4-12)=2056, so the data is at 2056+4=2060. With an absolute
          ' first entry at 2052, the base becomes 8 and the data is again at 8+2052=2060.
          moviLocation -= CType(idx1.indexes(0), IDX1Data).startLocation - 12&

        ElseIf DataConverter.byte2String(lastChunk, 0, 4) = "LIST" Then
          ' Peeks at the 4-byte list type, then seeks back. The INFO parser and the skip below
          ' both start from the list type, which their size includes.
          reader.Read(sChunk, 0, 4)
          reader.BaseStream.Seek(-4, IO.SeekOrigin.Current)

          If DataConverter.byte2String(sChunk, 0, 4) = "INFO" Then
            Me.infoChunk = New RIFFLIST(percent, reader, DataConverter.readInt32(lastChunk, 4), 0)

          Else
            If DataConverter.byte2String(sChunk, 0, 4) = "movi" Then
              ' After the seek back, the position is at the "movi" id itself, which is the origin
              ' that the idx1 adjustment above expects.
              moviLocation = reader.BaseStream.Position
            End If
            ' The LIST size counts the 4-byte type plus the body. Seeking forward by that size
            ' from the type lands exactly after the list, without reading the media data.
            reader.BaseStream.Seek(DataConverter.readUInt32(lastChunk, 4), IO.SeekOrigin.Current)
          End If

        ElseIf DataConverter.byte2String(lastChunk, 0, 4) = "JUNK" Then
          ' JUNK padding is read into a clamped buffer only to advance the position. Its contents
          ' are discarded.
          sChunk = newChunkBuffer(reader, CLng(DataConverter.readInt32(lastChunk, 4)))
          reader.Read(sChunk, 0, sChunk.Length)

        Else
          ' Any other top-level chunk is skipped the same way, by reading and discarding its
          ' declared size.
          sChunk = newChunkBuffer(reader, CLng(DataConverter.readInt32(lastChunk, 4)))
          reader.Read(sChunk, 0, sChunk.Length)
        End If
      End While

      'Retrieve stream data
      For a = 0 To streamList.Length - 1
        Dim streamHeader As RIFFstrh = CType(streamList(a).dataList(0), RIFFstrh)

        ' Every "vids" stream assigns video again, so when a file holds several video streams only
        ' the last one is kept.
        If DataConverter.byte2String(streamHeader.strType, 0, 4) = "vids" Then
          video = New VideoStream(streamHeader, CType(streamList(a).dataList(1), RIFFstrfvids))

          ' Entries from index 2 onward are optional: a stream name (strn) and an OpenDML super
          ' index (indx).
          Dim b As Long = 2
          While b < streamList(a).dataList.Count
            Dim listData As IRIFFFormat = CType(streamList(a).dataList(b), IRIFFFormat)
            If listData.getRIFFType = "strn" Then
              video.name = CType(listData, RIFFstrn).getString()

            ElseIf listData.getRIFFType = "indx" Then
              ' When an indx is present, the legacy idx1 is dropped. This affects this stream and
              ' every stream processed after it, so their frames come only from indx entries.
              idx1 = Nothing
              Dim indx As RIFFindx = CType(listData, RIFFindx)
              Dim c As Integer
              For c = 0 To indx.indexes.Count - 1

                ' Each super-index entry gives the file offset and length of a standard index
                ' chunk. That chunk is read in full into sChunk.
                reader.BaseStream.Seek(CType(indx.indexes(c), IndxData).baseOffset, IO.SeekOrigin.Begin)
                sChunk = newChunkBuffer(reader, CType(indx.indexes(c), IndxData).length)
                ' An empty buffer means the offset is at or past the end of the stream, so no
                ' further index chunks are read.
                If sChunk.Length <= 0 Then Exit For
                reader.Read(sChunk, 0, sChunk.Length)

                ' The chunk's own size field, at bytes 4..7, must equal the entry length either
                ' minus the 8-byte header or including it. Any other value is treated as
                ' corruption.
                If DataConverter.readUInt32(sChunk, 4) <> CType(indx.indexes(c), IndxData).length - 8 And DataConverter.readUInt32(sChunk, 4) <> CType(indx.indexes(c), IndxData).length Then
                  reader.Close()
                  Throw New Exception("Error in File Format (indx size not match)")
                End If
                ' The 16-bit value at offset 8 must be 2 and byte 10 must not be 1. That matches
                ' entries of two 32-bit values, which the loop below reads 8 bytes at a time.
                Dim indxType As Integer = DataConverter.readInt16(sChunk, 8)
                If sChunk(10) = 1 Then
                  reader.Close()
                  Throw New Exception("This program don't handle field index yet")
                ElseIf indxType <> 2 Then
                  reader.Close()
                  Throw New Exception("This program don't handle super index chunk")
                End If

                ' The 64-bit base offset at byte 20 is added to each entry's 32-bit offset to get
                ' the absolute file position of the frame data.
                moviLocation = DataConverter.readInt64(sChunk, 20)
                Dim d As Integer
                ' Entries start at byte 32 and run to the end of the buffer, rather than stopping
                ' at an entry count.
                For d = 32 To sChunk.Length - 1 Step 8
                  Dim sizeValue As Integer = DataConverter.readInt32(sChunk, d + 4)
                  ' In a size field the top bit marks a non-key frame. A value of exactly
                  ' &H80000000 (size 0, top bit set) becomes a drop frame. A size of 0 with the
                  ' bit clear adds nothing. Otherwise the masked size is used: &H80001000 gives a
                  ' 4096-byte delta frame, and &H00001000 gives a 4096-byte key frame.
                  If sizeValue = &H80000000 Then
                    video.VideoFrames.Add(New AVIDropFrame)
                  ElseIf sizeValue <> 0 Then
                    video.VideoFrames.Add(New AVIDCFrame(New FileData(reader, moviLocation + DataConverter.readUInt32(sChunk, d), sizeValue And &H7FFFFFFF), (sizeValue And &H80000000) <> &H80000000))
                  End If
                Next
              Next

            End If
            b += 1
          End While

          If idx1 IsNot Nothing Then
            For b = 0 To idx1.indexes.Count - 1
              Dim idx1Index As IDX1Data = CType(idx1.indexes(b), IDX1Data)
              ' Only the last two characters of the chunk id are checked. Every "dc" or "db" chunk
              ' is added to this video, whatever stream number its first two characters carry.
              If DataConverter.byte2String(idx1Index.chunkType, 2, 2) = "dc" Or DataConverter.byte2String(idx1Index.chunkType, 2, 2) = "db" Then
                If idx1Index.length = 0 Then
                  video.VideoFrames.Add(New AVIDropFrame)
                Else
                  ' A frame is a key frame when its AVIIF_KEYFRAME flag is set. The first frame
                  ' added is always marked key, even without the flag.
                  video.VideoFrames.Add(New AVIDCFrame(New FileData(reader, moviLocation + idx1Index.startLocation, idx1Index.length), (idx1Index.dwFlags And VFW32.AVIIF_KEYFRAME) = VFW32.AVIIF_KEYFRAME Or video.VideoFrames.Count = 0))
                End If
              End If
            Next
          End If

        ElseIf DataConverter.byte2String(streamHeader.strType, 0, 4) = "auds" Then
          ' aud collects the audio chunks in file order. The AudioStream built below receives them
          ' as one list.
          Dim aud As ArrayList = New ArrayList
          Dim audioName As String = Nothing
          Dim b As Long = 2
          While b < streamList(a).dataList.Count
            Dim listData As IRIFFFormat = CType(streamList(a).dataList(b), IRIFFFormat)

            If listData.getRIFFType = "strn" Then
              audioName = CType(listData, RIFFstrn).getString()
            ElseIf listData.getRIFFType = "indx" Then
              idx1 = Nothing
              Dim indx As RIFFindx = CType(listData, RIFFindx)
              Dim c As Integer
              For c = 0 To indx.indexes.Count - 1
                reader.BaseStream.Seek(CType(indx.indexes(c), IndxData).baseOffset, IO.SeekOrigin.Begin)
                sChunk = newChunkBuffer(reader, CType(indx.indexes(c), IndxData).length)
                If sChunk.Length <= 0 Then Exit For
                reader.Read(sChunk, 0, sChunk.Length)

                If DataConverter.readUInt32(sChunk, 4) <> CType(indx.indexes(c), IndxData).length - 8 And DataConverter.readUInt32(sChunk, 4) <> CType(indx.indexes(c), IndxData).length Then
                  reader.Close()
                  Throw New Exception("Error in File Format (indx size not match)")
                End If
                Dim indxType As Integer = DataConverter.readInt16(sChunk, 8)
                If sChunk(10) = 1 Then
                  reader.Close()
                  Throw New Exception("This program don't handle field index yet")
                ElseIf indxType <> 2 Then
                  reader.Close()
                  Throw New Exception("This program don't handle super index chunk")
                End If

                moviLocation = DataConverter.readInt64(sChunk, 20)
                Dim d As Integer
                For d = 32 To sChunk.Length - 1 Step 8
                  Dim sizeValue As Integer = DataConverter.readInt32(sChunk, d + 4)
                  ' Unlike video, audio entries are never dropped or skipped. Zero-size entries
                  ' are kept, and the top bit is only masked off.
                  aud.Add(New FileData(reader, moviLocation + DataConverter.readUInt32(sChunk, d), sizeValue And &H7FFFFFFF))
                Next
              Next

            End If
            b += 1
          End While

          If idx1 IsNot Nothing Then
            For b = 0 To idx1.indexes.Count - 1
              'Find the audio list
              Dim idx1Index As IDX1Data = CType(idx1.indexes(b), IDX1Data)

              ' Audio chunks are matched by full id: the stream's two-digit position plus "wb".
              ' For example, the stream at position 1 matches "01wb". That position is the
              ' stream's order in the hdrl list.
              If DataConverter.byte2String(idx1Index.chunkType, 0, 4) = a.ToString("00") & "wb" Then
                aud.Add(New FileData(reader, moviLocation + idx1Index.startLocation, idx1Index.length))
              End If
            Next
          End If

          ' The stream format (dataList(1)) supplies the wave format. The last argument is True
          ' for any format tag other than 1, which is PCM in the WAVE format.
          audioList.Add(New AudioStream(CType(streamList(a).dataList(1), RIFFstrfauds).waveformat_extended_tag, aud, CType(streamList(a).dataList(1), RIFFstrfauds).waveformat_extended_tag.wFormatTag <> 1))
          If audioName IsNot Nothing Then
            ' The name applies to the stream just added, which is always the last item in
            ' audioList.
            CType(audioList(audioList.Count - 1), AudioStream).setName(audioName)
          End If
        End If
      Next

    Catch ex As IO.IOException
      ' Only I/O failures are converted here. Format exceptions thrown above have already closed
      ' the reader, and any other exception passes through unchanged.
      reader.Close()
      Throw New Exception("Error in reading the file")
    End Try

  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Allocate a chunk buffer no larger than the data left in the stream
  ''' </summary>
  ''' 
  Private Shared Function newChunkBuffer(ByVal reader As IO.BinaryReader, ByVal size As Long) As Byte()
    ' A negative remaining count is raised to 0. Both limits then clamp the request: asking for
    ' 5000 bytes with 3000 left gives 3000 bytes, and a negative or zero size gives an empty
    ' array.
    Dim remaining As Long = reader.BaseStream.Length - reader.BaseStream.Position
    If remaining < 0 Then remaining = 0
    If size < 0 Then size = 0
    If size > remaining Then size = remaining
    If size > Integer.MaxValue Then size = Integer.MaxValue
    Dim buffer(CInt(size) - 1) As Byte
    Return buffer
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Save actions
  ''' </summary>
  ''' 
  Public Sub saveAs(ByVal percent As IProgressionViewer, ByVal fileName As String)
    Dim a As Integer
    ' The ArrayList is copied into a typed array because the AVIFile constructor takes an
    ' AudioStream array. The actual writing is done by AVIFile.
    Dim audioList(Me.audioList.Count - 1) As AudioStream
    For a = 0 To Me.audioList.Count - 1
      audioList(a) = CType(Me.audioList(a), AudioStream)
    Next

    Dim avi As AVIFile = New AVIFile(percent, video, audioList, audDelay)
    ' The INFO list read from the source, or set by changeInfoChunk, is carried into the written
    ' file.
    avi.changeInfoChunk(infoChunk)
    avi.saveAs(percent, fileName)
    avi = Nothing

  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Close the file
  ''' </summary>
  ''' 
  Public Sub close()
    ' Walks backwards so RemoveAt never shifts an item that is still to be visited. The list ends
    ' empty.
    Dim a As Integer = readerList.Count
    While a > 0
      a -= 1
      CType(readerList(a), IO.BinaryReader).Close()
      readerList.RemoveAt(a)
    End While
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the video stream always needed by the decoder
  ''' </summary>
  ''' 
  Public Function getVideoStream(ByVal index As Integer) As VideoStream Implements IVideoFile.getVideoStream
    ' At most one video stream is kept, so only index 0 can return it. That value is Nothing when
    ' the file had no video.
    If index = 0 Then
      Return video
    Else
      Return Nothing
    End If
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the number of video stream
  ''' </summary>
  ''' 
  Public Function getVideoStreamCount() As Integer Implements IVideoFile.getVideoStreamCount
    If video Is Nothing Then
      Return 0
    Else
      Return 1
    End If
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the audio Stream
  ''' </summary>
  ''' 
  Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
    ' An index outside 0..Count-1 makes the ArrayList throw ArgumentOutOfRangeException.
    Return audioList(index)
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the number of audio stream
  ''' </summary>
  ''' 
  Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
    Return audioList.Count
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Change the frame rate for this file
  ''' </summary>
  ''' 
  Public Sub changeVideoFrameRate(ByVal rate As Integer, ByVal scale As Integer)
    ' The frame rate is dwRate/dwScale. For example, rate 30000 with scale 1001 gives 29.97 fps.
    video.stmHeader.dwScale = scale
    video.stmHeader.dwRate = rate
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Change the information of this file
  ''' </summary>
  ''' 
  Public Sub changeInfoChunk(ByVal infoChunk As RIFFLIST)
    Me.infoChunk = infoChunk
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Remove consecutive drop frame
  ''' </summary>
  ''' 
  Public Sub removeDrop(ByVal percent As IProgressionViewer, ByVal startpos As Integer, ByVal endPos As Integer)
    ' endPos is clamped to the last frame, so scriptErrorCheck can pass the frame count and cover
    ' the whole list.
    If endPos >= video.VideoFrames.Count Then endPos = video.VideoFrames.Count - 1
    Dim a As Integer = endPos
    Dim frames As ArrayList = New ArrayList

    ' The For loop leaves a equal to startpos, which is where the filtering loop below begins. The
    ' initial value of a set from endPos is overwritten.
    For a = 0 To startpos - 1
      frames.Add(video.VideoFrames(a))
    Next
    While a <= endPos
      ' Only zero-size frames inside startpos..endPos are removed. Frames outside the range,
      ' including drop frames, are copied unchanged.
      If CType(video.VideoFrames(a), IVideoFrame).getFrameDataSize <> 0 Then
        frames.Add(video.VideoFrames(a))
      End If
      a += 1
    End While
    While a < video.VideoFrames.Count
      frames.Add(video.VideoFrames(a))
      a += 1
    End While

    video.VideoFrames = frames
    ' Numbers are refreshed because removing frames shifts every later index.
    recountFrames()
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Insert drop frame
  ''' </summary>
  ''' 
  Public Sub insertDrop(ByVal percent As IProgressionViewer, ByVal startPos As Integer, ByVal endPos As Integer, ByVal rate As Integer)
    Dim a As Integer = endPos
    Dim b As Integer
    ' Inserts rate drop frames after each frame from endPos-1 down to startPos. Working backwards
    ' keeps the lower indexes valid. For frames A B C with startPos 0, endPos 2 and rate 1, the
    ' list becomes A D B D C.
    While a > startPos
      a -= 1
      For b = 0 To rate - 1
        video.VideoFrames.Insert(a + 1, New AVIDropFrame)
      Next
    End While
    recountFrames()
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Error check for inserting drop frame function
  ''' </summary>
  ''' 
  Private Sub scriptErrorCheck(ByVal percent As IProgressionViewer, ByVal scriptFile As ASCFile)
    ' The script's own checks run first. All drop frames are then removed so the comparison uses
    ' the count of real frames only.
    scriptFile.scriptErrorCheck(percent)

    removeDrop(percent, 0, getTotalVideoFrame)
    If (scriptFile.getLastOutputFrame > getTotalVideoFrame) Then
      ' The reported source frame is halved and shown with one decimal.
      Throw New Exception("Error in script content, Source frame = " & (scriptFile.getLastSourceFrame() / 2).ToString("0.0"))
    End If

  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Convert to 119.88 fps
  ''' </summary>
  ''' 
  Public Sub insertDrop120(ByVal percent As IProgressionViewer, ByVal frameDelay As Integer, ByVal scriptFile As ASCFile)
    ' The script list must hold at least one entry, because item 0 is read below.
    scriptErrorCheck(percent, scriptFile)

    Dim scriptList As ArrayList = scriptFile.getScriptList

    percent.resetPercentage("Inserting drop frame ", Color.MediumSlateBlue)
    percent.changePercentage(0, getTotalVideoFrame - 1)

    Dim scriptCount As Integer = 0
    Dim loopCount As Integer = 0
    Dim outputCount As Integer = 0
    Dim dropCount As Integer = 0
    Dim dropOutFrame As Integer = 0
    Dim inputFrameCount As Integer = 0
    Dim audioAlign As Integer = 0

    Dim frameList As ArrayList = New ArrayList
    outputCount = 0

    'First script to process
    Dim scriptToModify As AVIScript = CType(scriptList.Item(0), AVIScript)

    ' Each input frame is appended once. Drop frames are then added around it so the output lines
    ' up with the script targets. outputCount tracks the output length, and each target is
    ' sourceFrame*2+frameDelay-audioAlign.
    While scriptCount <= scriptList.Count And percent.isCancelled = False And inputFrameCount < video.VideoFrames.Count

      frameList.Add(video.VideoFrames(inputFrameCount))
      If inputFrameCount Mod AVIFileNew.frameViewInterval = 0 Then percent.changePercentage(inputFrameCount)

      outputCount += 1

      ' A script takes effect at the input frame equal to its outputFrame plus frameDelay.
      If inputFrameCount = scriptToModify.outputFrame + frameDelay Then
        'Change to the next script
        scriptCount += 1
        Dim currentScript As AVIScript = scriptToModify
        If scriptCount < scriptList.Count Then
          scriptToModify = CType(scriptList.Item(scriptCount), AVIScript)
        Else
          'No more script, so assign it as a last script
          scriptToModify = New AVIScript
          scriptToModify.sourceFrame = 0
          ' The closing sentinel's outputFrame plus frameDelay equals Int32.MaxValue. That never
          ' matches a frame index and does not overflow.
          scriptToModify.outputFrame = Int32.MaxValue - frameDelay
          scriptToModify.sequence = "1"
        End If

        If currentScript.sequence.IndexOf(" ") = -1 Then
          'However, there is only one scripting means: convert only one frame
          dropOutFrame = CInt(currentScript.sequence.Length * 2 / AVIScript.oneCount(currentScript.sequence)) - 1

          'If current frame is "1", then a blank frame need inserting
          If currentScript.sequence = "10010" And (currentScript.sourceFrame <> 0 Or frameDelay > 0) Then
            If currentScript.sourceFrame = 0 Then
              audioAlign += 1
            Else
              frameList.Insert(frameList.Count - 1, New AVIDropFrame)
            End If
            outputCount += 1
            dropCount += 1
          End If

          'Insert Drop Frame Here
          If inputFrameCount = frameDelay - audioAlign Then
            If frameDelay <= dropOutFrame Then
              loopCount = frameDelay
              audioAlign = audioAlign + frameDelay
            Else
              loopCount = dropOutFrame
              audioAlign = audioAlign + dropOutFrame
              ' The shown delay converts the remaining frameDelay-audioAlign frames at 120000/1001
              ' fps into milliseconds. For example, 2 frames show as about 16.68 ms.
              MessageBox.Show("Audio Delay = " & ((frameDelay - audioAlign) * 1001000 / 120000).ToString & "ms")

            End If
          Else
            loopCount = 0
          End If

          While loopCount < dropOutFrame
            frameList.Add(New AVIDropFrame)
            outputCount += 1
            dropCount += 1
            loopCount += 1
          End While

          ' When the next script starts at the following input frame, drops are added until
          ' outputCount reaches that script's target. dropOutFrame is then cleared so no pattern
          ' drops follow.
          If inputFrameCount = scriptToModify.outputFrame + frameDelay - 1 Then
            While outputCount < scriptToModify.sourceFrame * 2 + frameDelay - audioAlign
              frameList.Add(New AVIDropFrame())
              outputCount += 1
              dropCount += 1
            End While
            dropOutFrame = 0
          End If

        ElseIf AVIScript.oneCount(currentScript.sequence.Substring(currentScript.sequence.IndexOf(" ") + 1)) = 0 Then
          'a) the script only drop the frame
          If scriptCount <> scriptList.Count Then
            While outputCount < scriptToModify.sourceFrame * 2 + frameDelay - audioAlign
              frameList.Add(New AVIDropFrame())
              outputCount += 1
              dropCount += 1
            End While
          End If
          dropOutFrame = 0

        ElseIf AVIScript.oneCount(currentScript.sequence.Substring(0, currentScript.sequence.IndexOf(" "))) = 1 Then
          loopCount = 0

          'First drop the frame
          If inputFrameCount <> 0 Then
            While loopCount < currentScript.sequence.IndexOf("1") * 2
              frameList.Insert(frameList.Count - 1, New AVIDropFrame)
              outputCount += 1
              dropCount += 1
              loopCount += 1
            End While
          End If

          'Then change the frame
          While loopCount < currentScript.sequence.IndexOf(" ") * 2 - 1
            frameList.Add(New AVIDropFrame)
            outputCount += 1
            dropCount += 1
            loopCount += 1
          End While
          dropOutFrame = CInt((currentScript.sequence.Length - currentScript.sequence.IndexOf(" ") - 1) * 2 / AVIScript.oneCount(currentScript.sequence.Substring(currentScript.sequence.IndexOf(" ") + 1))) - 1
          If currentScript.sequence.Substring(currentScript.sequence.IndexOf(" ") + 1) = "10010" Then
            frameList.Add(New AVIDropFrame)
            outputCount += 1
            dropCount += 1
          End If

        Else
          'b) frame is changing, in this case: 1 0010
          Throw New Exception("Unknown error of the script file.")
        End If
      Else
        ' Outside a script switch, the frame just before the next script pads to that script's
        ' target. Every other frame gets the current dropOutFrame drops.
        If (inputFrameCount = scriptToModify.outputFrame + frameDelay - 1 And inputFrameCount <> 0) Then
          While outputCount < scriptToModify.sourceFrame * 2 + frameDelay - audioAlign
            frameList.Add(New AVIDropFrame)
            outputCount += 1
            dropCount += 1
          End While
        Else
          loopCount = 0
          While loopCount < dropOutFrame
            frameList.Add(New AVIDropFrame)
            outputCount += 1
            dropCount += 1
            loopCount += 1
          End While
        End If
      End If
      inputFrameCount += 1
    End While

    video.VideoFrames = frameList
    ' The result is played at 120000/1001, about 119.88 fps.
    video.stmHeader.dwRate = 120000
    video.stmHeader.dwScale = 1001

  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Convert from 30 fps to 59.94 fps
  ''' </summary>
  ''' 
  Public Sub insertDrop60(ByVal percent As IProgressionViewer, ByVal frameDelay As Integer, ByVal scriptFile As ASCFile)
    scriptErrorCheck(percent, scriptFile)
    Dim scriptList As ArrayList = scriptFile.getScriptList

    percent.resetPercentage("Inserting drop frame ", Color.MediumSlateBlue)
    percent.changePercentage(0, getTotalVideoFrame - 1)

    Dim scriptCount As Integer = 0
    Dim loopCount As Integer = 0
    Dim inputCount As Integer = 0
    Dim dropCount As Integer = 0
    Dim inputFrameCount As Integer = 0

    Dim frameList As ArrayList = New ArrayList

    Dim executes As Integer = 0

    ' A starting sentinel with pattern "1" adds no drops before the first real script begins.
    Dim scriptToModify As AVIScript = New AVIScript
    scriptToModify.outputFrame = -1
    scriptToModify.sourceFrame = Int32.MinValue
    scriptToModify.sequence = "1"
    Dim nextScriptToModify As AVIScript = CType(scriptList.Item(0), AVIScript)
    scriptCount += 1

    'Loop until all input frame are resized
    While inputFrameCount < video.VideoFrames.Count And percent.isCancelled = False

      frameList.Add(video.VideoFrames(inputFrameCount))

      ' Scripts here are switched by output position (inputCount), not by input frame. The switch
      ' happens at the next script's sourceFrame plus frameDelay.
      If inputCount >= nextScriptToModify.sourceFrame + frameDelay Then
        scriptToModify = nextScriptToModify
        If scriptCount < scriptList.Count Then
          nextScriptToModify = CType(scriptList.Item(scriptCount), AVIScript)
        Else
          nextScriptToModify = New AVIScript
          nextScriptToModify.sourceFrame = Int32.MaxValue - frameDelay
          nextScriptToModify.outputFrame = Int32.MaxValue
          nextScriptToModify.sequence = "1"
          ' At the end of the list, the decrement cancels the increment below, so scriptCount
          ' stays at the list count. The sentinel's sourceFrame plus frameDelay equals
          ' Int32.MaxValue, so it never triggers.
          scriptCount -= 1
        End If
        scriptCount += 1
        ' executes is the current position in the pattern. It carries over between frames and
        ' restarts at 0 only when the script changes.
        executes = 0
      End If

      If inputFrameCount Mod AVIFileNew.frameViewInterval = 0 Then percent.changePercentage(inputFrameCount)

      ' Steps through the pattern, adding one drop per "0" until the next "1". Past the end, it
      ' wraps to just after the space, or to the start when there is no space. With "10", each
      ' frame gets one drop (30 to 60 fps); with "1", it gets none.
      While inputCount < nextScriptToModify.sourceFrame + frameDelay - 1 And inputFrameCount - frameDelay < nextScriptToModify.outputFrame
        executes += 1
        If executes >= scriptToModify.sequence.Length Then executes = scriptToModify.sequence.IndexOf(" ") + 1
        If scriptToModify.sequence(executes) = " " Then executes += 1
        If scriptToModify.sequence(executes) = "1" Then Exit While
        frameList.Add(New AVIDropFrame)
        inputCount += 1
        dropCount += 1
      End While
      ' When the frame before the next script's output frame is appended, drops fill up to
      ' sourceFrame+frameDelay-1. The increment below then reaches the switch value exactly.
      If inputFrameCount - frameDelay + 1 = nextScriptToModify.outputFrame Then
        While inputCount < nextScriptToModify.sourceFrame + frameDelay - 1
          frameList.Add(New AVIDropFrame)
          dropCount += 1
          inputCount += 1
        End While
      End If
      inputCount += 1
      inputFrameCount += 1
    End While

    video.VideoFrames = frameList
    ' The result is played at 60000/1001, about 59.94 fps.
    video.stmHeader.dwRate = 60000
    video.stmHeader.dwScale = 1001
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Recount the frame number after editting
  ''' </summary>
  ''' 
  Public Sub recountFrames()
    ' Each frame's number is set to its current index in the list, walking from the end.
    Dim a As Integer = video.VideoFrames.Count
    While a > 0
      a -= 1
      CType(video.VideoFrames(a), IVideoFrame).setFrameNumber(a)
    End While

  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the title/filename of this file
  ''' </summary>
  ''' 
  Public Function getFileName() As String
    Return fileName
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the total video frames in this file
  ''' </summary>
  ''' 
  Public Function getTotalVideoFrame() As Integer Implements IVideoFile.getTotalVideoFrame
    Return video.VideoFrames.Count
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the Information of this file
  ''' </summary>
  ''' 
  Public Function getInfoChunk() As RIFFLIST
    Return infoChunk
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Set audio delay
  ''' </summary>
  ''' 
  Public Sub setAVDelay(ByVal delay As Integer)
    ' Only zero or negative delays are stored. A positive value leaves the previous delay in
    ' place.
    If delay <= 0 Then
      audDelay = delay
    End If
  End Sub

  Public Function getAVDelay() As Integer
    Return audDelay
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Remove all "not valid" bytes in the video stream
  ''' </summary>
  ''' 
  Public Function removeNVOP() As Boolean
    Dim a As Integer
    Dim byte1(0) As Byte
    ' Looks for a frame of exactly one byte equal to &H7F.
    For a = 0 To video.VideoFrames.Count - 1
      Dim frame As IVideoFrame = CType(video.VideoFrames(a), IVideoFrame)
      If frame.getFrameDataSize = 1 Then
        byte1 = frame.getFrameData.getRealData(0, 1)
        Try
          If byte1(0) = &H7F Then
            ' Only the first match is removed per call, and frame numbers are not recounted. A
            ' False result means a frame was removed; repeated calls that reach True leave no such
            ' frame.
            video.VideoFrames.RemoveAt(a)
            Return False
          End If
        Catch ex As Exception

        End Try
      End If
    Next
    Return True
  End Function


  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Handmade drop frame insertion
  ''' </summary>
  ''' 
  Public Sub insertDrop(ByVal frameNumber As Integer)
    ' The drop frame goes right after frameNumber. Passing Count-1 appends it at the end. Frame
    ' numbers are not refreshed here.
    video.VideoFrames.Insert(frameNumber + 1, New AVIDropFrame)
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get the info of a frame
  ''' </summary>
  ''' 
  Public Function getFrameInfo(ByVal frameNumber As Integer) As String
    Dim frame As IVideoFrame = CType(video.VideoFrames(frameNumber), IVideoFrame)
    Dim retStr As String
    retStr = "Frame Type: "
    ' The key flag is checked first, so a zero-size frame marked key is reported as a key frame.
    ' The result reads like "Frame Type: Delta Frame,        Frame Size = 4096 bytes".
    If frame.isKeyFrame Then
      retStr = retStr + "Key Frame"
    ElseIf frame.getFrameDataSize = 0 Then
      retStr = retStr + "Drop Frame"
    Else
      retStr = retStr + "Delta Frame"
    End If
    retStr = retStr + ",        Frame Size = " + frame.getFrameDataSize.ToString + " bytes"
    Return retStr
  End Function

  ''' <summary>
  ''' frameList holds one letter per frame: "I" for key, "P" for delta, "D" for a zero-size frame.
  ''' The result is 0 on success, 1 when the lengths differ, and 2 on a letter that does not fit the
  ''' frame.
  ''' </summary>
  Public Function forceKey(ByVal frameList() As Byte) As Integer
    Dim a As Integer
    If video.VideoFrames.Count <> frameList.Length Then
      Return 1
    End If

    For a = 0 To frameList.Length - 1
      Dim frame As IVideoFrame = CType(video.VideoFrames(a), IVideoFrame)
      ' A zero-size frame only accepts "D". Its key flag is never changed.
      If frame.getFrameDataSize = 0 Then
        If frameList(a) <> Asc("D") Then
          Return 2
        End If
      Else
        If frameList(a) = Asc("I") Then
          frame.setKeyFrame(True)
        ElseIf frameList(a) = Asc("P") Then
          frame.setKeyFrame(False)
        Else
          ' Frames before the rejected one keep the flags already set in this call.
          Return 2
        End If
      End If
    Next

    Return 0
  End Function

#Region " IDisposable Support "
  ' Do not change or add Overridable to these methods.
  ' Put cleanup code in Dispose(ByVal disposing As Boolean).

  Public Sub Dispose() Implements IDisposable.Dispose
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not disposed Then
      If disposing Then
      End If

      ' Readers are closed before the frame list is emptied.
      close()
      ' The If guards a file that has no video stream.
      Dim a As Integer = If(video Is Nothing, 0, video.VideoFrames.Count)
      While a > 0
        a -= 1
        video.VideoFrames.RemoveAt(a)
      End While

      video = Nothing
    End If
    ' Set after cleanup, so any later call to Dispose does nothing.
    disposed = True
  End Sub

#End Region

  Protected Overridable Sub finalize()

  End Sub

#Region "Static interface"


  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Recognize if this method can open it
  ''' </summary>
  ''' 
  Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
    ' The buffer needs 12 bytes from offset: "RIFF" at offset+0 and "AVI " at offset+8. The 4 size
    ' bytes between them are not checked.
    Return DataConverter.byte2String(buffer, offset + &H0, 4) = "RIFF" And DataConverter.byte2String(buffer, offset + &H8, 4) = "AVI "
  End Function

#End Region

  ''' <summary>
  ''' Holds AudioStream objects in stream order. getAudioStream returns them by position.
  ''' </summary>
  Private audioList As ArrayList
  Private video As VideoStream
  Private fileName As String
  ''' <summary>
  ''' The readers owned by this instance, released by close(). Only the reading constructors add to
  ''' it.
  ''' </summary>
  Private readerList As ArrayList
  ''' <summary>
  ''' The parsed INFO list, or Nothing when the file has none.
  ''' </summary>
  Private infoChunk As RIFFLIST
  ''' <summary>
  ''' Always zero or negative, because setAVDelay and the constructors only store such values.
  ''' </summary>
  Private audDelay As Integer
  Private disposed As Boolean

  ''' <summary>
  ''' 2^9 gives 512, so the progress display is updated once every 512 frames.
  ''' </summary>
  Private Shared ReadOnly frameViewInterval As Integer = 2 ^ 9

End Class


''' -----------------------------------------------------------------------------
''' <summary>
''' Class AVIDCFrame represents a video frame stored in the file
''' </summary>
''' 
Friend Class AVIDCFrame
  Implements IVideoFrame

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Construct an avi frame 
  ''' </summary>
  ''' 
  Public Sub New(ByVal data As IStreamData, ByVal key As Boolean)
    ' The frame keeps a reference to its data, not the bytes. Its size and contents come from the
    ' stream data whenever they are asked for.
    frameData = data
    isKey = key
    ' Starts at 0. recountFrames sets the number to the frame's position in the list.
    frameNum = 0
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Return the reference to the frame data
  ''' </summary>
  ''' 
  Public Function getFrameData() As IStreamData Implements IVideoFrame.getFrameData
    Return frameData
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Return the size of this frame data
  ''' </summary>
  ''' 
  Public Function getFrameDataSize() As Integer Implements IVideoFrame.getFrameDataSize
    ' The stream data's size is converted to Integer. A size of 0 is how other code here tells
    ' drop frames apart.
    Return CInt(frameData.getSize)
  End Function

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' Get and change the frame number represents to this data
  ''' </summary>
  ''' 
  Public Function getFrameNumber() As Integer Implements IVideoFrame.getFrameNumber
    Return frameNum
  End Function
  Public Sub setFrameNumber(ByVal num As Integer) Implements IVideoFrame.setFrameNumber
    frameNum = num
  End Sub

  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' State whether this is a key frame
  ''' </summary>
  ''' 
  Public Function isKeyFrame() As Boolean Implements IVideoFrame.isKeyFrame
    Return isKey
  End Function

  Public Sub setKeyFrame(ByVal isKey As Boolean) Implements IVideoFrame.setKeyFrame
    Me.isKey = isKey
  End Sub

  Protected Overridable Sub finalize()
    frameData = Nothing
    MyBase.Finalize()

  End Sub

  Private frameData As IStreamData
  Private isKey As Boolean
  Private frameNum As Integer


End Class

''' <summary>
''' A frame with NullData that is not a key frame. It is used wherever the code inserts padding
''' frames.
''' </summary>
Friend Class AVIDropFrame
  Inherits AVIDCFrame

  Public Sub New()
    MyBase.New(New NullData, False)
  End Sub
End Class
