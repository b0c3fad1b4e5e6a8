''' <summary>
''' Holds the video stream format chunk as a BITMAPINFOHEADER plus any trailing bytes, which are
''' kept in others. readHeader runs while the base constructor reads the chunk and splits the
''' payload into these two parts. getSize and saveChunk put them back together in that order, behind
''' an 8-byte tag and length.
''' </summary>
Public Class RIFFstrfvids
    Inherits RIFFstrf

    Public bmpInfoHdr As BITMAPINFOHEADER
    Public others As Byte()

    Public Sub New(ByVal bmpInfoHdr As BITMAPINFOHEADER)
        MyBase.New()
        Me.bmpInfoHdr = New BITMAPINFOHEADER(bmpInfoHdr.getBytes, 0)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        MyBase.New(percent, reader, length)
    End Sub

    Public Overrides Sub readHeader(ByVal buffer As Byte(), ByVal offset As Integer)
        bmpInfoHdr = New BITMAPINFOHEADER(buffer, offset + 8)

        Dim chunkLength As Integer = readInt32(buffer, offset + 4)
        ' Extra bytes are kept only when the declared length exceeds the header size and still
        ' fits in the buffer; otherwise anything past the header is dropped. Example: a 40-byte
        ' header in a chunk of length 44 keeps 4 bytes, so getSize is 52.
        If chunkLength > bmpInfoHdr.getSize() AndAlso chunkLength <= buffer.Length - offset - 8 Then
            others = copyBytes(buffer, offset + bmpInfoHdr.getSize() + 8, chunkLength - bmpInfoHdr.getSize)
        Else
            others = Nothing
        End If
    End Sub

    Public Overrides Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter)
        Dim remainByte As Long = getSize() And 1
        Dim buffer As Byte() = New Byte(CInt(getSize() - 1 + remainByte)) {}

        string2Byte(getRIFFType, buffer, 0)
        ' The stored length leaves out the 8-byte tag and length fields and any pad byte.
        writeInt32(buffer, 4, CInt(getSize) - 8)
        copyBytes(bmpInfoHdr.getBytes, 0, buffer, 8, bmpInfoHdr.getSize)

        If others IsNot Nothing Then copyBytes(others, 0, buffer, 8 + bmpInfoHdr.getSize, others.Length)

        If (bmpInfoHdr.getSize() And 1) = 1 Then buffer(buffer.Length - 1) = 0
        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Overrides Function ToString() As String
        Return MyBase.ToString() + vbCrLf + bmpInfoHdr.ToString
    End Function

    Public Overrides Function getSize() As Long
        If others Is Nothing Then
            Return bmpInfoHdr.getSize + 8
        Else
            Return bmpInfoHdr.getSize + 8 + others.Length
        End If
    End Function

End Class
