''' <summary>
''' Base for the stream-format chunk. It fixes the chunk type to "strf", answers False to the audio,
''' video and list tests, and leaves reading and writing of the body to subclasses. Both data
''' constructors end by calling readHeader with a buffer that starts at the chunk's type code, so an
''' override always finds the length at offset 4 and the body at offset 8.
''' </summary>
Public MustInherit Class RIFFstrf
    Implements IRIFFFormat

    Public MustOverride Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
    Public MustOverride Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
    Public MustOverride Function getSize() As Long Implements IRIFFFormat.getSize

    Protected Sub New()

    End Sub

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        Me.readHeader(buffer, offset)
    End Sub

    Protected Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        If length < 0 OrElse (reader.BaseStream.CanSeek AndAlso length > reader.BaseStream.Length - reader.BaseStream.Position) Then
            Throw New System.IO.InvalidDataException("strf chunk length is out of range.")
        End If
        ' Holds length + 8 bytes: four for the type code, four for the length, then the body.
        Dim buffer((length + 7)) As Byte
        DataConverter.string2Byte(Me.getRIFFType, buffer, 0)
        DataConverter.writeInt32(buffer, 4, length)
        reader.Read(buffer, 8, length)
        Me.readHeader(buffer, 0)
        ' An odd body, for example 41 bytes, is followed by one pad byte in the file. That byte is
        ' read into the already-parsed buffer only to move the reader past it.
        If (length And 1) = 1 Then reader.Read(buffer, 0, 1)   '奇数のときはパディングを読み飛ばす    
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strf"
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

    Public Overrides Function ToString() As String
        Return "Stream Format"
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "strf"
    End Function

#Region " IDisposable Support "
    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub
#End Region

End Class
