''' <summary>
''' Holds the AVI main header chunk "avih" and converts it between bytes and fields. The layout is
''' an 8-byte chunk tag and length, ten 32-bit fields at offsets 8 to 44, and any trailing bytes,
''' which are kept unchanged in other and written back on save. A header can be filled from a byte
''' buffer or read from a BinaryReader. getSize and saveChunk both count the trailing bytes.
''' </summary>
Public Class RIFFavih
    Implements IRIFFFormat
    Public dwMicroSecPerFrame As Integer
    Public dwMaxBytePerSec As Integer
    Public dwPaddingGranularity As Integer
    Public dwFlags As AVIFlags
    Public dwTotalFrames As Integer
    Public dwInitialFrames As Integer
    Public dwStream As Integer
    Public dwSuggestedBufferSize As Integer
    Public dwWidth As Integer
    Public dwHeight As Integer
    ''' <summary>
    ''' Bytes after the ten fixed fields; a new header starts with 16 zero bytes, so its getSize is
    ''' 64.
    ''' </summary>
    Public other As Byte()

    Public Sub New()
        other = New Byte(15) {}
    End Sub

    Public Sub New(ByVal buffer As Byte(), ByVal offset As Integer)
        Me.New()
        readHeader(buffer, offset)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As IO.BinaryReader, ByVal length As Integer)
        Me.New()
        ' Clamps the requested length to zero or above and, on a seekable stream, to the bytes
        ' left; length 56 with 40 bytes remaining reads 40.
        Dim available As Integer = Math.Max(0, length)
        If reader.BaseStream.CanSeek Then
            available = CInt(Math.Min(CLng(available), Math.Max(0L, reader.BaseStream.Length - reader.BaseStream.Position)))
        End If
        ' Rebuilds the chunk tag and the clamped length in front of the body, so readHeader can
        ' parse it like a chunk held in a buffer.
        Dim tmparray As Byte() = New Byte(available + 7) {}
        DataConverter.string2Byte(getRIFFType(), tmparray, 0)
        DataConverter.writeInt32(tmparray, 4, available)
        reader.Read(tmparray, 8, available)
        readHeader(tmparray, 0)
        ' A chunk of odd length is followed by a pad byte, which is read here and thrown away.
        If (length And 1) = 1 Then
            reader.Read(tmparray, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing unless the tag is avih and the stated length is at least 40. Then the fields
    ''' are read, and other takes length - 40 bytes, cut to what the buffer really holds. Length 56
    ''' gives 16 extra bytes; length 40 gives an empty array.
    ''' </summary>
    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        Dim length As Integer
        If DataConverter.byte2String(buffer, offset, 4) = "avih" Then
            length = DataConverter.readInt32(buffer, offset + 4)
            If length >= 40 Then
                dwMicroSecPerFrame = DataConverter.readInt32(buffer, offset + 8)
                dwMaxBytePerSec = DataConverter.readInt32(buffer, offset + 12)
                dwPaddingGranularity = DataConverter.readInt32(buffer, offset + 16)
                dwFlags = DataConverter.readInt32(buffer, offset + 20)
                dwTotalFrames = DataConverter.readInt32(buffer, offset + 24)
                dwInitialFrames = DataConverter.readInt32(buffer, offset + 28)
                dwStream = DataConverter.readInt32(buffer, offset + 32)
                dwSuggestedBufferSize = DataConverter.readInt32(buffer, offset + 36)
                dwWidth = DataConverter.readInt32(buffer, offset + 40)
                dwHeight = DataConverter.readInt32(buffer, offset + 44)
                Dim extra As Integer = length - 40
                If extra > buffer.Length - offset - 48 Then
                    extra = buffer.Length - offset - 48
                End If
                ReDim other(extra - 1)
                For i As Integer = 0 To other.Length - 1
                    other(i) = buffer(offset + 48 + i)
                Next
            End If
        End If
    End Sub
    
    Public Function getRIFFType() As String Implements AVIRBase.IRIFFFormat.getRIFFType
        Return "avih"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As IO.BinaryReader, ByVal writer As IO.BinaryWriter) Implements AVIRBase.IRIFFFormat.saveChunk

        ' The buffer is getSize rounded up to even, and the length field counts every byte after
        ' the first 8, pad included. So an other of 17 bytes gives a 66-byte buffer with length
        ' 58. reader and percent are not used.
        Dim buffer() As Byte = New Byte(getSize() - 1 + (getSize() And 1)) {}
        Dim i As Integer
        DataConverter.string2Byte(getRIFFType(), buffer, 0)
        DataConverter.writeInt32(buffer, 4, buffer.Length - 8)
        DataConverter.writeInt32(buffer, 8, dwMicroSecPerFrame)
        DataConverter.writeInt32(buffer, 12, dwMaxBytePerSec)
        DataConverter.writeInt32(buffer, 16, dwPaddingGranularity)
        DataConverter.writeInt32(buffer, 20, dwFlags)
        DataConverter.writeInt32(buffer, 24, dwTotalFrames)
        DataConverter.writeInt32(buffer, 28, dwInitialFrames)
        DataConverter.writeInt32(buffer, 32, dwStream)
        DataConverter.writeInt32(buffer, 36, dwSuggestedBufferSize)
        DataConverter.writeInt32(buffer, 40, dwWidth)
        DataConverter.writeInt32(buffer, 44, dwHeight)
        For i = 0 To other.Length - 1
            buffer(i + 48) = other(i)
        Next
        If (getSize() And 1) = 1 Then
            buffer(buffer.Length - 1) = 0
        End If
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function getSize() As Long Implements AVIRBase.IRIFFFormat.getSize
        ' 8 bytes of chunk tag and length plus 40 bytes of fixed fields.
        Return other.Length + 48
    End Function

    ''' <summary>
    ''' A header chunk, so it is neither media data nor a list.
    ''' </summary>
    Public Function isAudioFrame() As Boolean Implements AVIRBase.IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements AVIRBase.IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements AVIRBase.IRIFFFormat.isList
        Return False
    End Function

    Public Overrides Function toString() As String
        Return "AVI Header:" + vbCrLf + _
            "dwMicroSecPerFrame = " + dwMicroSecPerFrame.ToString + vbCrLf + _
            "dwMaxBytePerSec = " + dwMaxBytePerSec.ToString + vbCrLf + _
            "dwPaddingGranularity = " + dwPaddingGranularity.ToString + vbCrLf + _
            "dwflags = " + DataConverter.binaryOut(dwFlags) + vbCrLf + _
            "dwTotalFrames = " + dwTotalFrames.ToString + vbCrLf + _
            "dwInitialFrames = " + dwInitialFrames.ToString + vbCrLf + _
            "dwStream = " + dwStream.ToString + vbCrLf + _
            "dwSuggestedBufferSize = " + dwSuggestedBufferSize.ToString + vbCrLf + _
            "dwWidth = " + dwWidth.ToString + vbCrLf + _
            "dwHeight = " + dwHeight.ToString
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.byte2String(buffer, offset, 4) = "avih")
    End Function

    Public Sub close() Implements AVIRBase.IRIFFFormat.close
        MyBase.Finalize()
    End Sub
End Class
