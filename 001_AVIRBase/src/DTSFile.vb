''' <summary>
''' Reads a DTS stream by walking sync frames from the first non-zero byte, cutting the data into
''' one chunk per frame, and building a WAVEFORMATEX with tag &amp;H2001 from a frame header. The
''' constructor path keeps DTSsyncframe objects in frameList for AudioStream.initGettingAudio, while
''' handleData parses headers inline and returns an AudioStream of raw frame chunks. Both paths stop
''' at the first position without a valid sync pattern and mark failure or cancellation with tag 0.
''' An unlisted sample-rate code throws instead.
''' </summary>
Public Class DTSFile
    Implements IFileHandler, IAudioFile
    Public format As WAVEFORMATEX
    Public frameList As ArrayList

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Parses at once, so format and frameList are ready when the constructor returns.
    ''' </summary>
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseDTSData(data, percent)
    End Sub


    ''' <summary>
    ''' Fills frameList with one DTSsyncframe per frame and derives format from the first frame's
    ''' header.
    ''' </summary>
    Private Sub parseDTSData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim buffer(15) As Byte
        Dim i As Long = 0
        Dim framehd As DTSsyncframe
        frameList = New ArrayList
        format = New WAVEFORMATEX
        percent.resetPercentage("Parsing DTS data", Color.CadetBlue)
        percent.changePercentage(0, data.getSize())
        buffer = data.getRealData(i, 16)
        ' Skips leading zero bytes one at a time, reading 16 bytes at each position.
        While (buffer(0) = 0 And i < data.getSize)
            i += 1
            buffer = data.getRealData(i, 16)
        End While

        'Parse DTS data and calculate average bitrate
        'byte-based format! Identifying Sync Word
        While (i < data.getSize And (Not percent.isCancelled()))
            buffer = data.getRealData(i, 16)
            If (DTSsyncframe.isDTSFrame(buffer, 0) = 0) Then
                'Error in file format
                Exit While
            End If
            ' The header gives the frame length (fsize + 1), so the next frame is expected right
            ' after this one.
            framehd = New DTSsyncframe(buffer, data, i)
            frameList.Add(framehd)
            i += framehd.data.getSize()
            ' Progress is reported once every 32 frames.
            If (frameList.Count Mod 32 = 0) Then percent.changePercentage(i)
        End While

        ' Tag 0 is the failure marker that AudioStream.initGettingAudio checks before using this
        ' parser.
        If (frameList.Count = 0 Or percent.isCancelled()) Then
            format.wFormatTag = 0
            format.nChannels = 0
            format.nSamplesPerSec = 0
        Else
            framehd = frameList.Item(0)
            format.wFormatTag = &H2001
            ' Channel count from the amode field; codes above 15 leave nChannels unset.
            Select Case (framehd.amode)
                Case 0
                    format.nChannels = 1
                Case 1, 2, 3, 4
                    format.nChannels = 2
                Case 5, 6
                    format.nChannels = 3
                Case 7, 8
                    format.nChannels = 4
                Case 9
                    format.nChannels = 5
                Case 10, 11, 12
                    format.nChannels = 6
                Case 13
                    format.nChannels = 7
                Case 14, 15
                    format.nChannels = 8
            End Select

            ' An lff value of 1 or 2 adds one more channel.
            If (framehd.lff = 1 Or framehd.lff = 2) Then format.nChannels += 1
            ' 1 to 8    SFREQ    Source PCM sample frequency
            '    0      Invalid, not used
            '    1      8 kHz
            '    2      16 kHz
            '    3      32 kHz
            '    4      (invalid, not used)
            '    5      (invalid, not used)
            '    6      11.025 kHz
            '    7      22.05 kHz
            '    8      44.1 kHz
            '    9      (invalid, not used)
            '    10     (invalid, not used)
            '    11     12 kHz
            '    12     24 kHz
            '    13     48 kHz
            '    14     (invalid, not used)
            '    15     (invalid, not used)
            Select Case (framehd.sfreq)
                Case 1
                    format.nSamplesPerSec = 8000
                Case 2
                    format.nSamplesPerSec = 16000
                Case 3
                    format.nSamplesPerSec = 32000
                Case 6
                    format.nSamplesPerSec = 11025
                Case 7
                    format.nSamplesPerSec = 22050
                Case 8
                    format.nSamplesPerSec = 44100
                Case 11
                    format.nSamplesPerSec = 12000
                Case 12
                    format.nSamplesPerSec = 24000
                Case 13
                    format.nSamplesPerSec = 48000
                ' An unlisted code throws, so construction fails instead of returning tag 0.
                Case Else
                    Throw New Exception("SFREQ invalid")
            End Select
            'FSIZE = Total size of current frame, in bytes - 1
            ' 15 to 27  FSIZE    Length, in bytes, of the current frame minus 1
            format.nAvgBytesPerSec = ((format.nSamplesPerSec * (framehd.fsize + 1)) \ (framehd.nblks + 1)) \ 32
            ' A block size of 1 lets byte counts and sizes be divided by nBlockAlign without
            ' change.
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            format.cbSize = 0
            format.size = 12 + 2 + 4
        End If

    End Sub

#Region "IAudioFile-dependent functions"
    ''' <summary>
    ''' Wraps each frame's data chunk in a frame-packed AudioStream; index is not used because there
    ''' is one stream.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim buffer As New ArrayList
        Dim i As Integer
        For i = 0 To frameList.Count - 1
            buffer.Add(DirectCast(frameList.Item(i), DTSsyncframe).data)
        Next
        Dim aud As New AudioStream(format, buffer, True)
        aud.isVBR = False
        Return aud
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function

    ''' <summary>
    ''' Same sync test as DTSsyncframe.isDTSFrame: a 32-bit sync value at offset plus the top six
    ''' bits of the fifth byte set.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.readInt32(buffer, offset) = &H180FE7F And (buffer(offset + 4) And &HFC) = &HFC)
    End Function
#End Region

#Region "Class of IStreamHandler"
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("Digital Threater System(DTS) File", "*.DTS")
    End Sub

    ''' <summary>
    ''' Parses the data and returns a frame-packed AudioStream, or Nothing when no frame is found or
    ''' the user cancels.
    ''' </summary>
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buffer(15) As Byte
        Dim i As Long = 0

        Dim channel_arr, sample_rate, rate As Byte
        Dim fsize As Integer
        Dim frameList As New ArrayList
        format = New WAVEFORMATEX
        Dim lfe As Byte
        Dim nblks As Integer
        Dim ExtAudioID As Byte
        Dim ExtAudio As Byte
        Dim audStm As AudioStream

        ' This overload fills the existing 16-byte buffer in place rather than returning a new
        ' array.
        data.getRealData(buffer, 0, i, 16)
        While (buffer(0) = 0 And i < data.getSize)
            i += 1
            data.getRealData(buffer, 0, i, 16)
        End While

        ' The progress display is reset only when the first non-zero bytes form a frame header.
        If (DataConverter.readInt32(buffer, 0) = &H180FE7F And (buffer(4) And &HFC) = &HFC) Then
            percent.resetPercentage("Parsing DTS data", Color.CadetBlue)
            percent.changePercentage(0, data.getSize())
        End If


        'Parse DTS data and calculate average bitrate
        'byte-based format! Identifying Sync Word
        While (i < data.getSize And (Not percent.isCancelled()))
            data.getRealData(buffer, 0, i, 16)
            If (Not (DataConverter.readInt32(buffer, 0) = &H180FE7F And (buffer(4) And &HFC) = &HFC)) Then
                'Error in file format
                Exit While
            End If

            ' nblks is 7 bits: bit 0 of byte 4 as the top bit, then the upper six bits of byte 5.
            nblks = (buffer(4) And &H1) * 64 + (buffer(5) \ 4)
            ' fsize is 14 bits: the low two bits of byte 5, all of byte 6, then the high nibble of
            ' byte 7.
            fsize = (buffer(5) And &H3) * &H1000 + (buffer(6) * 16) + ((buffer(7) And &HF0) \ 16)
            channel_arr = (buffer(7) And &HF) * 4 + ((buffer(8) And &HC0) \ 64)
            sample_rate = (buffer(8) And &H3C) \ 4
            rate = (buffer(8) And &H3) * 8 + ((buffer(9) And &HE0) \ 32)
            ExtAudioID = (buffer(10) And &HE0) \ 32
            ExtAudio = (buffer(10) And &H10) \ 16
            lfe = (buffer(10) And &H6) \ &H2
            ' Each frame is kept as a partial-data chunk of fsize + 1 bytes, with no header
            ' object.
            frameList.Add(data.getPartialData(i, fsize + 1))
            i += (fsize + 1)
            If (frameList.Count Mod 32 = 0) Then percent.changePercentage(i)
        End While

        ' With no frames, or after a cancel, the handler returns Nothing instead of a stream.
        If (frameList.Count = 0 Or percent.isCancelled()) Then
            format.wFormatTag = 0
            format.nChannels = 0
            format.nSamplesPerSec = 0
            audStm = Nothing
        Else
            ' The header fields are overwritten on every loop pass, so format comes from the last
            ' frame read.
            format.wFormatTag = &H2001
            Select Case (channel_arr)
                Case 0
                    format.nChannels = 1
                Case 1, 2, 3, 4
                    format.nChannels = 2
                Case 5, 6
                    format.nChannels = 3
                Case 7, 8
                    format.nChannels = 4
                Case 9
                    format.nChannels = 5
                Case 10, 11, 12
                    format.nChannels = 6
                Case 13
                    format.nChannels = 7
                Case 14, 15
                    format.nChannels = 8
            End Select

            If (lfe = 1 Or lfe = 2) Then format.nChannels += 1
            ' 1 to 8    SFREQ    Source PCM sample frequency
            '    0      Invalid, not used
            '    1      8 kHz
            '    2      16 kHz
            '    3      32 kHz
            '    4      (invalid, not used)
            '    5      (invalid, not used)
            '    6      11.025 kHz
            '    7      22.05 kHz
            '    8      44.1 kHz
            '    9      (invalid, not used)
            '    10     (invalid, not used)
            '    11     12 kHz
            '    12     24 kHz
            '    13     48 kHz
            '    14     (invalid, not used)
            '    15     (invalid, not used)
            Select Case (sample_rate)
                Case 1
                    format.nSamplesPerSec = 8000
                Case 2
                    format.nSamplesPerSec = 16000
                Case 3
                    format.nSamplesPerSec = 32000
                Case 6
                    format.nSamplesPerSec = 11025
                Case 7
                    format.nSamplesPerSec = 22050
                Case 8
                    format.nSamplesPerSec = 44100
                Case 11
                    format.nSamplesPerSec = 12000
                Case 12
                    format.nSamplesPerSec = 24000
                Case 13
                    format.nSamplesPerSec = 48000
                Case Else
                    Throw New Exception("SFREQ invalid")
            End Select
            'FSIZE = Total size of current frame, in bytes - 1
            ' 15 to 27  FSIZE    Length, in bytes, of the current frame minus 1
            format.nAvgBytesPerSec = ((format.nSamplesPerSec * (fsize + 1)) \ (nblks + 1)) \ 32
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            format.cbSize = 0
            format.size = 12 + 2 + 4
            ' Frame-packed, so getAudioToOffset hands out these chunks as whole frames.
            audStm = New AudioStream(format, frameList, True)
            audStm.isVBR = False
        End If

        Return audStm
    End Function
#End Region

End Class

''' <summary>
''' Decodes the header fields of one DTS frame from its first 11 bytes and keeps the frame's bytes
''' as a chunk of the source data.
''' </summary>
Public Class DTSsyncframe
    Public nblks As Integer
    Public fsize As Integer
    Public amode, sfreq, rate, ext_audio_id, ext_audio, lff As Byte
    Public data As IStreamData

    Public Sub New(ByVal buffer() As Byte, ByVal data As IStreamData, ByVal offset As Long)
        ' A buffer without the sync pattern throws, so callers check isDTSFrame first when
        ' scanning.
        If (DataConverter.readInt32(buffer, 0) <> &H180FE7F) Then
            Throw New Exception("Error in file format")
        End If
        If ((buffer(4) And &HFC) <> &HFC) Then
            Throw New Exception("Error in file format")
        End If
        ' Same bit layout as DTSFile.handleData; amode and lff feed the channel count and sfreq
        ' the sample rate.
        nblks = (buffer(4) And &H1) * 64 + (buffer(5) \ 4)
        fsize = (buffer(5) And &H3) * &H1000 + (buffer(6) * 16) + ((buffer(7) And &HF0) \ 16)
        amode = (buffer(7) And &HF) * 4 + ((buffer(8) And &HC0) \ 64)
        sfreq = (buffer(8) And &H3C) \ 4
        rate = (buffer(8) And &H3) * 8 + ((buffer(9) And &HE0) \ 32)
        ext_audio_id = (buffer(10) And &HE0) \ 32
        ext_audio = (buffer(10) And &H10) \ 16
        lff = (buffer(10) And &H6) \ &H2
        ' The chunk spans fsize + 1 bytes from offset, the whole frame including its header.
        Me.data = data.getPartialData(offset, fsize + 1)
    End Sub

    ''' <summary>
    ''' Needs at least offset + 5 readable bytes in buffer.
    ''' </summary>
    Public Shared Function isDTSFrame(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.readInt32(buffer, offset) = &H180FE7F And (buffer(offset + 4) And &HFC) = &HFC)
    End Function
End Class
