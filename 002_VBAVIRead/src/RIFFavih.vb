''' <summary>
''' Structure containing the data from the 'avih' chunk
''' </summary>
Public Class RIFFavih
    Implements IRIFFFormat
#Region "Structure variable Members"
    ''' <summary>
    ''' The ten Int32 fields below sit at chunk offsets 8 through 44 in declaration order, right
    ''' after the four-byte 'avih' id and the four-byte size. readHeader and saveChunk both rely on
    ''' that exact order, so reordering or inserting a field shifts every offset after it.
    ''' </summary>
    Public dwMicroSecPerFrame As Int32
    Public dwMaxBytePerSec As Int32
    Public dwPaddingGranularity As Int32
    ''' <summary>
    ''' Stored as AVIFlags but read and written as a plain Int32 through CType and CInt. Bits that
    ''' have no named AVIFlags member still survive a read and save.
    ''' </summary>
    Public dwFlags As AVIFlags
    Public dwTotalFrames As Int32
    Public dwInitialFrames As Int32
    Public dwStream As Int32
    Public dwSuggestedBufferSize As Int32
    Public dwWidth As Int32
    Public dwHeight As Int32
    ''' <summary>
    ''' Holds every body byte past the first 40. Its length alone decides getSize and how many bytes
    ''' saveChunk writes after dwHeight.
    ''' </summary>
    Public other() As Byte

