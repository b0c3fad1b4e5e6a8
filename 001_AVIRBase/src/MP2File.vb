''' <summary>
''' Reads an MPEG-1 Layer 2 stream by scanning 5-byte windows for frame headers, slicing out each
''' frame by its computed length, and building a WAVEFORMATEX with tag &amp;H50 and a fixed 12-byte
''' extra block. Runs of zero bytes are skipped; the first non-zero bytes that fail the header test
''' end the scan. The constructor path keeps MP2frame objects for AudioStream.initGettingAudio,
''' while handleData returns an AudioStream of raw frame chunks or Nothing.
''' </summary>
Public Class MP2File
    Implements IFileHandler, IAudioFile
    Public format As WAVEFORMATEX
    Public frameList As ArrayList
    ''' <summary>
    ''' Bitrates in kbit/s indexed by bitrate_index; index 0 and 15 are rejected by
    ''' MP2frame.isFrameHeader.
    ''' </summary>
    Public Shared ReadOnly bitrateL2() As Integer = New Integer() {0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384}

    Public Sub New()

    End Sub


    'Constructor: parse MP2 data
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseStreamData(data, percent)
    End Sub

    ''' <summary>
    ''' Fills frameList with MP2frame objects and takes the format from the first one; tag 0 marks
    ''' failure or cancel.
    ''' </summary>
    Private Sub parseStreamData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim i As Long = 0
        Dim buffer As Byte()
        Dim frame As MP2frame
        Dim cnt As Integer = 0
        percent.resetPercentage("Loading", Color.CadetBlue)
        percent.changePercentage(0, data.getSize)
        frameList = New ArrayList
        format = New WAVEFORMATEX
        ReDim buffer(4)
        While (i < data.getSize() And (Not percent.isCancelled()))
            buffer = data.getRealData(i, buffer.Length)
            ' A zero first byte is skipped: five bytes when all five are zero, otherwise one.
            If (buffer(0) = 0) Then
                If (buffer(1) = 0 And buffer(2) = 0 And buffer(3) = 0 And buffer(4) = 0) Then
                    i += 5
                Else
                    i += 1
                End If
            Else
                ' The first non-zero window that is not a header ends parsing, so trailing data
                ' after the frames is ignored.
                If (MP2frame.isFrameHeader(buffer) = True) Then
                    frame = New MP2frame(buffer, data, i)
                    frameList.Add(frame)
                    i = i + frame.data.getSize
                    cnt += 1
                    If (cnt Mod 24 = 0) Then percent.changePercentage(i)
                Else
                    'Get out!!!
                    Exit While
                End If
            End If
        End While

        If (frameList.Count = 0 Or percent.isCancelled()) Then
            format.wFormatTag = 0
            format.nSamplesPerSec = 0
            format.nChannels = 0
        Else
            frame = frameList(0)
            format.wFormatTag = &H50
            ' Mode 3 is counted as one channel, every other mode as two.
            Select Case (frame.mode)
                Case 0, 1, 2
                    format.nChannels = 2
                Case 3
                    format.nChannels = 1
            End Select
            Select Case (frame.sampling_frequency)
                Case 0
                    format.nSamplesPerSec = 44100
                Case 1
                    format.nSamplesPerSec = 48000
                Case 2
                    format.nSamplesPerSec = 32000
            End Select
            ' Bytes per second from the first frame's bitrate, e.g. index 8 gives 128 × 1000 / 8 =
            ' 16000.
            format.nAvgBytesPerSec = (MP2frame.bitrateL2(frame.bitrate_index) * 1000) \ 8
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            ' cbSize 12 matches the 12-byte extra block written below; size counts it too.
            format.cbSize = 12
            format.size = 12 + 4 + 14
            format.other = New Byte(11) {}
            '0x0002, 0x00033700, 0x00010001, 0x0001
            DataConverter.writeInt16(format.other, 0, 2)
            DataConverter.writeInt32(format.other, 2, &H33700)
            DataConverter.writeInt32(format.other, 6, &H10001)
            DataConverter.writeInt16(format.other, 10, 1)
        End If
    End Sub


#Region "IAudioFile-dependent functions"
    ''' <summary>
    ''' Builds a frame-packed AudioStream of each frame's data chunk; index is not used because
    ''' there is one stream.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim buffer As New ArrayList
        Dim i As Integer
        For i = 0 To frameList.Count - 1
            buffer.Add(DirectCast(frameList.Item(i), MP2frame).data)
        Next
        Dim aud As New AudioStream(format, buffer, True)
        aud.isVBR = False
        Return aud
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function

    ''' <summary>
    ''' Applies only the sync-word part of MP2frame.isFrameHeader, without the bitrate and sampling
    ''' range checks.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return ((DataConverter.readInt16(buffer, offset) And &HFEFF) = &HFCFF)
    End Function
#End Region

#Region "IFileHandler-dependent functions"
    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("MPEG-1 Audio Layer 2", "*.MP2")
    End Sub

    ''' <summary>
    ''' Parses frames inline as partial-data chunks and returns a frame-packed AudioStream. Format
    ''' values come from the last header read.
    ''' </summary>
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim i As Long = 0
        Dim buffer(4) As Byte
        Dim bitrate_index As Byte
        Dim sampling_frequency As Byte
        Dim padding_bit As Byte
        Dim channel_mode As Byte

        Dim frameLength As Integer
        Dim vbr As Boolean = False
        Dim cnt As Integer = 0
        Dim frameList As New ArrayList
        format = New WAVEFORMATEX

        While (i < data.getSize() And (Not percent.isCancelled()))
            data.getRealData(buffer, 0, i, 5)
            If (buffer(0) = 0) Then
                If (buffer(1) = 0 And buffer(2) = 0 And buffer(3) = 0 And buffer(4) = 0) Then
                    i += 5
                Else
                    i += 1
                End If
            Else
                If (MP2frame.isFrameHeader(buffer) = True) Then
                    bitrate_index = (buffer(2) And &HF0) \ &H10
                    sampling_frequency = (buffer(2) And &HC) \ &H4
                    padding_bit = (buffer(2) And &H2) \ &H2
                    channel_mode = (buffer(3) And &HC0) \ &H40
                    ' Frame length in bytes, e.g. index 8 at 48 kHz gives 144 × 128 / 48 = 384;
                    ' the padding bit is added only in the 44.1 kHz case.
                    If (sampling_frequency = 0) Then
                        frameLength = Math.Floor(144 * bitrateL2(bitrate_index) / 44.1) + padding_bit
                    ElseIf (sampling_frequency = 1) Then
                        frameLength = (144 * bitrateL2(bitrate_index)) \ 48
                    ElseIf (sampling_frequency = 2) Then
                        frameLength = (144 * bitrateL2(bitrate_index)) \ 32
                    End If
                    frameList.Add(data.getPartialData(i, frameLength))
                    i += frameLength
                    cnt += 1
                    If cnt Mod 24 = 0 Then percent.changePercentage(i)
                Else
                    'Get out!!!
                    Exit While
                End If
            End If
        End While

        ' No frames, or a cancel, returns Nothing after marking the format with tag 0.
        If (frameList.Count = 0 Or percent.isCancelled()) Then
            format.wFormatTag = 0
            format.nSamplesPerSec = 0
            format.nChannels = 0
            Return Nothing
        Else
            format.wFormatTag = &H50
            Select Case (channel_mode)
                Case 0, 1, 2
                    format.nChannels = 2
                Case 3
                    format.nChannels = 1
            End Select
            Select Case (sampling_frequency)
                Case 0
                    format.nSamplesPerSec = 44100
                Case 1
                    format.nSamplesPerSec = 48000
                Case 2
                    format.nSamplesPerSec = 32000
            End Select
            format.nAvgBytesPerSec = (bitrateL2(bitrate_index) * 1000) \ 8
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            format.cbSize = 12
            format.size = 12 + 4 + 14
            format.other = New Byte(11) {}
            '0x0002, 0x00033700, 0x00010001, 0x0001
            DataConverter.writeInt16(format.other, 0, 2)
            DataConverter.writeInt32(format.other, 2, &H33700)
            DataConverter.writeInt32(format.other, 6, &H10001)
            DataConverter.writeInt16(format.other, 10, 1)

            Dim aud As New AudioStream(format, frameList, True)
            aud.isVBR = vbr
            Return aud
        End If
    End Function
#End Region

End Class
