''' <summary>
''' Reads, copies and writes the stream header chunk as a flat set of fields. Every constructor that
''' takes bytes funnels into readHeader, which fills the fields from fixed offsets. saveChunk writes
''' them back at the same offsets into a fixed 64-byte chunk, so getSize and the written length
''' field do not depend on what was read.
''' </summary>
Public Class RIFFstrh
    Implements IRIFFFormat


    ''' <summary>
    ''' Four-byte codes are kept as raw bytes; ToString turns them into text.
    ''' </summary>
    Public strType As Byte() = New Byte(3) {}
    Public fccType As Byte() = New Byte(3) {}
    Public dwFlags As Int32
    ''' <summary>
    ''' wPriority and wLanguage are 16-bit values on disk and are widened into these fields.
    ''' </summary>
    Public wPriority As Int32
    Public wLanguage As Int32
    Public dwInitialFrames As Int32
    Public dwScale As Int32
    Public dwRate As Int32
    Public dwStart As Int32
    Public dwLength As Int32
    Public dwSuggestedBufferSize As Int32
    Public dwQuality As Int32
    Public dwSampleSize As Int32
    Public rcFrame As New Clipper

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Copy constructor: the byte codes go into new arrays and the frame rectangle is copied edge
    ''' by edge into this instance's own Clipper, so edits to the copy do not reach the source.
    ''' </summary>
    Public Sub New(ByVal strh As RIFFstrh)
        strType = copyBytes(strh.strType, 0, 4)
        fccType = copyBytes(strh.fccType, 0, 4)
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
        MyClass.New()
        readHeader(buffer, offset)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        ' The requested length is clamped to what remains in the stream, so the buffer never grows
        ' beyond the data that can actually be read.
        Dim available As Long = reader.BaseStream.Length - reader.BaseStream.Position
        If length < 0 Then
            length = 0
        ElseIf length > available Then
            length = CInt(available)
        End If

        'read header
        Dim buffer(length + 7) As Byte

        string2Byte(getRIFFType, buffer, 0)
        writeInt32(buffer, 4, length)
        reader.Read(buffer, 8, length)

        readHeader(buffer, 0)
        ' Chunks are padded to even sizes, so an odd payload is followed by one byte that is read
        ' and discarded to keep the reader aligned on the next chunk.
        If (length And 1) = 1 Then
            reader.Read(buffer, 0, 1)
        End If
    End Sub

    Public Sub readHeader(ByVal buffer As Byte(), ByVal offset As Integer)
        ' Bytes under any other tag are ignored, and the fields keep their current values.
        If byte2String(buffer, offset, 4) = "strh" Then

            Dim length As Int32 = readInt32(buffer, offset + 4)
            ' A shorter chunk leaves every field untouched; 56 payload bytes reach from offset+8
            ' to the end of the rectangle at offset+64.
            If length < 56 Then 'must be at least 56 bytes
                Return
            End If


            ' オフセット： ＋(0から始まる)
            ' ＋8: char FOURCC
            ' ＋12: char FOURCC
            ' ＋16: DWORD DWORD
            ' ＋20: short word
            ' ＋22: short word
            ' ＋24: short word
            ' ＋28: DWORD DWORD
            ' ＋32: DWORD DWORD
            ' ＋36: DWORD DWORD
            ' ＋40: DWORD DWORD
            ' ＋44: DWORD DWORD
            ' ＋48: DWORD(未使用？)
            ' ＋52: DWORD DWORD
            ' ＋56:  short word 
            ' +58: short word
            ' +60: short word
            ' +62: short word
            strType = copyBytes(buffer, offset + 8, 4)
            fccType = copyBytes(buffer, offset + 12, 4)
            dwFlags = readInt32(buffer, offset + 16)
            wPriority = readInt16(buffer, offset + 20)
            wLanguage = readInt16(buffer, offset + 22)
            dwInitialFrames = readInt16(buffer, offset + 24)
            dwScale = readInt32(buffer, offset + 28)
            dwRate = readInt32(buffer, offset + 32)
            dwStart = readInt32(buffer, offset + 36)
            dwLength = readInt32(buffer, offset + 40)
            dwSuggestedBufferSize = readInt32(buffer, offset + 44)
            ' dwQuality is set to 0 rather than read from the chunk, so saveChunk then writes 0 at
            ' offset 48.
            dwQuality = 0
            dwSampleSize = readInt32(buffer, offset + 52)
            ' The four 16-bit edges start at offset+56; saveChunk writes them back in the order
            ' left, top, right, bottom.
            rcFrame = New Clipper(buffer, offset + 56)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "strh"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer As Byte() = New Byte(CInt(getSize() - 1)) {}

        string2Byte(getRIFFType, buffer, 0)
        ' The length field is always 56, which is the fixed 64-byte size minus the 8-byte tag and
        ' length; the size is even, so no pad byte follows.
        writeInt32(buffer, 4, 56)

        copyBytes(strType, 0, buffer, 8, 4)
        copyBytes(fccType, 0, buffer, 12, 4)
        writeInt32(buffer, 16, dwFlags)
        writeInt16(buffer, 20, wPriority)
        writeInt16(buffer, 22, wLanguage)
        writeInt32(buffer, 24, dwInitialFrames)
        writeInt32(buffer, 28, dwScale)
        writeInt32(buffer, 32, dwRate)
        writeInt32(buffer, 36, dwStart)
        writeInt32(buffer, 40, dwLength)
        writeInt32(buffer, 44, dwSuggestedBufferSize)
        writeInt32(buffer, 48, dwQuality)
        writeInt32(buffer, 52, dwSampleSize)
        writeInt16(buffer, 56, rcFrame.Left)
        writeInt16(buffer, 58, rcFrame.Top)
        writeInt16(buffer, 60, rcFrame.Right)
        writeInt16(buffer, 62, rcFrame.Bottom)

        writer.Write(buffer, 0, buffer.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return 64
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
        Dim shortfccType As String
        ' fccType is shown only for streams whose type reads "vids"; other streams show it empty.
        If byte2String(strType, 0, 4) = "vids" Then
            shortfccType = byte2String(fccType, 0, 4)
        Else
            shortfccType = ""
        End If

        Return "Stream Header" + vbCrLf + _
        "strType = " + byte2String(strType, 0, 4) + vbCrLf + _
        "fccType = " + shortfccType + vbCrLf + _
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

    Public Shared Function isThisChunk(ByVal buffer As Byte(), ByVal offset As Integer) As Boolean
        ' Only the four-byte tag is checked, not the length.
        Return byte2String(buffer, offset, 4) = "strh"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
