''' <summary>
''' Holds the audio stream format chunk as a WAVEFORMATEX and writes it back out. Parsing goes
''' through the base constructor, which passes the chunk bytes to readHeader. The length set there
''' drives both getSize and the bytes that saveChunk writes, and saveChunk adds one zero pad byte
''' when length is odd.
''' </summary>
Public Class RIFFstrfauds
    Inherits RIFFstrf

    Public waveformat_extended_tag As WAVEFORMATEX
    Public other As Byte()

    Private length As Integer

    Public Sub New(ByVal waveFormat As WAVEFORMATEX)
        ' Rebuilds the structure from its own bytes, so this chunk does not share the caller's
        ' instance.
        waveformat_extended_tag = New WAVEFORMATEX(waveFormat.getBytes, 0, waveFormat.getSize)
        length = CInt(waveFormat.getSize)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        MyBase.New(percent, reader, length)
    End Sub

    Public Overrides Sub readHeader(ByVal buffer As Byte(), ByVal offset As Integer)
        ' The declared length is clamped to the bytes actually present after the 8-byte tag and
        ' length, so a corrupt value cannot make WAVEFORMATEX read past the buffer.
        length = readInt32(buffer, offset + 4)
        If length < 0 Then
            length = 0
        ElseIf length > buffer.Length - offset - 8 Then
            length = Math.Max(0, buffer.Length - offset - 8)
        End If
        waveformat_extended_tag = New WAVEFORMATEX(buffer, offset + 8, length)
    End Sub

    Public Overrides Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter)
        Dim remainByte As Int32 = length And 1
        ' Example: length 19 gives getSize 27 and a 28-byte buffer whose last byte is the pad; the
        ' length field still says 19.
        Dim buffer As Byte() = New Byte(CInt(getSize - 1 + remainByte)) {}

        string2Byte(getRIFFType, buffer, 0)
        writeInt32(buffer, 4, length)
        copyBytes(waveformat_extended_tag.getBytes, 0, buffer, 8, length)

        If remainByte = 1 Then buffer(buffer.Length - 1) = 0
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Overrides Function ToString() As String
        Return MyBase.ToString() + vbCrLf + waveformat_extended_tag.ToString
    End Function

    Public Overrides Function getSize() As Long
        Return length + 8
    End Function

End Class
