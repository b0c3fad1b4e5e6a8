' Reads a stream made of an "SShd" header chunk followed by an "SSbd" data chunk, turns the header
' fields into a WAVEFORMATEX, and exposes the data body as one audio stream. The constructor does
' all the parsing, so format and data are filled before getAudioStream runs. getAudioStream
' ignores its index and wraps the same data in a new AudioStream on each call. isThisSupported is
' a shared pre-check on a raw buffer using the same two tags and the same coding value.
Imports System.IO
Imports VB_AVIRead.DataConverter
Public Class PSSAFile
    Implements IAudioFile
    
    Public format As WAVEFORMATEX
    Public data As IStreamData
    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parsePSSAData(data, percent)
    End Sub
    Private Sub parsePSSAData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim offset As Long
        Dim hdr() As Byte
        Dim dataoff As Integer
        offset = 0
        format = New WAVEFORMATEX
        percent.resetPercentage("Parsing ADX data", Color.CadetBlue)
        percent.changePercentage(0, data.getSize())
        hdr = data.getRealData(offset, 8)
        If (byte2String(hdr, 0, 4) <> "SShd") Then
            Throw New Exception("Error in file format")
        End If
        ' The 4 bytes after "SShd" give the header body length; the checks keep hdrLen+16 within
        ' the stream and within Integer range before it sizes the next read.
        Dim hdrLen As Integer = readInt32(hdr, 4)
        If (hdrLen < 16 OrElse hdrLen > Integer.MaxValue - 16 OrElse CLng(hdrLen) + 16 > data.getSize()) Then
            Throw New Exception("Error in file format")
        End If
        dataoff = hdrLen
        ' Data starts after the 8-byte "SShd" chunk header, the hdrLen-byte body and the 8-byte
        ' "SSbd" chunk header, e.g. hdrLen 24 gives dataoff 40.
        dataoff = dataoff + 8 + 8
        ' Reads the header body together with the following "SSbd" chunk header, so that tag sits
        ' at Length-8 and the data length at Length-4.
        hdr = data.getRealData(offset + 8, hdrLen + 8)

        If (byte2String(hdr, hdr.Length - 8, 4) <> "SSbd") Then
            Throw New Exception("Error in file format")
        End If
        ' Header body fields as read here: offset 0 is a coding value that must be 16, offset 4
        ' the sample rate, offset 8 the channel count and offset 12 the per-channel interleave.
        If (readInt32(hdr, 0) <> 16) Then
            Throw New Exception("Error in coding format")
        End If
        format.wFormatTag = 8321
        format.nChannels = readInt32(hdr, 8)
        format.nSamplesPerSec = readInt32(hdr, 4)
        format.nAvgBytesPerSec = (format.nSamplesPerSec * format.nChannels * 8) \ 14
        format.nBlockAlign = format.nChannels * readInt32(hdr, 12)
        format.wBitsPerSamples = 0
        format.cbSize = 0
        format.size = 18
        Me.data = data.getPartialData(dataoff, readInt32(hdr, hdr.Length - 4))

    End Sub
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
        If (byte2String(buffer, offset, 4) <> "SShd") Then Return False
        ' Twelve bytes must exist before the length and coding fields are read; the next check
        ' makes sure the 4-byte "SSbd" tag ending at offset+hdrLen+12 also fits.
        If (CLng(offset) + 12 > buffer.Length) Then Return False
        Dim hdrLen As Integer = readInt32(buffer, offset + 4)
        If (hdrLen < 0 OrElse CLng(offset) + hdrLen + 12 > buffer.Length) Then Return False
        Return (readInt32(buffer, offset + 8) = 16) And (byte2String(buffer, offset + hdrLen + 8, 4) = "SSbd")
    End Function
End Class
