''' <summary>
''' Holds an AVI stream header chunk "strh" as fields and converts it to and from bytes with a fixed
''' layout. That layout is 8 bytes of tag and length plus a 56-byte body ending in the frame
''' rectangle, 64 bytes in all. Instances come from a byte buffer, from a BinaryReader positioned on
''' the chunk body, or as a copy of another header. saveChunk always writes the same 64-byte form,
''' whatever length was read.
''' </summary>
Public Class RIFFstrh
    Implements IRIFFFormat
    ''' <summary>
    ''' strType and fccType each hold four raw bytes, taken from body offsets 0 and 4.
    ''' </summary>
    Public strType(3) As Byte
    Public fccType(3) As Byte
    Public dwFlags As Integer
    Public wPriority As Integer
    Public wLanguage As Integer
    Public dwInitialFrames As Integer
    Public dwScale As Integer
    Public dwRate As Integer
    Public dwStart As Integer
    Public dwLength As Integer
    Public dwSuggestedBufferSize As Integer
    Public dwQuality As Integer
    Public dwSampleSize As Integer
    ''' <summary>
    ''' Frame rectangle, stored as four 16-bit values at chunk offsets 56 to 62.
    ''' </summary>
    Public rcFrame As New Clipper
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Copies every field from strh; the rectangle edges are assigned into this instance's own
    ''' Clipper, so the two headers do not share one.
    ''' </summary>
    Public Sub New(ByVal strh As RIFFstrh)
        strType = DataConverter.copyBytes(strh.strType, 0, 4)
        fccType = DataConverter.copyBytes(strh.fccType, 0, 4)
        dwFlags = strh.dwFlags
        wPriority = strh.wPriority
        wLanguage = strh.wLanguage
        dwInitialFrames = strh.dwInitialFrames
        dwScale = strh.dwScale
        dwRate = strh.dwRate
        dwStart = strh.dwStart
        dwLength = strh.dwLength
        dwSuggestedBufferSize = strh.dwSuggestedBufferSize
        dwQuality = strh.dwQuality
        dwSampleSize = strh.dwSampleSize
        rcFrame.Bottom = strh.rcFrame.Bottom
        rcFrame.Left = strh.rcFrame.Left
        rcFrame.Right = strh.rcFrame.Right
        rcFrame.Top = strh.rcFrame.Top
    End Sub
    Public Sub New(ByVal buffer As Byte(), ByVal offset As Integer)
        Me.New()
        readHeader(buffer, offset)
    End Sub

    ''' <summary>
    ''' Reads a chunk body of the given length. The length is clamped to zero and, on a seekable
    ''' stream, to the bytes left. The tag and clamped length go in front so readHeader sees a
    ''' normal chunk, and an odd length consumes one pad byte.
    ''' </summary>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal name As String, ByVal reader As IO.BinaryReader, ByVal length As Integer)
        Dim available As Integer = Math.Max(0, length)
        If reader.BaseStream.CanSeek Then
            available = CInt(Math.Min(CLng(available), Math.Max(0L, reader.BaseStream.Length - reader.BaseStream.Position)))
        End If
        Dim tmparray As Byte() = New Byte(available + 7) {}
        DataConverter.string2Byte(getRIFFType(), tmparray, 0)
        DataConverter.writeInt32(tmparray, 4, available)
        reader.Read(tmparray, 8, available)
        readHeader(tmparray, 0)
        If (length And 1) = 1 Then
            reader.Read(tmparray, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Fills the fields only when the tag is strh and the stated length is at least 56; body bytes
    ''' past 56 are ignored. Otherwise the previous values, including the default Clipper, remain.
    ''' </summary>
    Public Sub readHeader(ByVal buffer() As Byte, ByVal offset As Integer)
        Dim length As Integer
        If DataConverter.byte2String(buffer, offset, 4) = "strh" Then
            length = DataConverter.readInt32(buffer, offset + 4)
            If length >= 56 Then
                strType = DataConverter.copyBytes(buffer, offset + 8, 4)
                fccType = DataConverter.copyBytes(buffer, offset + 12, 4)
                dwFlags = DataConverter.readInt32(buffer, offset + 16)
                wPriority = DataConverter.readInt16(buffer, offset + 20)
                wLanguage = DataConverter.readInt16(buffer, offset + 22)
                dwInitialFrames = DataConverter.readInt16(buffer, offset + 24)
                dwScale = DataConverter.readInt32(buffer, offset + 28)
                dwRate = DataConverter.readInt32(buffer, offset + 32)
                dwStart = DataConverter.readInt32(buffer, offset + 36)
                dwLength = DataConverter.readInt32(buffer, offset + 40)
                dwSuggestedBufferSize = DataConverter.readInt32(buffer, offset + 44)
                dwQuality = DataConverter.readInt32(buffer, offset + 48)
                dwSampleSize = DataConverter.readInt32(buffer, offset + 52)
                rcFrame = New Clipper(buffer, offset + 56)
            End If
        End If
    End Sub

    Public Function getRIFFType() As String Implements AVIRBase.IRIFFFormat.getRIFFType
        Return "strh"
    End Function
    
    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As IO.BinaryReader, ByVal writer As IO.BinaryWriter) Implements AVIRBase.IRIFFFormat.saveChunk
        ' getSize is fixed at 64 and the length field is always written as 56, so extra bytes from
        ' a longer source chunk are dropped; reader and percent are not used.
        Dim buffer() As Byte = New Byte(getSize() - 1) {}
        
        DataConverter.string2Byte(getRIFFType(), buffer, 0)
        DataConverter.writeInt32(buffer, 4, 56)

        DataConverter.copyBytes(strType, 0, buffer, 8, 4)
        DataConverter.copyBytes(fccType, 0, buffer, 12, 4)
        DataConverter.writeInt32(buffer, 16, dwFlags)
        ' Priority and language take 16 bits each, at offsets 20 and 22, matching readHeader.
        DataConverter.writeInt16(buffer, 20, wPriority)
        DataConverter.writeInt16(buffer, 22, wLanguage)
        DataConverter.writeInt32(buffer, 24, dwInitialFrames)
        DataConverter.writeInt32(buffer, 28, dwScale)
        DataConverter.writeInt32(buffer, 32, dwRate)
        DataConverter.writeInt32(buffer, 36, dwStart)
        DataConverter.writeInt32(buffer, 40, dwLength)
        DataConverter.writeInt32(buffer, 44, dwSuggestedBufferSize)
        DataConverter.writeInt32(buffer, 48, dwQuality)
        DataConverter.writeInt32(buffer, 52, dwSampleSize)
        ' The rectangle closes the chunk as four 16-bit edges in Clipper's order.
        DataConverter.writeInt16(buffer, 56, rcFrame.Left)
        DataConverter.writeInt16(buffer, 58, rcFrame.Top)
        DataConverter.writeInt16(buffer, 60, rcFrame.Right)
        DataConverter.writeInt16(buffer, 62, rcFrame.Bottom)

        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function getSize() As Long Implements AVIRBase.IRIFFFormat.getSize
        Return 64
    End Function

    ''' <summary>
    ''' A header chunk, so it is neither a media frame nor a list.
    ''' </summary>
    Public Function isAudioFrame() As Boolean Implements AVIRBase.IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements AVIRBase.IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements AVIRBase.IRIFFFormat.isList
        Return False
    End Function

    Public Overrides Function toString() As String
        Dim pvType As String
        ' fccType is printed only for video streams (strType vids); other stream types show it
        ' blank.
        If DataConverter.byte2String(strType, 0, 4) = "vids" Then
            pvType = DataConverter.byte2String(fccType, 0, 4)
        Else
            pvType = ""
        End If
        Return "Stream Header" + vbCrLf + _
            "strType = " + DataConverter.byte2String(strType, 0, 4) + vbCrLf + _
            "fccType = " + pvType + vbCrLf + _
            "dwFlags = " + dwFlags.ToString + vbCrLf + _
            "wPriority = " + wPriority.ToString + vbCrLf + _
            "wLanguage = " + wLanguage.ToString + vbCrLf + _
            "dwInitialFrames = " + dwInitialFrames.ToString + vbCrLf + _
            "dwScale = " + dwScale.ToString + vbCrLf + _
            "dwRate = " + dwRate.ToString + vbCrLf + _
            "dwStart = " + dwStart.ToString + vbCrLf + _
            "dwLength = " + dwLength.ToString + vbCrLf + _
            "dwSuggestedBufferSize = " + dwSuggestedBufferSize.ToString + vbCrLf + _
            "dwQuality = " + dwQuality.ToString + vbCrLf + _
            "dwSampleSize = " + dwSampleSize.ToString + vbCrLf + _
            "rcLeft = " + rcFrame.Left.ToString + vbCrLf + _
            "rcTop = " + rcFrame.Top.ToString + vbCrLf + _
            "rcRight = " + rcFrame.Right.ToString + vbCrLf + _
            "rcBottom = " + rcFrame.Bottom.ToString
    End Function

    ''' <summary>
    ''' Checks only the four tag bytes at offset, not the length.
    ''' </summary>
    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.byte2String(buffer, offset, 4) = "strh")
    End Function

    Public Sub close() Implements AVIRBase.IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
