''' <summary>
''' Defines small RIFF chunks: a chapter list (SMCH) and fixed-size chunks for colour (strc), delay
''' (strd) and crop plus aspect ratio (vpar). Each implements IRIFFFormat with a four-character
''' type, a getSize that counts the 8-byte header plus the body, and a saveChunk that writes the
''' whole chunk from fields held in memory. strc, strd and vpar can be built from values, parsed
''' from a buffer through readHeader, which changes nothing unless the four-character code matches,
''' or read from a stream. The stream constructor expects the reader at the chunk body: it rebuilds
''' the header in a local buffer, reads as much body as fits, skips the rest and consumes the pad
''' byte of an odd-sized chunk. SMCH is built only from a chapter list and is serialized at once.
''' </summary>
Public Class RIFFSMCH
    Implements IRIFFFormat

    ''' <summary>
    ''' Builds the entire chunk into data. Layout: "SMCH", size, chapter count, then for each
    ''' chapter a frame number and the offset of its name, then the names. Offsets count from byte
    ''' 8, where the count field sits.
    ''' </summary>
    Public Sub New(ByVal chapList As Collections.ArrayList)
        Dim chapstr(chapList.Count - 1)() As Byte
        Dim chap As Chapter
        Dim i As Integer = 0
        Dim size As Integer = 0

        For i = 0 To chapList.Count - 1
            chap = chapList(i)
            ' Each name takes a 2-byte &HFEFF marker, 2 bytes per character and a 2-byte zero
            ' terminator, so "Intro" needs 14 bytes.
            ReDim chapstr(i)(chap.name.Length * 2 + 3)
            DataConverter.writeInt16(chapstr(i), 0, &HFEFF)
            DataConverter.uString2Byte(chapstr(i), 2, chap.name)
            DataConverter.writeInt16(chapstr(i), chap.name.Length * 2 + 2, 0)
            size += chapstr(i).Length
        Next

        If (size And 1) = 1 Then
            ' ReDim takes the upper bound, so the even case gives size + 8*count + 12 bytes: 8 for
            ' the header, 4 for the count, 8*count for the table, then the names.
            ReDim data(size + chapList.Count * 8 + 12)
        Else
            ReDim data(size + chapList.Count * 8 + 11)
        End If

        DataConverter.string2Byte("SMCH", data, 0)
        ' The size field excludes the 8-byte header.
        DataConverter.writeInt32(data, 4, size + chapList.Count * 8 + 4)
        DataConverter.writeInt32(data, 8, chapList.Count)
        i = 0
        ' Example: chapters "A" and "BC" give names of 6 and 8 bytes and size 14. That makes a
        ' 42-byte array with size field 34, and name offsets 20 and 26 from byte 8, so the names
        ' sit at 28 and 34.
        size = chapList.Count * 8 + 4
        While i < chapList.Count
            chap = chapList(i)
            DataConverter.writeInt32(data, 12 + i * 8, chap.frameNo)
            DataConverter.writeInt32(data, 16 + i * 8, size)
            size += chapstr(i).Length
            i += 1
        End While
        i = 0
        size = chapList.Count * 8 + 12
        While i < chapList.Count
            DataConverter.copyBytes(chapstr(i), 0, data, size, chapstr(i).Length)
            size += chapstr(i).Length
            i += 1
        End While

    End Sub

    Private length As Integer
    Private filePos As Long
    Private data() As Byte

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "SMCH"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        ' Writes the prebuilt bytes, the same count that getSize reports.
        writer.Write(data, 0, data.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' Includes the 8-byte header and any pad byte.
        Return data.Length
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
        Return "Chapter Chunk" + vbCrLf + "Size = " + data.Length.ToString
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        If DataConverter.byte2String(buffer, offset, 4) = "SMCH" Then Return True
        Return False
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class

Public Class RIFFstrc
    Implements IRIFFFormat

    ''' <summary>
    ''' Four single-byte colour parameters, stored in body bytes 0-3 in this order.
    ''' </summary>
    Public ccYUV As Byte
    Public ccTransfer As Byte
    Public ccCoord As Byte
    Public ccFieldOrder As Byte

    ''' <summary>
    ''' Default used by the buffer constructor, so the fields stay zero when the code at the offset
    ''' does not match.
    ''' </summary>
    Private Sub New()
        Me.ccYUV = 0
        Me.ccTransfer = 0
        Me.ccCoord = 0
        Me.ccFieldOrder = 0
    End Sub

    Public Sub New(ByVal yuv As Byte, ByVal transfer As Byte, ByVal coord As Byte, ByVal fieldOrder As Byte)
        chgColor(yuv, transfer, coord, fieldOrder)
    End Sub

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        readHeader(buffer, offset)
    End Sub

    ''' <summary>
    ''' length is the body size. buf has room for the header plus 4 body bytes.
    ''' </summary>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        Dim buf(11) As Byte
        DataConverter.string2Byte("strc", buf, 0)
        DataConverter.writeInt32(buf, 4, length)
        readChunkBody(reader, buf, length)
        readHeader(buf, 0)
        ' RIFF bodies are padded to an even size, so an odd length leaves one pad byte to consume.
        If (length And 1) = 1 Then reader.Read(buf, 0, 1)
    End Sub

    Private Shared Sub readChunkBody(ByVal reader As System.IO.BinaryReader, ByVal buf() As Byte, ByVal length As Integer)
        ' Reads at most the room left after the 8-byte header, then discards the rest in 4096-byte
        ' steps; a read returning nothing ends the skipping early. For strc, a length of 6 reads 4
        ' bytes and skips 2.
        Dim readLen As Integer = Math.Min(length, buf.Length - 8)
        reader.Read(buf, 8, readLen)
        Dim remain As Integer = length - readLen
        Dim skipBuf(4095) As Byte
        While remain > 0
            Dim n As Integer = reader.Read(skipBuf, 0, Math.Min(remain, skipBuf.Length))
            If n <= 0 Then Exit While
            remain -= n
        End While
    End Sub


    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        If isThisChunk(buffer, offset) Then
            Dim size As Integer = DataConverter.readInt32(buffer, offset + 4)
            ccYUV = buffer(offset + 8)
            ccTransfer = buffer(offset + 9)
            ccCoord = buffer(offset + 10)
            ' A body shorter than 4 bytes has no field-order byte, so that value falls back to 0.
            If size <= 3 Then ccFieldOrder = 0 Else ccFieldOrder = buffer(offset + 11)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strc"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim Data(11) As Byte
        DataConverter.string2Byte(Me.getRIFFType, Data, 0)
        ' Always written with a 4-byte body whatever size was read, which is why getSize is a
        ' constant 12.
        DataConverter.writeInt32(Data, 4, 4)
        Data(8) = ccYUV
        Data(9) = ccTransfer
        Data(10) = ccCoord
        Data(11) = ccFieldOrder
        writer.Write(Data, 0, 12)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return 12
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
        Return "Stream Color = " + getString()
    End Function

    Public Function getString() As String
        Return ccYUV.ToString + ". " + ccTransfer.ToString + ". " + ccCoord.ToString + ", " + ccFieldOrder.ToString
    End Function

    Public Sub chgColor(ByVal yuv As Byte, ByVal transfer As Byte, ByVal coord As Byte, ByVal fieldOrder As Byte)
        Me.ccYUV = yuv
        Me.ccTransfer = transfer
        Me.ccCoord = coord
        Me.ccFieldOrder = fieldOrder
    End Sub

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        If DataConverter.byte2String(buffer, offset, 4) = "strc" Then Return True
        Return False
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub
End Class

Public Class RIFFstrd
    Implements IRIFFFormat

    ''' <summary>
    ''' Signed 32-bit delay that fills the whole 4-byte body.
    ''' </summary>
    Public delay As Integer
    ''' <summary>
    ''' Default used by the buffer constructor, so delay stays 0 when the code at the offset does
    ''' not match.
    ''' </summary>
    Private Sub New()
        delay = 0
    End Sub
    Public Sub New(ByVal delay As Integer)
        MyBase.New()
        Me.delay = delay
    End Sub
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        readHeader(buffer, offset)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        ' As in RIFFstrc, buf holds the header plus a 4-byte body, and any longer body is skipped.
        Dim buf(11) As Byte
        DataConverter.string2Byte("strd", buf, 0)
        DataConverter.writeInt32(buf, 4, length)
        readChunkBody(reader, buf, length)
        readHeader(buf, 0)
        If (length And 1) = 1 Then reader.Read(buf, 0, 1)
    End Sub

    Private Shared Sub readChunkBody(ByVal reader As System.IO.BinaryReader, ByVal buf() As Byte, ByVal length As Integer)
        Dim readLen As Integer = Math.Min(length, buf.Length - 8)
        reader.Read(buf, 8, readLen)
        Dim remain As Integer = length - readLen
        Dim skipBuf(4095) As Byte
        While remain > 0
            Dim n As Integer = reader.Read(skipBuf, 0, Math.Min(remain, skipBuf.Length))
            If n <= 0 Then Exit While
            remain -= n
        End While
    End Sub


    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        If isThisChunk(buffer, offset) Then
            Dim size As Integer = DataConverter.readInt32(buffer, offset + 4)
            ' The delay is taken only from a body of exactly 4 bytes; any other size gives 0.
            If size = 4 Then
                delay = DataConverter.readInt32(buffer, offset + 8)
            Else
                delay = 0
            End If
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strd"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim Data(11) As Byte
        DataConverter.string2Byte(Me.getRIFFType, Data, 0)
        DataConverter.writeInt32(Data, 4, 4)
        ' Always 12 bytes: a header with size 4, then the delay.
        DataConverter.writeInt32(Data, 8, delay)
        writer.Write(Data, 0, 12)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return 12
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
        Return "Stream Delay = " + getString()
    End Function

    Public Function getString() As String
        Return delay.ToString
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        If DataConverter.byte2String(buffer, offset, 4) = "strd" Then Return True
        Return False
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub
End Class

