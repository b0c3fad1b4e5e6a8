''' <summary>
''' Holds a bitmap info header as a raw little-endian byte array and exposes each field as a
''' property that reads or writes a fixed offset through DataConverter, so edits land directly in
''' the bytes that are later saved. The header either starts as 44 zero bytes or is copied out of a
''' larger buffer, using the length stored in its first field. biSize always comes from those first
''' four bytes. The two trailing colour-count fields are reached only when that stored size covers
''' them.
''' </summary>
Public Class BITMAPINFOHEADER
    Private [struct]() As Byte

    ''' <summary>
    ''' Returns the live array rather than a copy, so a caller that edits it edits this header.
    ''' Writing the array length first keeps biSize equal to the byte count; getBytes is the copying
    ''' alternative.
    ''' </summary>
    Public Function getStruct() As Byte()
        DataConverter.writeInt32([struct], 0, [struct].Length)
        Return [struct]
    End Function

    ''' <summary>
    ''' Read-only because the stored size decides how many bytes belong to the header. For a parsed
    ''' header it equals the array length; for a new one it reads 0 until getStruct runs.
    ''' </summary>
    Public ReadOnly Property biSize() As Integer
        Get
            Return DataConverter.readInt32([struct], 0)
        End Get
    End Property
    Public Property biWidth() As Integer
        Get
            Return DataConverter.readInt32([struct], 4)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 4, Value)
        End Set
    End Property
    Public Property biHeight() As Integer
        Get
            Return DataConverter.readInt32([struct], 8)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 8, Value)
        End Set
    End Property
    ''' <summary>
    ''' biPlanes and biBitCount are 16-bit fields, and the setter keeps only the low two bytes of
    ''' the value.
    ''' </summary>
    Public Property biPlanes() As Integer
        Get
            Return DataConverter.readInt16([struct], 12)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt16([struct], 12, Value)
        End Set
    End Property
    Public Property biBitCount() As Integer
        Get
            Return DataConverter.readInt16([struct], 14)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt16([struct], 14, Value)
        End Set
    End Property
    Public Property biCompression() As Integer
        Get
            Return DataConverter.readInt32([struct], 16)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 16, Value)
        End Set
    End Property

    Public Property biSizeImage() As Integer
        Get
            Return DataConverter.readInt32([struct], 20)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 20, Value)
        End Set
    End Property
    Public Property biXPelsPerMeter() As Integer
        Get
            Return DataConverter.readInt32([struct], 24)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 24, Value)
        End Set
    End Property
    Public Property biYPelsPerMeter() As Integer
        Get
            Return DataConverter.readInt32([struct], 28)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32([struct], 28, Value)
        End Set
    End Property
    Public Property biClrUnused() As Integer
        Get
            ' A 36-byte header holds biClrUnused at bytes 32–35 but not biClrImportant, so this
            ' property returns its value while biClrImportant returns 0 and ignores writes.
            If Me.biSize < 36 Then Return 0
            Return DataConverter.readInt32([struct], 32)
        End Get
        Set(ByVal Value As Integer)
            If Me.biSize < 36 Then Return
            DataConverter.writeInt32([struct], 32, Value)
        End Set
    End Property
    Public Property biClrImportant() As Integer
        Get
            If Me.biSize < 40 Then Return 0
            Return DataConverter.readInt32([struct], 36)
        End Get
        Set(ByVal Value As Integer)
            If Me.biSize < 40 Then Return
            DataConverter.writeInt32([struct], 36, Value)
        End Set
    End Property


    Public Sub New()
        [struct] = New Byte(44 - 1) {}
    End Sub

    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Dim size As Integer = DataConverter.readInt32(buffer, offset)
        ' Rejects a stored size that is negative or runs past the end of the buffer; for example,
        ' a size of 40 at offset 30 of a 60-byte buffer throws.
        If size < 0 OrElse size > buffer.Length - offset Then
            Throw New System.IO.InvalidDataException("biSize is out of range.")
        End If
        ' A stored size of 0 passes the check, and copyBytes then returns the source buffer itself
        ' instead of a copy.
        [struct] = DataConverter.copyBytes(buffer, offset, size)
    End Sub

    Public Function getBytes() As Byte()
        Return DataConverter.copyBytes([struct], 0, [struct].Length)
    End Function

    Public Function getSize() As Integer
        Return Me.biSize
    End Function

    Public Overrides Function ToString() As String
        Return _
            "biSize = " & Me.biSize.ToString & vbCrLf & _
            "biWidth = " & Me.biWidth.ToString & vbCrLf & _
            "biHeight = " & Me.biHeight.ToString & vbCrLf & _
            "biPlanes = " & Me.biPlanes.ToString & vbCrLf & _
            "biBitCount = " & Me.biBitCount.ToString & vbCrLf & _
            "biCompression = " & DataConverter.hexOut(Me.biCompression) & vbCrLf & _
            "biSizeImage = " & Me.biSizeImage.ToString & vbCrLf & _
            "biXPelsPerMeter = " & Me.biXPelsPerMeter.ToString & vbCrLf & _
            "biYPelsPerMeter = " & Me.biYPelsPerMeter.ToString & vbCrLf & _
            "biClrUnused = " & Me.biClrUnused.ToString & vbCrLf & _
            "biClrImportant = " & Me.biClrImportant.ToString
    End Function

End Class
