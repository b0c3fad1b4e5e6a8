''' <summary>
''' Holds a stream name chunk as raw bytes in field and converts them to and from a string with
''' byte2String and string2Byte. Parsing goes through readHeader, which copies the payload that
''' follows the 8-byte tag and length. saveChunk writes the same layout back, with a zero pad byte
''' when the payload length is odd.
''' </summary>
Public Class RIFFstrn
    Implements IRIFFFormat


#Region "Data"
    Public field As Byte()
#End Region

#Region "Construct / Destruct"

    Private Sub New()
        ' If readHeader then finds no strn tag, field keeps this single zero byte instead of
        ' Nothing, so getSize and saveChunk still have bytes to work with.
        field = New Byte() {&H0}
    End Sub

    Public Sub New(ByVal name As String)
        chgString(name)
    End Sub

    Public Sub New(ByVal buffer As Byte(), ByVal offset As Integer)
        MyClass.New()
        readHeader(buffer, offset)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        Dim available As Long = reader.BaseStream.Length - reader.BaseStream.Position
        If length < 0 Then
            length = 0
        ElseIf length > available Then
            length = CInt(available)
        End If

        'read header
        Dim buffer(length + 7) As Byte

        string2Byte("strn", buffer, 0)
        writeInt32(buffer, 4, length)
        reader.Read(buffer, 8, length)

        readHeader(buffer, 0)
        If (length And 1) = 1 Then
            reader.Read(buffer, 0, 1)
        End If
    End Sub
#End Region

    Public Sub readHeader(ByVal buffer As Byte(), ByVal offset As Integer)
        If isThisChunk(buffer, offset) Then
            Dim size As Integer = readInt32(buffer, offset + 4)
            ' A negative or oversized declared size is clamped to the bytes after the header, so
            ' copyBytes stays inside the buffer.
            If size < 0 Then
                size = 0
            ElseIf size > buffer.Length - offset - 8 Then
                size = Math.Max(0, buffer.Length - offset - 8)
            End If
            field = copyBytes(buffer, offset + 8, size)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strn"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        ' Example: a 5-byte name gives getSize 13 and a 14-byte buffer, but the length field
        ' written still says 5.
        Dim buffer As Byte() = New Byte(CInt(getSize() - 1 + (getSize() And 1))) {}

        string2Byte(getRIFFType, buffer, 0)
        writeInt32(buffer, 4, field.Length)
        copyBytes(field, 0, buffer, 8, field.Length)
        If (getSize() And 1) = 1 Then buffer(buffer.Length - 1) = 0
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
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
        Return "Stream Name = " + getString()
    End Function

    Public Function getString() As String
        Return byte2String(field, 0, field.Length)
    End Function

    Public Sub chgString(ByVal str As String)
        field = string2Byte(str)
    End Sub

    Public Shared Function isThisChunk(ByVal buffer As Byte(), ByVal offset As Integer) As Boolean
        Return byte2String(buffer, offset, 4) = "strn"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