Public Class RIFFvpar
    Implements IRIFFFormat
    ''' <summary>
    ''' Crop margins and the horizontal and vertical aspect-ratio terms, each stored as a 16-bit
    ''' value in the 12-byte body.
    ''' </summary>
    Public cropTop As Integer
    Public cropBottom As Integer
    Public cropLeft As Integer
    Public cropRight As Integer
    Public arh As Integer
    Public arv As Integer
    ''' <summary>
    ''' Defaults to no crop and a 1:1 ratio, which are kept when a buffer's code does not match.
    ''' </summary>
    Private Sub New()
        Me.cropTop = 0
        Me.cropBottom = 0
        Me.cropLeft = 0
        Me.cropRight = 0
        Me.arh = 1
        Me.arv = 1
    End Sub
    Public Sub New(ByVal cropTop As Integer, ByVal cropBottom As Integer, ByVal cropLeft As Integer, ByVal cropRight As Integer, ByVal arh As Integer, ByVal arv As Integer)
        chgAr(cropTop, cropBottom, cropLeft, cropRight, arh, arv)
    End Sub

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        readHeader(buffer, offset)
    End Sub


    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        ' 20 bytes: an 8-byte header plus the 12-byte body; extra body bytes are skipped, and
        ' bytes a short body leaves out stay zero.
        Dim buf(19) As Byte
        DataConverter.string2Byte("vpar", buf, 0)
        DataConverter.writeInt32(buf, 4, length)
        readChunkBody(reader, buf, length)
        readHeader(buf, 0)
        If (length And 1) = 1 Then reader.Read(buf, 0, 1)
    End Sub

    Private Shared Sub readChunkBody(ByVal reader As System.IO.BinaryReader, ByVal buf() As Byte, ByVal length As Integer)
        Dim readLen As Integer = Math.Min(length, buf.Length - 8)
        reader.Read(buf, 8, readLen)
        Dim remain As Integer = length - readLen
        Dim skipBuf(4095) As Byte
        While remain > 0
            Dim n As Integer = reader.Read(skipBuf, 0, Math.Min(remain, skipBuf.Length))
            If n <= 0 Then Exit While
            remain -= n
        End While
    End Sub

    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        If isThisChunk(buffer, offset) Then
            ' Body order is top, bottom, left, right, arh, arv; unlike strc and strd, the size
            ' field is not checked here.
            cropTop = DataConverter.readInt16(buffer, offset + 8)
            cropBottom = DataConverter.readInt16(buffer, offset + 10)
            cropLeft = DataConverter.readInt16(buffer, offset + 12)
            cropRight = DataConverter.readInt16(buffer, offset + 14)
            arh = DataConverter.readInt16(buffer, offset + 16)
            arv = DataConverter.readInt16(buffer, offset + 18)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "vpar"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim Data(19) As Byte
        DataConverter.string2Byte(Me.getRIFFType, Data, 0)
        ' Written with a fixed 12-byte body, which matches the getSize of 20.
        DataConverter.writeInt32(Data, 4, 12)
        DataConverter.writeInt16(Data, 8, cropTop)
        DataConverter.writeInt16(Data, 10, cropBottom)
        DataConverter.writeInt16(Data, 12, cropLeft)
        DataConverter.writeInt16(Data, 14, cropRight)
        DataConverter.writeInt16(Data, 16, arh)
        DataConverter.writeInt16(Data, 18, arv)
        writer.Write(Data, 0, 20)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return 20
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
        Return "Aspect Ratio = " + getString()
    End Function

    Public Function getString() As String
        Return cropTop.ToString + ". " + cropBottom.ToString + ". " + cropLeft.ToString + ", " + cropRight.ToString + ". " + arh.ToString + ", " + arv.ToString
    End Function

    Public Sub chgAr(ByVal cropTop As Integer, ByVal cropBottom As Integer, ByVal cropLeft As Integer, ByVal cropRight As Integer, ByVal arh As Integer, ByVal arv As Integer)
        Me.cropTop = cropTop
        Me.cropBottom = cropBottom
        Me.cropLeft = cropLeft
        Me.cropRight = cropRight
        Me.arh = arh
        Me.arv = arv
    End Sub

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        If DataConverter.byte2String(buffer, offset, 4) = "vpar" Then Return True
        Return False
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub
End Class
