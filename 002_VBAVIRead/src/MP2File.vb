''' <summary>
''' Scans an IStreamData from its start for back-to-back MP2 frame headers and keeps each frame's
''' MP2frame in frameList, then fills format from the first frame's header. Zero padding is skipped.
''' The scan stops at any other unrecognised bytes, at the end of the data or on cancellation. All
''' parsing happens in New, so format and frameList are ready once it returns. getAudioStream then
''' hands the frame slices, in order, to a single AudioStream.
''' </summary>
Public Class MP2File
    Implements IAudioFile
    Public format As WAVEFORMATEX 'audio format
    Public frameList As ArrayList
    ''' <summary>
    ''' Load a MP2File object from a IStreamData object
    ''' </summary>
    ''' <param name="data">The IStreamData containing MP2 data</param>
    ''' <param name="percent">The object receiving the progress information</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseStreamData(data, percent)
    End Sub
    Private Sub parseStreamData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim offset As Long = 0
        Dim buffer() As Byte = New Byte(4) {}
        Dim frameHead As MP2frame
        Dim frameCount As Integer = 0
        percent.resetPercentage("Loading", Color.CadetBlue)
        percent.changePercentage(0, data.getSize())
        frameList = New ArrayList()
        format = New WAVEFORMATEX()
        ' Each pass peeks five bytes at offset. Zero bytes are skipped five at a time when all
        ' five are zero, otherwise one at a time.
        While offset < data.getSize And Not percent.isCancelled()
            buffer = data.getRealData(offset, buffer.Length)

            If buffer(0) = 0 Then
                If buffer(1) = 0 And buffer(2) = 0 And buffer(3) = 0 And buffer(4) = 0 Then
                    offset += 5
                Else : offset += 1
                End If

            ElseIf MP2frame.isFrameHeader(buffer) Then
                'Loading the frame...
                frameHead = New MP2frame(buffer, data, offset)
                frameList.Add(frameHead)
                ' The next header is expected right after this frame, so offset advances by the
                ' size of the frame's data slice.
                offset += frameHead.data.getSize()

                frameCount += 1
                ' Progress is reported only on every 24th frame.
                If frameCount Mod 24 = 0 Then percent.changePercentage(offset)
            Else : Exit While
            End If
        End While

        ' With no frames or a cancelled scan, format is left empty, with tag 0 and no channels or
        ' sample rate.
        If frameList.Count = 0 Or percent.isCancelled() Then
            format.wFormatTag = 0
            format.nSamplesPerSec = 0
            format.nChannels = 0
        Else
            frameHead = DirectCast(frameList.Item(0), MP2frame)
            'Now we have found the first frame header.
            'Fill in the values in Audio Format
            format.wFormatTag = 80 'formattag 80 = 0x50 = mp2 

            ' Mode 3 gives mono; modes 0 to 2 give stereo.
            Select Case frameHead.mode
                Case 0, 1, 2
                    format.nChannels = 2
                Case 3
                    format.nChannels = 1
            End Select
            Select Case frameHead.sampling_frequency
                Case 0
                    format.nSamplesPerSec = 44100
                Case 1
                    format.nSamplesPerSec = 48000
                Case 2
                    format.nSamplesPerSec = 32000
            End Select
            ' Bytes per second come from the first frame's kbit/s value: index 8 gives 128, so 128
            ' * 1000 \ 8 = 16000.
            format.nAvgBytesPerSec = (MP2frame.bitrateL2(frameHead.bitrate_index) * 1000) \ 8
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0 'unsigned for 8-bit, signed for all other formats.
            ' size 30 is the 18-byte base structure plus the 12 extra bytes counted in cbSize and
            ' written below.
            format.cbSize = 12
            format.size = 30
            format.other = New Byte(11) {}
            DataConverter.writeInt16(format.other, 0, 2) 'wLayer
            DataConverter.writeInt32(format.other, 2, 211712) 'dwFlags
            DataConverter.writeInt32(format.other, 6, 65537) 'dwMode
            DataConverter.writeInt16(format.other, 10, 1) 'wModeExtension

        End If
    End Sub
    ''' <summary>
    ''' The index is ignored. Each frame's data slice is copied into a new list in file order, and
    ''' the stream is marked as constant bitrate.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim frameList As New ArrayList()
        Dim i As Integer
        For i = 0 To Me.frameList.Count - 1
            frameList.Add(DirectCast(Me.frameList.Item(i), MP2frame).data)
        Next
        Dim stm As New AudioStream(format, frameList, True)
        stm.isVBR = False
        getAudioStream = stm
    End Function
    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        getAudioStreamCount = 1
    End Function
    ''' <summary>
    ''' Uses the same header test as MP2frame.isFrameHeader, but at any offset in the buffer.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer As Byte(), ByVal offset As Integer) As Boolean
        isThisSupported = (DataConverter.readInt16(buffer, offset) And &HFEFF) = &HFCFF
    End Function
End Class
