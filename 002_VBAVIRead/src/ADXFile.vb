''' <summary>
''' CRI ADX file: &amp;H80 &amp;H00, the big-endian offset of the copyright string, the encoding,
''' frame size, bit depth and channel count bytes, then the big-endian sample rate and sample
''' count. "(c)CRI" ends the header, and the data follows. The stream is handed out undecoded.
''' </summary>
Public Class ADXFile
    Implements IAudioFile

    Public format As WAVEFORMATEX
    Public data As IStreamData
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseADXData(data, percent)
    End Sub
    Private Sub parseADXData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim hdr() As Byte
        Dim dataoff As Integer
        Dim frameSamples As Integer
        format = New WAVEFORMATEX
        percent.resetPercentage("Parsing ADX data", Color.CadetBlue)
        percent.changePercentage(0, data.getSize())
        hdr = data.getRealData(0, 16)
        If (hdr.Length < 16 OrElse hdr(0) <> &H80 OrElse hdr(1) <> 0) Then
            Throw New Exception("Error in file format")
        End If
        ' The field at offset 2 counts the bytes after itself and the two before, so the data
        ' starts 4 bytes later; 28 gives 32 (&H20).
        dataoff = (readMInt16(hdr, 2) And &HFFFF) + 4
        If (dataoff < 22 OrElse dataoff > data.getSize()) Then
            Throw New Exception("Error in file format")
        End If
        If (byte2String(data.getRealData(dataoff - 6, 6), 0, 6) <> "(c)CRI") Then
            Throw New Exception("Error in file format")
        End If
        ' A frame holds a 2-byte scale and then the samples; 18 bytes of 4-bit samples give 32.
        If (hdr(6) = 0 OrElse hdr(5) <= 2 OrElse hdr(7) = 0) Then
            Throw New Exception("Error in coding format")
        End If
        frameSamples = (hdr(5) - 2) * 8 \ hdr(6)
        format.wFormatTag = &H2080
        format.nChannels = hdr(7)
        format.nSamplesPerSec = readMInt32(hdr, 8)
        ' One frame of every channel makes a block: 18 bytes and 2 channels give 36.
        format.nBlockAlign = hdr(5) * format.nChannels
        format.nAvgBytesPerSec = CInt(CLng(format.nSamplesPerSec) * format.nBlockAlign \ frameSamples)
        format.wBitsPerSamples = 0
        format.cbSize = 0
        format.size = 18
        Me.data = data.getPartialData(dataoff, data.getSize() - dataoff)
    End Sub
    ''' <summary>
    ''' The index is ignored, since there is only one stream.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim stm As AudioStream
        Dim list As New ArrayList
        list.Add(data)
        stm = New AudioStream(format, list, False)
        stm.isVBR = False
        Return stm
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        If (CLng(offset) + 4 > buffer.Length) Then Return False
        If (buffer(offset) <> &H80 Or buffer(offset + 1) <> 0) Then Return False
        Dim dataoff As Integer = (readMInt16(buffer, offset + 2) And &HFFFF) + 4
        ' "(c)CRI" must lie inside the buffer, just before the data.
        If (dataoff < 22 OrElse CLng(offset) + dataoff > buffer.Length) Then Return False
        Return byte2String(buffer, offset + dataoff - 6, 6) = "(c)CRI"
    End Function
End Class
