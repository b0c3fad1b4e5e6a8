Imports System.IO
''' <summary>
''' Parses consecutive MPEG Layer III frames into byte views plus one WAVEFORMATEX, and exposes one
''' audio stream.
''' </summary>
Public Class MP3File
    Implements IAudioFile
    Public format As WAVEFORMATEX 'the only relevant audio format
    Public frameList As ArrayList 'contains only IStreamData
    ''' <summary>
    ''' Indexed by the 4-bit bitrate field of the header. Index 0 and 15 are rejected before any lookup.
    ''' </summary>
    Public Shared ReadOnly bitrateL3() As Integer = New Integer() {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}
    ''' <summary>
    ''' Creates a MP3File object
    ''' </summary>
    ''' <param name="data">The IStreamData object (file) containing MP3 data</param>
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseStreamData(data, percent)
    End Sub

    Private Sub parseStreamData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim frameLength, frameCount As Integer
        Dim version, sampRate, padding, channelMode As Byte
        Dim bitrate As Long = 0
        Dim offset As Long = 0
        Dim buffer() As Byte = New Byte(4) {}
        frameCount = 0
        percent.resetPercentage("Reading audio data...", Color.WhiteSmoke)
        percent.changePercentage(0, data.getSize())

        frameList = New ArrayList()
        format = New WAVEFORMATEX()
        While (offset < data.getSize And Not percent.isCancelled())
            buffer = data.getRealData(offset, buffer.Length)
            ' The scan stops at the first position that does not start a frame, for example a
            ' trailing tag, and never resyncs.
            If Not isThisSupported(buffer, 0) Then
                'Can't deal with id 01...and ID3v1 tags(checks for leftover)
                Exit While
            End If
            ' version holds the high nibble of byte 2 and is used as the bitrate index.
            version = (buffer(2) And &HF0) \ 16
            sampRate = (buffer(2) And &HC) \ 4
            padding = (buffer(2) And &H2) \ 2
            channelMode = (buffer(3) And &HC0) \ 64
            ' Bitrate index 0 or 15 and sample-rate index 3 give no frame length, so each ends parsing.
            If version = 0 OrElse version >= bitrateL3.Length OrElse sampRate > 2 Then Exit While

            'Why in H³ is it always 44.1 in these calculations..?
            'Shouldn't that be FS/1000??
            If sampRate = 0 Then
                ' At index 9 (128 kbps), floor(144 * 128 / 44.1) = 417, and 418 when the frame is
                ' padded.
                frameLength = Math.Floor(144 * bitrateL3(version) / 44.1) + padding
            ElseIf sampRate = 1 Then
                frameLength = (144 * bitrateL3(version)) \ 48
            ElseIf sampRate = 2 Then
                frameLength = (144 * bitrateL3(version)) \ 32
            End If

            frameList.Add(data.getPartialData(offset, frameLength))
            offset += frameLength
            ' bitrate sums frame bytes. It is a total, not a rate.
            bitrate += frameLength
            frameCount += 1
            If frameCount Mod 32 = 0 Then percent.changePercentage(offset)
        End While
        ' On failure only wFormatTag is reset. The other fields keep their defaults.
        If frameList.Count = 0 Or percent.isCancelled() Then
            format.wFormatTag = 0
            Exit Sub
        End If
        format.wFormatTag = 85 'formattag 85 = 0x55 = mp3 

        ' channelMode and sampRate hold the values of the last frame parsed, not the first.
        Select Case channelMode
            Case 0, 1, 2
                format.nChannels = 2
            Case 3
                format.nChannels = 1
        End Select
        Select Case sampRate
            Case 0
                format.nSamplesPerSec = 44100
            Case 1
                format.nSamplesPerSec = 48000
            Case 2
                format.nSamplesPerSec = 32000
        End Select
        ' Total bytes times samples per second, over 1152 samples per frame, over frame count. For
        ' 100 frames of 417 bytes at 44100 Hz this gives 15963.
        format.nAvgBytesPerSec = ((bitrate * format.nSamplesPerSec \ 1152) \ frameList.Count)
        format.nBlockAlign = 1152
        format.wBitsPerSamples = 0 'unsigned for 8-bit, signed for all other formats.
        format.cbSize = 12
        format.other = New Byte(11) {}
        DataConverter.writeInt16(format.other, 0, 1)
        DataConverter.writeInt32(format.other, 2, 2)
        DataConverter.writeInt32(format.other, 6, 66236)
        DataConverter.writeInt16(format.other, 10, 0)
        format.size = 30
    End Sub

    ''' <summary>
    ''' Gets AudioStream from the MP3File object
    ''' </summary>
    ''' <param name="index">Only the value 0 is acceptable, as this class only has one Audio Stream.</param>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim audioFrames As New ArrayList()
        Dim i As Integer = 0
        Dim length As Long
        ' Item(0) throws when frameList is empty, so at least one frame must have been parsed.
        ' index is not used.
        length = CType(frameList.Item(0), IStreamData).getSize()
        Dim isVBR As Boolean = False
        Dim stm As AudioStream
        'Find the length of the first frame, and try to find a frame with different length.
        For i = 0 To frameList.Count - 1
            audioFrames.Add(frameList(i))
            If isVBR = False Then
                ' Any size different from the first frame marks the stream VBR. Padded frames are
                ' one byte longer, so padding alone does this.
                If CType(frameList.Item(i), IStreamData).getSize() <> length Then isVBR = True
            End If
        Next
        stm = New AudioStream(format, audioFrames, True)
        stm.isVBR = isVBR
        getAudioStream = stm
    End Function
    ''' <summary>
    ''' Counts the number of Audio streams.
    ''' </summary>
    ''' <returns>Always 1</returns>
    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        getAudioStreamCount = 1
    End Function

    ''' <summary>
    ''' Checks to see if the bytes in the array, starting at offset, can be read as a mp3 audio file.
    ''' </summary>
    ''' <param name="buffer">The byte array</param>
    ''' <param name="offset">The offset in the byte array, where the test begins.</param>
    ''' <returns>Returns true if the 2 bytes following the given offset is 0xFFFB</returns>
    Public Shared Function isThisSupported(ByVal buffer As Byte(), ByVal offset As Integer) As Boolean
        ' The cleared mask bit lets both of its values pass.
        isThisSupported = (DataConverter.readInt16(buffer, offset) And &HFEFF) = &HFAFF
    End Function
End Class
