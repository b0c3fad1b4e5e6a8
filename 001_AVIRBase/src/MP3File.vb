' Reads a byte stream as consecutive MPEG-1 Layer 3 frames, slicing each frame out of the source
' by the length its header implies, then describes the whole stream in a WAVEFORMATEX and wraps
' the slices in one AudioStream. There are two routes: the data constructor runs parseStreamData
' and a later getAudioStream call builds the stream, while handleData scans and builds in a single
' call. Both routes overwrite the shared frameList and format fields, so getAudioStream reflects
' whichever scan ran last. The scan stops at the end of the data, when the progress viewer reports
' a cancel, or at the first bytes that fail the header checks.
Imports System.Drawing

Public Class MP3File
    Implements IFileHandler
    Implements IAudioFile

    Public format As WAVEFORMATEX
    Public frameList As ArrayList

    ''' <summary>
    ''' Kilobit-per-second rates indexed by the header's 4-bit bitrate field; index 0 is rejected
    ''' below, and index 15 falls outside this 15-entry table and is rejected too.
    ''' </summary>
    Public Shared ReadOnly bitrateL3() As Integer = {0, 32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320}
    ''' <summary>
    ''' Empty instance for use as a file handler; handleData fills frameList and format later.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Scans immediately, so frameList and format are ready before getAudioStream is called.
    ''' </summary>
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseStreamData(data, percent)
    End Sub

    Private Sub parseStreamData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim offset As Long = 0
        ' An upper bound of 4 gives five bytes, but only the first four are decoded.
        Dim buff(4) As Byte
        Dim frameLen As Int32
        Dim samprate As Byte
        Dim chnn As Byte
        Dim protection As Byte
        Dim count As Int32 = 0
        Dim bitrate As Byte
        Dim totLen As Long = 0

        percent.resetPercentage("Reading audio data...", Color.WhiteSmoke)
        percent.changePercentage(0, data.getSize)

        frameList = New ArrayList
        format = New WAVEFORMATEX
        While offset < data.getSize And percent.isCancelled = False
            buff = data.getRealData(offset, buff.Length)
            If isThisSupported(buff, 0) = False Then
                Exit While
            End If

            ' Third header byte: top nibble is the bitrate index, bits 3-2 the sample-rate index,
            ' bit 1 a one-byte addition to 44.1 kHz frames; the fourth byte's top two bits are the
            ' channel mode. Example: &H92 gives index 9 (128 kbps), sample-rate index 0 and bit
            ' value 1.
            bitrate = (buff(2) And &HF0) \ 16
            samprate = (buff(2) And &HC) \ 4
            protection = (buff(2) And &H2) \ 2
            chnn = (buff(3) And &HC0) \ &H40
            ' The table holds no entry for these indexes, so no frame length can be computed and
            ' the scan ends.
            If bitrate = 0 OrElse bitrate >= bitrateL3.Length OrElse samprate > 2 Then
                Exit While
            End If
            ' Frame length in bytes is 144 × kbps ÷ kHz. At 44.1 kHz the quotient isn't whole: 144
            ' × 128 / 44.1 = 417.96, floored to 417, plus the bit gives 418. At 48 kHz, 144 × 128
            ' \ 48 = 384.
            If samprate = 0 Then
                frameLen = (((Math.Floor((144 * bitrateL3(bitrate)) / 44.1))) + protection)
            ElseIf samprate = 1 Then
                frameLen = ((144 * bitrateL3(bitrate)) \ 48)
            ElseIf samprate = 2 Then
                frameLen = ((144 * bitrateL3(bitrate)) \ 32)
            End If
            ' Each frame is kept as a getPartialData slice of data, and the next header is
            ' expected right after it.
            frameList.Add(data.getPartialData(offset, frameLen))
            offset += frameLen
            totLen += frameLen
            count += 1
            ' Progress is sent every 32 frames, so the viewer isn't updated for each frame.
            If (count Mod 32) = 0 Then
                percent.changePercentage(offset)
            End If
        End While

        ' A wFormatTag of 0 marks an empty or cancelled scan; 85 (&H55) is the WAVE tag for MPEG
        ' Layer 3.
        If frameList.Count = 0 Or percent.isCancelled = True Then
            format.wFormatTag = 0
        Else
            format.wFormatTag = 85
            ' Modes 0-2 (stereo, joint stereo, dual channel) give two channels; mode 3 is single
            ' channel.
            Select Case chnn
                Case 0, 1, 2
                    format.nChannels = 2
                Case 3
                    format.nChannels = 1
            End Select
            Select Case samprate
                Case 0
                    format.nSamplesPerSec = 44100
                Case 1
                    format.nSamplesPerSec = 48000
                Case 2
                    format.nSamplesPerSec = 32000
            End Select
            ' Mean frame size times frames per second, at 1152 samples per frame. Example: 100
            ' frames totalling 41800 bytes at 44100 Hz give 41800 × 44100 \ 1152 \ 100 = 16001.
            format.nAvgBytesPerSec = CInt((totLen * format.nSamplesPerSec) \ 1152 \ frameList.Count)
            format.nBlockAlign = 1152
            format.wBitsPerSamples = 0
            ' cbSize counts the 12 extra bytes in other; size 30 is the 18-byte base structure
            ' plus those 12.
            format.cbSize = 12
            format.other = New Byte(11) {}
            ' The extra bytes are filled with fixed values at offsets 0, 2, 6 and 10, covering 2 +
            ' 4 + 4 + 2 = 12 bytes, the same for every file.
            DataConverter.writeInt16(format.other, 0, 1)
            DataConverter.writeInt32(format.other, 2, 2)
            DataConverter.writeInt32(format.other, 6, &H102BC)
            DataConverter.writeInt16(format.other, 10, 0)
            format.size = 30
        End If
    End Sub

    ''' <summary>
    ''' index is ignored, since there is a single stream. frameList must hold at least one frame.
    ''' The stream is marked VBR as soon as any frame's size differs from the first frame's size.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim frames As New ArrayList
        Dim i As Integer = 0
        Dim frameSize As Long
        Dim vbr As Boolean = False
        frameSize = CType(frameList(0), IStreamData).getSize

        While i < frameList.Count
            frames.Add(frameList(i))
            If vbr = False Then
                If CType(frameList(i), IStreamData).getSize <> frameSize Then
                    vbr = True
                End If
            End If
            i += 1
        End While
        Dim aud As New AudioStream(format, frames, True)
        aud.isVBR = vbr
        Return aud
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function

    ''' <summary>
    ''' Masking with &amp;HFEFF leaves one bit free, so exactly two 16-bit values pass: &amp;HFAFF
    ''' and &amp;HFBFF.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.readInt16(buffer, offset) And &HFEFF) = &HFAFF
    End Function

    Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("MPEG-1 Audio Layer 3", "*.MP3")
    End Sub

    ''' <summary>
    ''' Repeats the scan in parseStreamData and the build in getAudioStream in one call, but reads
    ''' each header into the reused buff. It returns Nothing when no frame was found or the scan was
    ''' cancelled, and otherwise returns the AudioStream as the IFile.
    ''' </summary>
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim offset As Long = 0
        Dim buff(4) As Byte
        Dim frameLen As Int32
        Dim samprate As Byte
        Dim chnn As Byte
        Dim protection As Byte
        Dim count As Int32 = 0
        Dim bitrate As Byte
        Dim totLen As Long = 0

        percent.resetPercentage("Reading audio data...", Color.WhiteSmoke)
        percent.changePercentage(0, data.getSize)

        frameList = New ArrayList
        format = New WAVEFORMATEX
        While offset < data.getSize And percent.isCancelled = False
            ' Five bytes must be available, so a header starting within the last four bytes of
            ' data ends the scan.
            If data.getRealData(buff, 0, offset, buff.Length) <> buff.Length Then

                Exit While
            End If
            If (DataConverter.readInt16(buff, 0) And &HFEFF) <> &HFAFF Then

                Exit While  'MPEG-1 Layer 3 ONLY!! 
            End If

            bitrate = (buff(2) And &HF0) \ 16
            samprate = (buff(2) And &HC) \ 4
            protection = (buff(2) And &H2) \ 2
            chnn = (buff(3) And &HC0) \ &H40
            If bitrate = 0 OrElse bitrate >= bitrateL3.Length OrElse samprate > 2 Then
                Exit While
            End If
            If samprate = 0 Then
                frameLen = (((Math.Floor((144 * bitrateL3(bitrate)) / 44.1))) + protection)
            ElseIf samprate = 1 Then
                frameLen = ((144 * bitrateL3(bitrate)) \ 48)
            ElseIf samprate = 2 Then
                frameLen = ((144 * bitrateL3(bitrate)) \ 32)
            End If
            frameList.Add(data.getPartialData(offset, frameLen))
            offset += frameLen
            totLen += frameLen
            count += 1
            If (count Mod 32) = 0 Then
                percent.changePercentage(offset)
            End If
        End While

        ' Returning Nothing tells the caller this data wasn't accepted, while format is still left
        ' with tag 0.
        If frameList.Count = 0 Or percent.isCancelled = True Then
            format.wFormatTag = 0
            Return Nothing
        End If
        format.wFormatTag = 85
        Select Case chnn
            Case 0, 1, 2
                format.nChannels = 2
            Case 3
                format.nChannels = 1
        End Select
        Select Case samprate
            Case 0
                format.nSamplesPerSec = 44100
            Case 1
                format.nSamplesPerSec = 48000
            Case 2
                format.nSamplesPerSec = 32000
        End Select
        format.nAvgBytesPerSec = CInt((totLen * format.nSamplesPerSec) \ 1152 \ frameList.Count)
        format.nBlockAlign = 1152
        format.wBitsPerSamples = 0
        format.cbSize = 12
        format.other = New Byte(11) {}
        DataConverter.writeInt16(format.other, 0, 1)
        DataConverter.writeInt32(format.other, 2, 2)
        DataConverter.writeInt32(format.other, 6, &H102BC)
        DataConverter.writeInt16(format.other, 10, 0)
        format.size = 30

        Dim frames As New ArrayList
        ' count is reused here as the frame index while building the stream.
        count = 0
        Dim frameSize As Long
        Dim vbr As Boolean = False
        frameSize = CType(frameList(0), IStreamData).getSize

        While count < frameList.Count
            frames.Add(frameList(count))
            If vbr = False Then
                If CType(frameList(count), IStreamData).getSize <> frameSize Then
                    vbr = True
                End If
            End If
            count += 1
        End While
        Dim aud As New AudioStream(format, frames, True)
        aud.isVBR = vbr
        Return aud
    End Function

End Class
