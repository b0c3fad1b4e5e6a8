''' <summary>
''' Video stream-format chunk whose body is a bitmap info header followed by optional extra bytes
''' kept in others. readHeader parses the header at offset + 8 of a chunk image and copies whatever
''' the chunk length covers beyond the header's own size into others. getSize adds both parts to the
''' 8-byte prefix, and saveChunk writes them back in that order.
''' </summary>
Public Class RIFFstrfvids
    Inherits RIFFstrf

    Public bmpInfoHdr As BITMAPINFOHEADER
    Public others() As Byte


    Public Sub New(ByVal bmpInfoHdr As BITMAPINFOHEADER)
        ' Copies the given header through getBytes so later edits to the caller's object do not
        ' reach this chunk; others stays Nothing.
        Me.bmpInfoHdr = New BITMAPINFOHEADER(bmpInfoHdr.getBytes, 0)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As IO.BinaryReader, ByVal length As Integer)
        MyBase.New(percent, reader, length)
    End Sub

    Public Overrides Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.bmpInfoHdr = New BITMAPINFOHEADER(buffer, offset + 8)
        Dim chunkSize As Integer = DataConverter.readInt32(buffer, offset + 4)
        ' For example, a chunk length of 44 with a 40-byte header leaves 4 bytes for others, while
        ' a length below 40 or past the buffer throws.
        If chunkSize < Me.bmpInfoHdr.getSize OrElse chunkSize > buffer.Length - offset - 8 Then
            Throw New System.IO.InvalidDataException("strf chunk size does not match its contents.")
        End If
        If Me.bmpInfoHdr.getSize = DataConverter.readInt32(buffer, offset + 4) Then
            Me.others = Nothing
        Else
            Me.others = DataConverter.copyBytes(buffer, (offset + Me.bmpInfoHdr.getSize + 8), DataConverter.readInt32(buffer, offset + 4) - Me.bmpInfoHdr.getSize)
        End If
    End Sub

    Public Overrides Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter)
        ' Rounds the buffer up to an even size, so a getSize of 49 gives 50 bytes; the last byte
        ' stays zero as the pad.
        Dim buff((Me.getSize + (Me.getSize And 1L)) - 1L) As Byte
        DataConverter.string2Byte(Me.getRIFFType, buff, 0)
        DataConverter.writeInt32(buff, 4, CInt(Me.getSize) - 8)
        DataConverter.copyBytes(Me.bmpInfoHdr.getBytes, 0, buff, 8, Me.bmpInfoHdr.getSize)
        If Not Me.others Is Nothing Then DataConverter.copyBytes(Me.others, 0, buff, 8 + Me.bmpInfoHdr.getSize, Me.others.Length)
        If (Me.bmpInfoHdr.getSize And 1) = 1 Then buff(buff.Length - 1) = 0
        writer.Write(buff, 0, buff.Length)
    End Sub


    Public Overrides Function ToString() As String
        Return MyBase.ToString() & vbCrLf & Me.bmpInfoHdr.ToString
    End Function

    Public Overrides Function getSize() As Long
        If Me.others Is Nothing Then
            Return Me.bmpInfoHdr.getSize + 8
        Else
            Return Me.bmpInfoHdr.getSize + 8 + Me.others.Length
        End If
    End Function
End Class
