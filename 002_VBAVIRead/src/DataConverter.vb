''' <summary>
''' Static helpers that pack and unpack integers and strings in byte arrays, plus hex and binary
''' text formatting. Plain names read and write little-endian values, and the M variants put the
''' most significant byte first. Signed reads build the value from the low bits and then add the
''' sign weight, so no intermediate step overflows Integer. Reads and writes take offsets without
''' checking them against the buffer length, so callers must supply buffers long enough.
''' </summary>
Public Class DataConverter

    Public Shared Sub writeInt16(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And 255)
        ' The mask leaves a multiple of 256, so the floating division is exact; negative values
        ' give their two's-complement low bytes, so -2 writes FE FF.
        buffer(offset + 1) = CByte((value And 65280) / 256)
    End Sub
    Public Shared Function readInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        ' Bit 7 of the second byte is the sign: bytes FE FF give 254 + 127 * 256 - 32768 = -2.
        If (buffer(offset + 1) And 128) = 0 Then
            Return buffer(offset) + buffer(offset + 1) * 256
        Else
            Return buffer(offset) + (buffer(offset + 1) And 127) * 256 - 32768
        End If
    End Function
    Public Shared Function readMInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        If (buffer(offset) And &H80) = 0 Then
            ' Same arithmetic as readInt16, but the first byte is the high one.
            Return buffer(offset + 1) + buffer(offset) * &H100
        Else
            Return buffer(offset + 1) + (buffer(offset) And &H7F) * &H100 - &H8000
        End If
    End Function
    Public Shared Function readUInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        ' No sign handling: bytes FE FF give 65534.
        Return buffer(offset) + buffer(offset + 1) * 256
    End Function


    Friend Shared Sub writeInt24(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And 255)
        buffer(offset + 1) = CByte((value And 65280) / 256)
        buffer(offset + 2) = CByte((value And 16711680) / 65536)
    End Sub
    Public Shared Function readInt24(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        If (buffer(offset + 2) And 128) = 0 Then
            Return buffer(offset) + buffer(offset + 1) * 256 + buffer(offset + 2) * 65536
        Else
            Return buffer(offset) + buffer(offset + 1) * 256 + (buffer(offset + 2) And 127) * 65536 - 8388608
        End If
    End Function

    Friend Shared Sub writeInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And 255)
        buffer(offset + 1) = CByte((value And 65280) / 256)
        buffer(offset + 2) = CByte((value And 16711680) / 65536)
        ' The top byte is masked with &H7F000000 and the sign bit is added separately, so the
        ' quotient stays within 0..127 before CByte; -1 becomes FF FF FF FF.
        buffer(offset + 3) = CByte((value And 2130706432) / 16777216)
        If value < 0 Then
            buffer(offset + 3) = buffer(offset + 3) + 128
        End If
    End Sub
    Friend Shared Sub writeMInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset + 3) = CByte(value And 255)
        buffer(offset + 2) = CByte((value And 65280) / 256)
        buffer(offset + 1) = CByte((value And 16711680) / 65536)
        buffer(offset + 0) = CByte((value And 2130706432) / 16777216)
        If value < 0 Then
            buffer(offset + 0) = buffer(offset + 0) + 128
        End If
    End Sub
    Friend Shared Sub writeUInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        buffer(offset) = CByte(value And 255)
        buffer(offset + 1) = CByte((value And 65280) / 256)
        buffer(offset + 2) = CByte((value And 16711680) / 65536)
        buffer(offset + 3) = CByte((value And &HFF000000) / 16777216)
    End Sub
    Friend Shared Sub writeMUInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        buffer(offset + 3) = CByte(value And 255)
        buffer(offset + 2) = CByte((value And 65280) / 256)
        buffer(offset + 1) = CByte((value And 16711680) / 65536)
        buffer(offset + 0) = CByte((value And &HFF000000) / 16777216)
    End Sub
    Friend Shared Function readInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        ' Only the low seven bits of the last byte are multiplied by 16777216, because 255 *
        ' 16777216 would overflow Integer; adding Int32.MinValue then restores the sign, so FF FF
        ' FF FF gives 2147483647 + MinValue = -1.
        Dim val As Integer = buffer(offset) + buffer(offset + 1) * 256 + buffer(offset + 2) * 65536 + (buffer(offset + 3) And 127) * 16777216
        If buffer(offset + 3) >= 128 Then
            Return val + Int32.MinValue
        Else
            Return val
        End If
    End Function
    Friend Shared Function readUInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Long
        Dim val As Long = readInt32(buffer, offset)
        If buffer(offset + 3) >= 128 Then
            ' Turns a negative signed read into its unsigned Long: FF FF FF FF gives -1 +
            ' 4294967296 = 4294967295.
            Return val + 4294967296
        Else
            Return val
        End If
    End Function
    Friend Shared Function readMInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        ' The same sign handling as readInt32, with the byte order reversed so that buffer(offset)
        ' carries the sign.
        Dim val As Integer = buffer(offset + 3) + buffer(offset + 2) * 256 + buffer(offset + 1) * 65536 + (buffer(offset) And 127) * 16777216
        If buffer(offset) >= 128 Then
            Return val + Int32.MinValue
        Else
            Return val
        End If
    End Function
    Friend Shared Function readMUInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Long
        Dim tmpLng As Long
        tmpLng = readMInt32(buffer, offset)

        If buffer(offset) >= &H80 Then
            Return tmpLng + 4294967296
        Else
            Return tmpLng
        End If
    End Function
    Friend Shared Function readInt64(ByVal buffer() As Byte, ByVal offset As Integer) As Long
        Dim val As Long = readInt32(buffer, offset)
        If val < 0 Then
            val = val + 4294967296
        End If
        ' The low word is taken unsigned and the high word signed, so bytes 00 00 00 80 01 00 00
        ' 00 give 2147483648 + 1 * 4294967296 = 6442450944.
        val = val + readInt32(buffer, offset + 4) * 4294967296
        Return val
    End Function
    Friend Shared Sub writeInt64(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        ' The low 31 bits go through writeInt32 as a non-negative value and bit 31 is ORed in
        ' afterwards, so writeInt32's sign handling never alters the low half.
        writeInt32(buffer, offset, CInt(value And Int32.MaxValue))
        If (value And 2147483648) <> 0 Then
            buffer(offset + 3) = buffer(offset + 3) Or 128
        End If
        ' The arithmetic shift keeps the sign, so the high half of any Long fits in Integer.
        writeInt32(buffer, offset + 4, CInt(value >> 32))
    End Sub


    Public Shared Function int2UInt(ByVal value As Integer) As Long
        If value < 0 Then
            Return value + 4294967296
        Else
            Return value
        End If
    End Function

    Public Shared Function uInt2Int(ByVal value As Long) As Integer
        Dim val As Integer = value And Int32.MaxValue
        ' The reverse of int2UInt: 4294967295 gives 2147483647 + MinValue = -1.
        If value >= 2147483648 Then
            Return val + Int32.MinValue
        Else
            Return val
        End If
    End Function

    Public Shared Function byte2String(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        Dim str As String = ""
        Dim i As Integer = 0
        ' Stops at a zero byte, after length bytes, or at the end of the buffer, whichever comes
        ' first.
        While i < buffer.Length - offset And i < length
            If buffer(offset + i) = 0 Then
                Exit While
            End If
            Dim c As Char = Chr(buffer(offset + i))
            ' When Chr yields a null character for a nonzero byte, that byte and the next are
            ' joined as a two-byte code with the first byte high, and both are consumed.
            If c = ControlChars.NullChar Then
                c = Chr(buffer(offset + i) * 256 + buffer(offset + i + 1))
                i = i + 1
            End If
            i = i + 1
            str = str & CStr(c)
        End While
        Return str
    End Function

    Public Shared Sub string2Byte(ByVal str As String, ByVal buffer() As Byte, ByVal offset As Integer)
        Dim i As Integer
        For i = 0 To str.Length - 1
            ' Writes one byte per character with no terminator, so buffer needs str.Length bytes
            ' from offset.
            buffer(i + offset) = Asc(str.Chars(i))
        Next
    End Sub

    Public Shared Function string2Byte(ByVal str As String) As Byte()
        ' This method is only for clarity encoding from system's unicode into ASCII. Instead, the system encoding
        ' would be used for compatibiliy issue.
        Dim buffer(str.Length * 2) As Byte
        Dim data As Integer
        Dim i, dp As Integer
        dp = 0
        For i = 0 To str.Length - 1
            ' The mask keeps the code in 0..65535, so a negative value from Asc is handled in its
            ' 16-bit form; codes of 256 or more become two bytes, high byte first.
            data = Asc(str.Chars(i)) And &HFFFF
            If data >= 256 Then
                buffer(dp) = Math.Floor(data / 256)
                data = data - buffer(dp) * 256
                buffer(dp + 1) = CByte(data)
                dp = dp + 2
            Else
                buffer(dp) = CByte(data)
                dp = dp + 1
            End If
        Next
        buffer(dp) = 0
        ' The scratch array holds 2 * Length + 1 bytes, which is the worst case plus the zero;
        ' only the dp used bytes and the terminator are returned, so "A" yields 41 00.
        Return copyBytes(buffer, 0, dp + 1)
    End Function
    Public Shared Function string2Byte(ByVal str As String, ByVal codePage As Integer) As Byte()
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(codePage)
        Dim bytes() As Byte = enc.GetBytes(str)
        ' One extra byte for the zero terminator, so the result is bytes.Length + 1 long.
        Dim buffer(bytes.Length) As Byte
        DataConverter.copyBytes(bytes, 0, buffer, 0, bytes.Length)
        buffer(bytes.Length) = 0
        Return buffer
    End Function
    Public Shared Function uString2Byte(ByVal str As String) As Byte()
        ' 2 * Length + 1 bytes: each character as low byte then high byte, followed by a single
        ' zero byte.
        Dim buffer(str.Length * 2) As Byte
        Dim i As Integer = 0
        While i < str.Length
            Dim c As Integer = AscW(str.Chars(i))
            buffer(i * 2) = c Mod 256
            buffer(i * 2 + 1) = c \ 256
            i = i + 1
        End While
        buffer(i * 2) = 0
        Return buffer
    End Function

    Public Shared Sub uString2Byte(ByVal buffer() As Byte, ByVal offset As Integer, ByVal str As String)
        Dim tmpStr() As Char
        Dim i As Integer
        tmpStr = str.ToCharArray
        For i = 0 To tmpStr.Length - 1
            ' No terminator is written, so the caller's buffer needs 2 * str.Length bytes from
            ' offset.
            writeInt16(buffer, offset, AscW(tmpStr(i)))
            offset += 2
        Next
    End Sub

    Public Shared Function byte2UString(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        ' The array has length \ 2 slots: length 10 gives an upper bound of 4, which means 5
        ' slots, and length 0 or 1 gives an empty array and an empty string.
        Dim carr(Math.Floor(length / 2 - 1)) As Char
        Dim i As Integer = 0
        ' The &HFFFFFFFE mask rounds length down to even, so an odd trailing byte is never read;
        ' readInt16 may return negatives, which ChrW maps to the same 16-bit character.
        While i * 2 < (length And &HFFFFFFFE)
            carr(i) = ChrW(readInt16(buffer, offset + i * 2))
            If carr(i) = ControlChars.NullChar Then
                Exit While
            End If
            i = i + 1
        End While
        Return New String(carr, 0, i)
    End Function

    Public Shared Function byte2Boolean(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As Boolean()
        Dim barr(length - 1) As Boolean
        Dim i As Integer
        For i = 0 To barr.Length - 1
            barr(i) = Not (buffer(i + offset) = 0)
        Next
        Return barr
    End Function

    Public Shared Function boolean2Byte(ByVal buffer() As Boolean) As Byte()
        Dim retVal() As Byte = Nothing
        ' A Nothing input returns Nothing rather than an empty array.
        If Not buffer Is Nothing Then
            ReDim retVal(buffer.Length - 1)
            Dim i As Integer
            For i = 0 To buffer.Length - 1
                If buffer(i) Then
                    retVal(i) = 1
                Else
                    retVal(i) = 0
                End If
            Next
        End If
        Return retVal
    End Function

    Public Shared Function copyBytes(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Long) As Byte()
        ' A length of 0 yields an empty array, and the result never shares storage with buffer.
        Dim tempBuffer(length - 1) As Byte
        Dim i As Integer
        For i = 0 To length - 1
            tempBuffer(i) = buffer(offset + i)
        Next
        Return tempBuffer
    End Function

    Public Shared Sub copyBytes(ByVal srcBuffer() As Byte, ByVal srcOffset As Integer, ByVal destBuffer() As Byte, ByVal destOffset As Integer, ByVal length As Long)
        Dim i As Long
        For i = 0 To length - 1
            destBuffer(destOffset + i) = srcBuffer(srcOffset + i)
        Next
    End Sub

    Public Shared Function binaryOut(ByVal value As Integer) As String
        Dim mask As Integer
        Dim retStr As String = ""

        mask = 1073741824
        If value < 0 Then
            retStr = "1"
        Else
            retStr = "0"
        End If
        ' The sign character comes first, then bits 30 down to 0, giving 32 characters in all;
        ' mask / 2 is a floating division, and assigning 0.5 back to Integer rounds to 0, which
        ' ends the loop after the lowest bit.
        While mask > 0
            retStr = retStr & CInt((value And mask) / mask).ToString
            mask = mask / 2
        End While
        Return retStr
    End Function
    Public Shared Function hexOut(ByVal buffer() As Byte) As String
        Dim pt As Integer
        Dim retStr As String = ""

        For pt = 0 To buffer.Length - 1
            ' Bytes below 16 get a leading zero so that each byte is two digits and a space: {10,
            ' 255} gives "0A FF ".
            If (buffer(pt) And &HF0) = 0 Then
                retStr = retStr & "0" & Hex(buffer(pt)) & " "
            Else
                retStr = retStr & Hex(buffer(pt)) & " "
            End If
        Next
        Return retStr
    End Function

    Public Shared Function hexOut(ByVal value As Integer) As String
        Dim retStr As String
        Dim i As Integer

        retStr = Hex(value)
        ' Left-pads to eight digits; Hex of a negative Integer already has eight, so -1 gives
        ' FFFFFFFF and 255 gives 000000FF.
        For i = 8 - retStr.Length To 1 Step -1
            retStr = "0" & retStr
        Next
        Return retStr
    End Function


    Private Shared Function hex2int(ByVal value As Char) As Integer
        ' Characters below "0" or above "F" count as 0; the string overload upper-cases its input
        ' first, so lowercase digits reach the letter branch.
        If value < "0" Then
            Return 0
        ElseIf value > "F" Then
            Return 0
        ElseIf value <= "9" Then
            Return Asc(value) - 48
        Else
            Return Asc(value) - 55
        End If
    End Function

    Public Shared Function hex2int(ByVal value As String) As Integer
        ' More than eight digits cannot fit in Integer, so the result is 0.
        If value.Length > 8 Then
            Return 0
        End If
        value = value.ToUpper
        Dim i As Integer = 0
        Dim data As Integer = 0
        ' An eight-digit input has its first digit read as signed (8..F become -8..-1), so
        ' full-width values wrap to negative instead of overflowing: "80000000" gives -8 * 16^7 =
        ' -2147483648 and "FFFFFFFF" gives -1.
        If value.Length = 8 Then
            i = 1
            data = hex2int(value.Chars(0))
            If data >= 8 Then
                data = data - 16
            End If
        End If
        While i < value.Length
            data = data * 16 + hex2int(value.Chars(i))
            i = i + 1
        End While
        Return data
    End Function


End Class
