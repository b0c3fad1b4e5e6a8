Imports System
Imports System.IO

''' <summary>
''' Abstract base for stream format chunks, which report the id strf. Subclasses supply readHeader,
''' saveChunk and getSize. The stream constructor reads the payload after the caller has consumed
''' the 8-byte header, rebuilds that header in a buffer, passes it to the subclass's readHeader and
''' then skips the pad byte.
''' </summary>
Public MustInherit Class RIFFstrf
    Implements IRIFFFormat

    Public MustOverride Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
    Public MustOverride Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal writer As BinaryWriter) Implements IRIFFFormat.saveChunk
    Public MustOverride Function getSize() As Long Implements IRIFFFormat.getSize

    Protected Sub New()
    End Sub

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        MyClass.New()

        ' readHeader runs the subclass version before the subclass constructor body has run.
        Me.readHeader(buffer, offset)
    End Sub

    Protected Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal length As Integer)
        ' Buffer holds the 8 rebuilt header bytes plus length payload bytes; getRIFFType supplies
        ' strf as the id.
        Dim buffer(length + 7) As Byte

        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeInt32(buffer, 4, length)

        ' read data from reader

        reader.Read(buffer, 8, length)

        ' read header

        Me.readHeader(buffer, 0)

        ' padding

        If (length And 1) = 1 Then
            ' Consumes the pad byte of an odd-length chunk so the stream is left at the next
            ' header.
            reader.Read(buffer, 0, 1)
        End If

    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strf"
    End Function

    ' is this type.abstract class need not this implementation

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
        ' Case-sensitive match on the four id bytes; RIFFLIST then picks the subclass from the
        ' stream's strh.
        Return DataConverter.byte2String(buffer, offset, 4) = "strf"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
