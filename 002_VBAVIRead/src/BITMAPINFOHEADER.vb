''' <summary>
''' Holds a bitmap info header as a raw little-endian byte array, and each field is a property that
''' reads or writes a fixed offset through DataConverter, so the array is the object's only state. A
''' header starts either as a blank 44-byte buffer or as a copy of a length-prefixed block taken
''' from a larger buffer. getStruct stamps the array length into the size field and returns the live
''' array, while getBytes returns a detached copy. The two trailing colour-count fields are touched
''' only when the stored size covers their offsets, so a shorter header can be read without running
''' past its array.
''' </summary>
Public Class BITMAPINFOHEADER
    Private struct() As Byte

    Public Function getStruct() As Byte()
        ' Writes the real array length into offset 0 on every call, so biSize is correct before
        ' the bytes go out; the array returned is this object's own, and writing into it changes
        ' this header.
        DataConverter.writeInt32(struct, 0, struct.Length)
        Return struct
    End Function

    Public ReadOnly Property biSize() As Integer
        Get
            Return DataConverter.readInt32(struct, 0)
        End Get
    End Property

    Public Property biWidth() As Integer
        Get
            Return DataConverter.readInt32(struct, 4)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 4, Value)
        End Set
    End Property
    Public Property biHeight() As Integer
        Get
            Return DataConverter.readInt32(struct, 8)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 8, Value)
        End Set
    End Property
    Public Property biPlanes() As Integer
        Get
            Return DataConverter.readInt16(struct, 12)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt16(struct, 12, Value)
        End Set
    End Property
    Public Property biBitCount() As Integer
        Get
            Return DataConverter.readInt16(struct, 14)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt16(struct, 14, Value)
        End Set
    End Property
    Public Property biCompression() As Integer
        Get
            Return DataConverter.readInt32(struct, 16)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 16, Value)
        End Set
    End Property
    Public Property biSizeImage() As Integer
        Get
            Return DataConverter.readInt32(struct, 20)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 20, Value)
        End Set
    End Property

    Public Property biXPelsPerMeter() As Integer
        Get
            Return DataConverter.readInt32(struct, 24)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 24, Value)
        End Set
    End Property
    Public Property biYPelsPerMeter() As Integer
        Get
            Return DataConverter.readInt32(struct, 28)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 28, Value)
        End Set
    End Property
    Public Property biClrUnused() As Integer
        Get
            ' biSize comes from offset 0 of the array, not from its length, so a
            ' default-constructed header reads 0 here until getStruct has run; the getter then
            ' returns 0 and the setter writes nothing. A 36-byte header passes this test but fails
            ' the one for biClrImportant, which needs 40.
            If biSize >= 36 Then
                Return DataConverter.readInt32(struct, 32)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If biSize >= 36 Then
                DataConverter.writeInt32(struct, 32, Value)
            End If
        End Set
    End Property
    Public Property biClrImportant() As Integer
        Get
            If biSize >= 40 Then
                Return DataConverter.readInt32(struct, 36)
            Else
                Return 0
            End If
        End Get
        Set(ByVal Value As Integer)
            If biSize >= 40 Then
                DataConverter.writeInt32(struct, 36, Value)
            End If
        End Set
    End Property

    Public Sub New()
        ' An upper bound of 43 gives 44 zeroed bytes, which covers every field up to offset 39;
        ' biSize stays 0 until getStruct writes it.
        ReDim struct(43)
    End Sub
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Dim size As Integer = DataConverter.readInt32(buffer, offset)
        ' The size field must be at least 4 and must fit in the bytes left after offset, and the
        ' test is done in Long so a large offset cannot overflow. Example: a 100-byte buffer with
        ' offset 60 accepts size 40 and throws for size 41.
        If size < 4 Or CLng(size) > CLng(buffer.Length) - CLng(offset) Then
            Throw New Exception("Error in file format")
        End If
        ' Copies exactly size bytes, so this header no longer shares memory with buffer.
        struct = DataConverter.copyBytes(buffer, offset, size)
    End Sub

    Public Function getBytes() As Byte()
        Return DataConverter.copyBytes(struct, 0, struct.Length)
    End Function
    Public Function getSize() As Integer
        Return Me.biSize
    End Function

    Public Overrides Function ToString() As String
        ' Builds one CRLF-separated line per field; biCompression is printed as eight zero-padded
        ' hex digits through hexOut, and the other fields are printed in decimal.
        Return "biSize = " & biSize.ToString & ControlChars.CrLf & _
            "biWidth = " & biWidth.ToString & ControlChars.CrLf & _
            "biHeight = " & biHeight.ToString & ControlChars.CrLf & _
            "biPlanes = " & biPlanes.ToString & ControlChars.CrLf & _
            "biBitCount = " & biBitCount.ToString & ControlChars.CrLf & _
            "biCompression = " & DataConverter.hexOut(biCompression) & ControlChars.CrLf & _
            "biSizeImage = " & biSizeImage.ToString & ControlChars.CrLf & _
            "biXPelsPerMeter = " & biXPelsPerMeter.ToString & ControlChars.CrLf & _
            "biYPelsPerMeter = " & biYPelsPerMeter.ToString & ControlChars.CrLf & _
            "biClrUnused = " & biClrUnused.ToString & ControlChars.CrLf & _
            "biClrImportant = " & biClrImportant.ToString
    End Function

End Class