#End Region
#Region "Constructors"
    ''' <summary>
    ''' Default constructor build empty structure
    ''' </summary>
    ''' <remarks>no initialization, so not OK to use...</remarks>
    Public Sub New()
        ' Sixteen zero bytes give a default chunk of 64 bytes (48 + 16). readHeader replaces this
        ' array when it accepts a buffer.
        other = New Byte(15) {}
    End Sub

    ''' <summary>
    ''' Constructor read the 'avih' chunk from the buffer
    ''' </summary>
    ''' <param name="buffer">Byte[] that contains the chunk data</param>
    ''' <param name="offset">The offset in buffer where the chunk should start</param>
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        ' Me.New runs first, so other already exists if readHeader rejects the buffer. On a wrong
        ' id or a bad size, every field stays zero and other keeps its 16 zero bytes.
        Me.New()
        readHeader(buffer, offset)
    End Sub

    ''' <summary>
    ''' Constructor for reading the chunk
    ''' </summary>
    ''' <param name="percent">for a nice interface...</param>
    ''' <param name="reader">A <c>System.IO.BinaryReader</c> to read the data from the file</param>
    ''' <param name="length">How many bytes should be read...</param>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        ' New Byte(length + 7) gives length + 8 bytes. The id and size are written in front of the
        ' body so that readHeader can parse the same layout as a buffer taken from a file.
        Dim buffer() As Byte = New Byte(length + 7) {}
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeInt32(buffer, 4, length)
        reader.Read(buffer, 8, length)
        readHeader(buffer, 0)
        ' RIFF bodies of odd length are followed by one pad byte. The pad is read into buffer(0)
        ' only to advance the stream, after parsing is done. Example: length 57 reads 57 bytes,
        ' then 1.
        If (length And 1) = 1 Then reader.Read(buffer, 0, 1)
    End Sub

#End Region
#Region "Methods"
    ''' <summary>
    ''' Changes nothing unless the id is "avih" and the stored size is at least 40 and fits in the
    ''' bytes left after the 8-byte header.
    ''' </summary>
    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        If DataConverter.byte2String(buffer, offset, 4) = "avih" Then
            Dim sze As Int32
            sze = DataConverter.readInt32(buffer, offset + 4)
            ' Example: offset 0, buffer of 64 bytes, sze 56. The check 56 <= 64 - 0 - 8 passes,
            ' and other later receives the 16 bytes at offsets 48 through 63.
            If sze >= 40 AndAlso sze <= buffer.Length - offset - 8 Then
                dwMicroSecPerFrame = DataConverter.readInt32(buffer, (offset + 8))
                dwMaxBytePerSec = DataConverter.readInt32(buffer, (offset + 12))
                dwPaddingGranularity = DataConverter.readInt32(buffer, (offset + 16))
                dwFlags = CType(DataConverter.readInt32(buffer, (offset + 20)), AVIFlags)
                dwTotalFrames = DataConverter.readInt32(buffer, (offset + 24))
                dwInitialFrames = DataConverter.readInt32(buffer, (offset + 28))
                dwStream = DataConverter.readInt32(buffer, (offset + 32))
                dwSuggestedBufferSize = DataConverter.readInt32(buffer, (offset + 36))
                dwWidth = DataConverter.readInt32(buffer, (offset + 40))
                dwHeight = DataConverter.readInt32(buffer, (offset + 44))
                ' ReDim to sze - 41 yields sze - 40 elements. With sze exactly 40 this is ReDim
                ' other(-1), an empty array, so the copy loop does not run.
                ReDim other(sze - 40 - 1)
                For i As Integer = 0 To other.Length - 1
                    other(i) = buffer(offset + 48 + i)
                Next i
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns the type of RIFF this class represents
    ''' </summary>
    ''' <returns>avih</returns>
    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "avih"
    End Function

    ''' <summary>
    ''' The buffer is getSize bytes plus one pad byte when getSize is odd. The size field is
    ''' buffer.Length - 8, so the pad is counted in it. Example: other of 17 bytes gives getSize 65,
    ''' a buffer of 66 and a size field of 58.
    ''' </summary>
    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer() As Byte = New Byte(getSize() - 1 + (getSize() And 1)) {}
        Dim i As Integer
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeInt32(buffer, 4, (buffer.Length - 8))
        DataConverter.writeInt32(buffer, 8, dwMicroSecPerFrame)
        DataConverter.writeInt32(buffer, 12, dwMaxBytePerSec)
        DataConverter.writeInt32(buffer, 16, dwPaddingGranularity)
        DataConverter.writeInt32(buffer, 20, CInt(dwFlags))
        DataConverter.writeInt32(buffer, 24, dwTotalFrames)
        DataConverter.writeInt32(buffer, 28, dwInitialFrames)
        DataConverter.writeInt32(buffer, 32, dwStream)
        DataConverter.writeInt32(buffer, 36, dwSuggestedBufferSize)
        DataConverter.writeInt32(buffer, 40, dwWidth)
        DataConverter.writeInt32(buffer, 44, dwHeight)
        For i = 0 To other.Length - 1
            buffer(i + 48) = other(i)
        Next i
        ' A new Byte array is already zeroed; this only makes the pad value explicit.
        If (getSize() And 1) = 1 Then
            buffer(buffer.Length - 1) = 0
        End If
        writer.Write(buffer, 0, buffer.Length)

    End Sub

    ''' <summary>
    ''' 8 header bytes plus 40 field bytes plus the extra bytes. The pad byte is not included.
    ''' </summary>
    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return (other.Length) + 48
    End Function

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function

    ''' <summary>
    ''' Flags are shown in binary through DataConverter.binaryOut. The bytes in other are not shown.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "AVI Header:" + vbCrLf + _
            "dwMicroSecPerFrame = " + dwMicroSecPerFrame.ToString + vbCrLf + _
            "dwMaxBytePerSec = " + dwMaxBytePerSec.ToString + vbCrLf + _
            "dwPaddingGranularity = " + dwPaddingGranularity.ToString + vbCrLf + _
            "dwflags = " + DataConverter.binaryOut(CInt(dwFlags)) + vbCrLf + _
            "dwTotalFrames = " + dwTotalFrames.ToString + vbCrLf + _
            "dwInitialFrames = " + dwInitialFrames.ToString + vbCrLf + _
            "dwStream = " + dwStream.ToString + vbCrLf + _
            "dwSuggestedBufferSize = " + dwSuggestedBufferSize.ToString + vbCrLf + _
            "dwWidth = " + dwWidth.ToString + vbCrLf + _
            "dwHeight = " + dwHeight.ToString
    End Function

#End Region
#Region "Static methods"
    ''' <summary>
    ''' Compares only the four id characters at offset; the size that follows is not checked.
    ''' </summary>
    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "avih"

    End Function

#End Region

    ''' <summary>
    ''' Only suppresses finalization of this object; nothing else is released.
    ''' </summary>
    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(Me)
    End Sub

End Class
