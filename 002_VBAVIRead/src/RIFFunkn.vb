''' <summary>
''' Chunk of a type not otherwise handled. Only its tag, length and payload position are kept,
''' and saveChunk re-reads the payload from the reader it was read from, also when a file built
''' from streams saves it. That reader must therefore still be open when saving.
''' </summary>
Public Class RIFFunkn
    Implements IRIFFFormat

    Public idxType As Integer
    Public riffType As Byte()
    Private length As Integer

    ''' <summary>
    ''' Stream position where the payload begins, so saveChunk can seek back to it.
    ''' </summary>
    Private filePos As Long
    Private source As System.IO.BinaryReader

    Public Sub New()
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer, ByVal type As Byte())
        MyClass.New()

        riffType = type
        ' The declared length is clamped to the bytes left in the stream, and getSize and
        ' saveChunk use the clamped value.
        Dim available As Long = reader.BaseStream.Length - reader.BaseStream.Position
        If length < 0 Then
            length = 0
        ElseIf length > available Then
            length = CInt(available)
        End If
        Me.length = length
        filePos = reader.BaseStream.Position
        source = reader

        ' The payload is read here only to move the reader past it. The buffer is length+1 bytes,
        ' so the extra pad byte read for an odd length still fits; for example, length 7 reads 8
        ' bytes into an 8-byte buffer.
        Dim buffer As Byte() = New Byte(length) {}
        reader.Read(buffer, 0, length + (length And 1))
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return byte2String(riffType, 0, 4)
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim remainByte As Long = getSize() And 1
        Dim buffer As Byte() = New Byte(CInt(getSize() - 1 + remainByte)) {}

        ' Seeking moves the shared reader, so afterwards its position is the end of this payload,
        ' not where the caller left it.
        source.BaseStream.Seek(filePos, IO.SeekOrigin.Begin)
        copyBytes(riffType, 0, buffer, 0, 4)
        writeInt32(buffer, 4, length)
        source.Read(buffer, 8, length)

        ' An odd size gets one zero byte so the next chunk starts on an even offset; the length
        ' field stays unpadded.
        If (getSize() And 1) <> 0 Then buffer(buffer.Length - 1) = 0
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return length + 8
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
        Return "Unsupported chunk" + vbCrLf + "Size = " + length.ToString + vbCrLf + _
            "Position in original file = " + filePos.ToString
    End Function

    Public Shared Function isThisChunk(ByVal buffer As Byte(), ByVal offset As Integer) As Boolean
        ' Any tag is accepted, so testing this before a more specific chunk type would hide that
        ' type.
        Return True
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
