''' <summary>
''' Wraps a 'fmt ' chunk whose body is parsed into a WAVEFORMATEX. length holds the body size, taken
''' either from the size field in the chunk header (readHeader) or from fmt.getSize (first
''' constructor). getSize adds the 8 header bytes. saveChunk writes the id, length, the WAVEFORMATEX
''' bytes and a zero pad byte when length is odd. The reader constructor rebuilds the id and size in
''' front of the body, so readHeader always parses from a full chunk.
''' </summary>
Public Class RIFFfmt
    Implements IRIFFFormat
#Region "Structure variable Members"
    Public waveformat_extended_tag As WAVEFORMATEX

    Public other() As Byte
    ''' <summary>
    ''' Body size only, excluding the 8-byte header and any pad byte.
    ''' </summary>
    Private length As Long
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Creates a <c>RIFF</c> chunk containing the information
    ''' given as member arguments
    ''' </summary>
    ''' <param name="fmt">The <c>WAVEFORMATEX</c> data in a <c>RIFF</c> container </param>
    Public Sub New(ByVal fmt As WAVEFORMATEX)
        length = fmt.getSize
        waveformat_extended_tag = fmt
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Long)
        ' length + 8 bytes: the id, the size field, then the body read from the stream.
        Dim buffer() As Byte = New Byte(length + 7) {}
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeUInt32(buffer, 4, length)
        reader.Read(buffer, 8, CInt(length))
        readHeader(buffer, 0)
        ' The pad byte after an odd body is read and discarded into buffer(0).
        If (length And 1) = 1 Then reader.Read(buffer, 0, 1)
    End Sub
#End Region


#Region "Methods"

    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        ' The id is not checked here; the size field alone decides how many bytes WAVEFORMATEX is
        ' given.
        length = DataConverter.readInt32(buffer, offset + 4)
        waveformat_extended_tag = New WAVEFORMATEX(buffer, offset + 8, length)

    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "fmt "
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        ' getSize - 1 is the last index, and one more slot is added when length is odd. Example:
        ' length 19 gives a buffer of 28 bytes.
        Dim buffer() As Byte = New Byte((getSize() - 1) + (length And 1)) {}
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeUInt32(buffer, 4, length)
        ' Copies waveformat_extended_tag.getSize bytes, which may differ from length if the two
        ' were set from different sources.
        DataConverter.copyBytes(waveformat_extended_tag.getBytes(), 0, buffer, 8, waveformat_extended_tag.getSize)
        If (length And 1) = 1 Then
            buffer(buffer.Length - 1) = 0
        End If
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function

    Public Overrides Function ToString() As String
        Return MyBase.ToString + _
        vbCrLf + waveformat_extended_tag.ToString
    End Function

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return length + 8

    End Function

#End Region
#Region "Classes Functions"

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "fmt "
    End Function

    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
