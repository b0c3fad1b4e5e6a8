' Reads a raw AC-3 byte stream into a list of frames and a WAVEFORMATEX header, and hands both on
' as one constant-bitrate AudioStream. Two paths do this. The data constructor runs parseAC3Data,
' which stores AC3syncframe objects in frameList for getAudioStream to collect. handleData decodes
' each frame header itself and builds the AudioStream straight from a local list. Both skip
' leading zero bytes, scan byte by byte, jump a whole frame whenever a valid header is found, and
' report progress every 32 frames.
Imports System.Drawing

Public Class AC3File
    Implements IFileHandler
    Implements IAudioFile

    ''' <summary>
    ''' Wave header filled in after parsing; wFormatTag 0 with zero channels means no frame was
    ''' found or parsing was cancelled.
    ''' </summary>
    Public format As WAVEFORMATEX
    Public frameList As ArrayList

    ''' <summary>
    ''' Frame length tables per sample rate, indexed by frmsizecod (0 to 37). handleData doubles an
    ''' entry to get the byte length, so frmsizecod 8 at 48 kHz gives 128 * 2 = 256 bytes.
    ''' Neighbouring even and odd codes differ only at 44.1 kHz.
    ''' </summary>
    Public Shared ReadOnly frameSize32() As Integer = New Integer() {96, 96, 120, 120, 144, 144, 168, 168, 192, 192, 240, 240, 288, 288, 336, 336, 384, 384, 480, 480, 576, 576, 672, 672, 768, 768, 960, 960, 1152, 1152, 1344, 1344, 1536, 1536, 1728, 1728, 1920, 1920}
    Public Shared ReadOnly frameSize44() As Integer = New Integer() {69, 70, 87, 88, 104, 105, 121, 122, 139, 140, 174, 175, 208, 209, 243, 244, 278, 279, 348, 349, 417, 418, 487, 488, 557, 558, 696, 697, 835, 836, 975, 976, 1114, 1115, 1253, 1254, 1393, 1394}
    Public Shared ReadOnly frameSize48() As Integer = New Integer() {64, 64, 80, 80, 96, 96, 112, 112, 128, 128, 160, 160, 192, 192, 224, 224, 256, 256, 320, 320, 384, 384, 448, 448, 512, 512, 640, 640, 768, 768, 896, 896, 1024, 1024, 1152, 1152, 1280, 1280}
    ''' <summary>
    ''' Bit rates in kbit/s, one per pair of frame size codes, so the index is frmsizecod \ 2 (0 to
    ''' 18). Code 8 gives 64, stored as 64 * 1000 \ 8 = 8000 bytes per second.
    ''' </summary>
    Public Shared ReadOnly bitrate() As Integer = New Integer() {32, 40, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384, 448, 512, 576, 640}

    Public Sub New()

    End Sub


    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseAC3Data(data, percent)
    End Sub

    Private Sub parseAC3Data(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim offset As Long = 0
        Dim buffer() As Byte
        Dim ac3 As AC3syncframe
        frameList = New ArrayList
        format = New WAVEFORMATEX
        percent.resetPercentage("Parsing AC3 data", Color.CadetBlue)
        percent.changePercentage(0, data.getSize)
        buffer = data.getRealData(offset, 7)
        'searching for the first frame
        Do While buffer(0) = 0 And offset < data.getSize
            offset = offset + 1
            buffer = data.getRealData(offset, 7)
        Loop

        ' Main scan: at each position the 7 header bytes are tested. A match adds the frame and
        ' jumps past its full length; a miss moves on one byte, so the scan resynchronises after
        ' garbage. Cancelling ends the loop, and the result is then treated as empty.
        Do While offset < data.getSize And Not percent.isCancelled
            buffer = data.getRealData(offset, 7)
            If AC3syncframe.isAC3Frame(buffer, 0) Then
                ac3 = New AC3syncframe(buffer, data, offset)
                frameList.Add(ac3)
                offset = offset + ac3.data.getSize
                'changing every 32th frame
                If frameList.Count Mod 32 = 0 Then
                    percent.changePercentage(offset)
                End If
            Else
                offset = offset + 1
            End If
        Loop

        If frameList.Count = 0 Or percent.isCancelled Then
            format.wFormatTag = 0    '0 = not set
            format.nChannels = 0         'mono=1 stereo=2
            format.nSamplesPerSec = 0
        Else
            ' Only the first frame's header sets the format; later frames are not checked against
            ' it.
            ac3 = frameList.Item(0)
            format.wFormatTag = 8192
            ' acmod gives the full-range channel count: 1 gives 1, 0 or 2 give 2, 3 or 4 give 3, 5
            ' or 6 give 4, and 7 gives 5. An LFE channel adds one, so acmod 7 with lfeon gives 6.
            Select Case ac3.acmod
                Case 1
                    format.nChannels = 1  'mono=1 stereo=2
                Case 0, 2
                    format.nChannels = 2  'mono=1 stereo=2
                Case 3, 4
                    format.nChannels = 3  'mono=1 stereo=2
                Case 5, 6
                    format.nChannels = 4  'mono=1 stereo=2
                Case 7
                    format.nChannels = 5  'mono=1 stereo=2
            End Select
            If ac3.lfeon Then
                format.nChannels = format.nChannels + 1
            End If
            Select Case ac3.fscod
                Case 0
                    format.nSamplesPerSec = 48000
                Case 1
                    format.nSamplesPerSec = 44100
                Case 2
                    format.nSamplesPerSec = 32000
            End Select
            format.nAvgBytesPerSec = (AC3syncframe.bitrate(ac3.frmsizecod \ 2) * 1000) \ 8 'bytes in one secound
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            format.cbSize = 0
            format.size = 18
        End If
    End Sub

    ''' <summary>
    ''' index is ignored, since getAudioStreamCount reports one stream; each stored frame's data is
    ''' gathered into a new list for a constant-bitrate AudioStream.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim ret As ArrayList = New ArrayList()
        For i As Integer = 0 To frameList.Count - 1
            ret.Add(CType(frameList.Item(i), AC3syncframe).data)
        Next
        Dim audioStream As AudioStream = New AudioStream(format, ret, True)
        audioStream.isVBR = False
        Return audioStream
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function

    ''' <summary>
    ''' Quick pre-check: true when the 16-bit value at offset equals the sync word that the header
    ''' test in handleData also requires.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.readInt16(buffer, offset) = 30475)
    End Function

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("Dolby Digital AC-3", "*.AC3")
    End Sub

    ''' <summary>
    ''' Parses without filling the frameList field: a local list of raw frame slices shadows it,
    ''' while the format field is replaced. Returns Nothing if the first non-zero bytes are not a
    ''' sync word, if no frame is found, or on cancel.
    ''' </summary>
    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buffer() As Byte
        Dim crc1 As Integer
        Dim currentFrame As IStreamData
        Dim audioStream As AudioStream
        Dim syncWord As Integer
        Dim fscod As Byte, frmsizecod As Byte, bsid As Byte, bsmod As Byte, acmod As Byte
        Dim lfeon As Boolean

        Dim frameList As ArrayList = New ArrayList
        buffer = New Byte(6) {}
        Dim offset As Long = 0
        frameList = New ArrayList
        format = New WAVEFORMATEX
        data.getRealData(buffer, 0, offset, 7)
        'searching for the first frame
        Do While buffer(0) = 0 And offset < data.getSize
            offset = offset + 1
            data.getRealData(buffer, 0, offset, 7)
        Loop
        If DataConverter.readInt16(buffer, 0) = &H770B Then   ' 30475 = 0x770B
            percent.resetPercentage("Parsing AC3 data", Color.CadetBlue)
            percent.changePercentage(0, data.getSize)
        Else
            Return Nothing
        End If
        While offset < data.getSize And Not percent.isCancelled
            buffer = data.getRealData(offset, 7)
            ' A header counts only if the sync word matches, the two fscod bits are not both set,
            ' and frmsizecod is below 38. This keeps the table lookups in range and ensures one of
            ' the three branches always assigns currentFrame.
            If DataConverter.readInt16(buffer, 0) = &H770B AndAlso (buffer(4) And &HC0) <> &HC0 AndAlso (buffer(4) And &H3F) < frameSize48.Length Then   ' 30475 = 0x770B
                syncWord = DataConverter.readInt16(buffer, 0)
                crc1 = DataConverter.readInt16(buffer, 2)
                ' fscod is the top 2 bits of byte 4 and frmsizecod its low 6; bsid is the top 5
                ' bits of byte 5 and bsmod its low 3; acmod is the top 3 bits of byte 6. For
                ' example, byte 4 = &H48 gives fscod 1 and frmsizecod 8.
                fscod = (buffer(4) And &HC0) \ &H40
                frmsizecod = (buffer(4) And &H3F)
                bsid = (buffer(5) And &HF8) \ 8
                bsmod = (buffer(5) And &H7)
                acmod = (buffer(6) And &HE0) \ &H20


                If fscod = 0 Then
                    currentFrame = data.getPartialData(offset, frameSize48(frmsizecod) * 2)
                ElseIf fscod = 1 Then
                    currentFrame = data.getPartialData(offset, frameSize44(frmsizecod) * 2)
                ElseIf fscod = 2 Then
                    currentFrame = data.getPartialData(offset, frameSize32(frmsizecod) * 2)
                End If
                ' The LFE flag follows acmod after zero, two or four acmod-dependent bits, hence
                ' the masks &H10, &H4 and &H1.
                Select Case acmod
                    Case 0, 1
                        lfeon = (buffer(6) And &H10) <> 0
                    Case 2, 3, 4, 6
                        lfeon = (buffer(6) And &H4) <> 0
                    Case 5, 7
                        lfeon = (buffer(6) And &H1) <> 0
                End Select
                If syncWord <> &H770B Then
                    Return Nothing
                End If
                ' Header values are overwritten on every frame, so the format built below comes
                ' from the last frame found, not the first.
                frameList.Add(currentFrame)
                offset = offset + currentFrame.getSize
                'changing every 32th frame
                If frameList.Count Mod 32 = 0 Then
                    percent.changePercentage(offset)
                End If
            Else
                offset = offset + 1
            End If
        End While
        If frameList.Count = 0 Or percent.isCancelled Then
            format.wFormatTag = 0    '0 = not set
            format.nChannels = 0         'mono=1 stereo=2
            format.nSamplesPerSec = 0
            Return Nothing
        End If
        format.wFormatTag = 8192
        Select Case acmod
            Case 1
                format.nChannels = 1  'mono=1 stereo=2
            Case 0, 2
                format.nChannels = 2  'mono=1 stereo=2
            Case 3, 4
                format.nChannels = 3  'mono=1 stereo=2
            Case 5, 6
                format.nChannels = 4  'mono=1 stereo=2
            Case 7
                format.nChannels = 5  'mono=1 stereo=2
        End Select
        If lfeon Then
            format.nChannels = format.nChannels + 1
        End If
        Select Case fscod
            Case 0
                format.nSamplesPerSec = 48000
            Case 1
                format.nSamplesPerSec = 44100
            Case 2
                format.nSamplesPerSec = 32000
        End Select
        format.nAvgBytesPerSec = (AC3File.bitrate(frmsizecod \ 2) * 1000) \ 8 'bytes in one secound
        format.nBlockAlign = 1
        format.wBitsPerSamples = 0
        format.cbSize = 0
        format.size = 18

        audioStream = New AudioStream(format, frameList, True)
        audioStream.isVBR = False
        Return audioStream
    End Function
End Class
