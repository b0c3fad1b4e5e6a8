Imports System
Imports System.IO

''' <summary>
''' Holds a text chunk whose four-character id is one of supportedTypes, keeping the id and the raw
''' text bytes. It can be built from a string, copied from another instance, parsed from a byte
''' buffer, or read from a stream after the caller has already consumed the 8-byte chunk header. The
''' stream constructor rebuilds that header in a buffer so that readHeader parses both cases the
''' same way. saveChunk writes id, size, text and a zero pad byte for odd sizes, and ToString maps
''' the id to a display name through the parallel supportedTypes and typeName arrays.
''' </summary>
Public Class RIFFINFO
    Implements IRIFFFormat

    ' must type of BASE OFFS chunk.

    Public riffType As String ' 4bytes
    ''' <summary>
    ''' Text bytes only, without header or pad; their count is the size word that saveChunk writes.
    ''' </summary>
    Public field() As Byte ' nbytes

    ' constructor

    Private Sub New()
        ' Starts empty so getSize and saveChunk still work when readHeader rejects the buffer and
        ' returns early.
        ReDim field(-1)
    End Sub

    ' constructor

    Public Sub New(ByVal info As RIFFINFO)
        riffType = info.riffType
        ' The text is taken from the source with getString and encoded again by chgString.
        chgString(info.getString)
    End Sub

    ' constructor

    Public Sub New(ByVal type As String, ByVal str As String)
        riffType = type
        chgString(str)
    End Sub

    ' constructor

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        ' If the id at offset is not a supported one, the object keeps the empty field and a
        ' riffType of Nothing.
        MyClass.New()
        readHeader(buffer, offset)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal riffType As String, ByVal length As Integer)
        ' Room for the 8-byte header plus the payload: length 5 gives indexes 0 to 12, 13 bytes.
        Dim buffer(length + 7) As Byte

        ' write a name and size

        DataConverter.string2Byte(riffType, buffer, 0)
        ' The caller has already read id and size from the stream, so they are written back here
        ' because readHeader expects a complete chunk in the buffer.
        DataConverter.writeInt32(buffer, 4, length)

        ' read data from reader

        reader.Read(buffer, 8, length)

        ' read header

        Me.readHeader(buffer, 0)

        ' padding

        If (length And 1) = 1 Then
            ' RIFF chunks are padded to an even size; the pad byte of an odd-length chunk is read
            ' and dropped so the stream is left at the next chunk header.
            reader.Read(buffer, 0, 1)
        End If
    End Sub

    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        ' Leaves the fields unchanged when the id is not in supportedTypes.
        If isThisChunk(buffer, offset) = False Then
            Return
        End If

        riffType = DataConverter.byte2String(buffer, offset, 4)

        ' Payload length comes from the size word at offset + 4, and the payload starts right
        ' after the 8-byte header.
        field = DataConverter.copyBytes(buffer, _
                    offset + 8, _
                    DataConverter.readInt32(buffer, offset + 4))
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return riffType
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        ' Upper bound rounds the total up to even: 5 text bytes give getSize 13, bound 13 - 1 + 1
        ' = 13, so 14 bytes with the last one as pad.
        Dim data() As Byte = New Byte(CInt(getSize - 1 + (getSize And 1))) {}

        ' copy a name and size

        DataConverter.string2Byte(getRIFFType, data, 0)
        ' The size word counts only the text bytes, not the header or the pad.
        DataConverter.writeInt32(data, 4, field.Length)

        ' copy the data value

        DataConverter.copyBytes(field, 0, data, 8, field.Length)

        ' padding

        If (getSize And 1) = 1 Then
            data(data.Length - 1) = 0
        End If

        writer.Write(data, 0, data.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' Includes the 8-byte header but not the pad byte; RIFFLIST adds the pad when it sums
        ' sizes.
        Return field.Length + 8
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
        ' The two arrays are parallel, so the index of the id in supportedTypes is the index of
        ' its name in typeName.
        Dim pos As Integer = Array.IndexOf(supportedTypes, getRIFFType)
        Dim typeText As String

        If pos = -1 Then
            typeText = "Unknown"
        Else
            typeText = typeName(pos)
        End If

        Return typeText + " = " + getString()
    End Function

    Public Function getString() As String
        Return DataConverter.byte2String(field, 0, field.Length)
    End Function

    Public Sub chgString(ByVal str As String)
        field = DataConverter.string2Byte(str)
    End Sub

    ''' <summary>
    ''' Must stay in the same order as typeName, entry for entry; both hold 23 items.
    ''' </summary>
    Public Shared ReadOnly supportedTypes() As String = _
                            {"IARL", "IART", "ICMS", "ICMT", "ICOP", _
                             "ICRD", "ICRP", "IDIM", "IDPI", "IENG", _
                             "IGNR", "IKEY", "ILGT", "IMED", "INAM", _
                             "IPLT", "IPRD", "ISBJ", "ISFT", "ISHP", _
                             "ISRC", "ISRF", "ITCH"}

    Public Shared ReadOnly typeName() As String = _
                            {"Archival Location", "Artist", "Commissioned", _
                             "Comments", "Copyright", "Create date", _
                             "Cropped", "Dimension", "Dots Per Inch", _
                             "Engineer", "Genre", "Keyword", "Lightness", _
                             "Medium", "Name", "Palette Setting", "Product", _
                             "Subject", "Software", "Sharpness", _
                             "Source", "Source Form", "Technician"}

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' True only when the four bytes at offset match a listed id exactly; RIFFLIST uses this to
        ' choose this class.
        Return Array.IndexOf(supportedTypes, _
                             DataConverter.byte2String(buffer, offset, 4)) <> -1
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
