#If DEBUG Then
Public Class DataConverter
#Else
Friend Class DataConverter
#End If

#Region "符号付の数値変換 Int16,Int24,Int32/16/24"
    Public Shared Function readInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        If (buffer(offset + 1) And &H80) = 0 Then
            Return buffer(offset) + buffer(offset + 1) * &H100
        Else
            Return buffer(offset) + (buffer(offset + 1) And &H7F) * &H100 - &H8000
        End If
    End Function

    Public Shared Function readMInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        If (buffer(offset) And &H80) = 0 Then
            Return buffer(offset + 1) + buffer(offset) * &H100
        Else
            Return buffer(offset + 1) + (buffer(offset) And &H7F) * &H100 - &H8000
        End If
    End Function

    Public Shared Function readUInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        Return buffer(offset) + (buffer(offset + 1) * &H100)
    End Function

    Public Shared Function readMUInt16(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        Return buffer(offset + 1) + (buffer(offset) * &H100)
    End Function

    Public Shared Function readInt24(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        If (buffer(offset + 2) And &H80) = 0 Then
            Return buffer(offset) + buffer(offset + 1) * &H100 + buffer(offset + 2) * &H10000
        Else
            Return buffer(offset) + buffer(offset + 1) * &H100 + (buffer(offset + 2) And &H7F) * &H10000 - &H800000
        End If
    End Function

    Friend Shared Function readInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        Dim tmpInt As Integer
        tmpInt = buffer(offset) + buffer(offset + 1) * &H100 + _
                 buffer(offset + 2) * &H10000 + (buffer(offset + 3) And &H7F) * &H1000000
        If buffer(offset + 3) >= &H80 Then
            Return tmpInt + &H80000000
        Else
            Return tmpInt
        End If
    End Function

#End Region

#Region "符号なし整数"
    Friend Shared Function readUInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Long
        Dim tmpLng As Long
        tmpLng = readInt32(buffer, offset)

        If buffer(offset + 3) >= &H80 Then
            Return tmpLng + 4294967296
        Else
            Return tmpLng
        End If
    End Function

    Friend Shared Function readMInt32(ByVal buffer() As Byte, ByVal offset As Integer) As Integer
        Dim tmpInt As Integer
        tmpInt = buffer(offset + 3) + buffer(offset + 2) * &H100 + _
                 buffer(offset + 1) * &H10000 + (buffer(offset) And &H7F) * &H1000000
        If buffer(offset) >= &H80 Then
            Return tmpInt + &H80000000
        Else
            Return tmpInt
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


#End Region

#Region "Int64"
    Friend Shared Function readInt64(ByVal buffer() As Byte, ByVal offset As Integer) As Long
        Dim tmpLng As Long
        tmpLng = readInt32(buffer, offset)
        If tmpLng < 0 Then tmpLng = tmpLng + 4294967296
        tmpLng = tmpLng + readInt32(buffer, offset + 4) * 4294967296
        Return tmpLng
    End Function
#End Region

#Region "10進データ書き込み Int16,Int24,Int32/16/24"
    Public Shared Sub writeInt16(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And &HFF)
        buffer(offset + 1) = CByte((value And &HFF00) / &H100)
    End Sub

    Friend Shared Sub writeInt24(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And &HFF)
        buffer(offset + 1) = CByte((value And &HFF00) / &H100)
        buffer(offset + 2) = CByte((value And &HFF0000) / &H10000)
    End Sub

    Friend Shared Sub writeInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset) = CByte(value And &HFF)
        buffer(offset + 1) = CByte((value And &HFF00) / &H100)
        buffer(offset + 2) = CByte((value And &HFF0000) / &H10000)
        buffer(offset + 3) = CByte((value And &H7F000000) / &H1000000)
        If value < 0 Then buffer(offset + 3) = CByte(buffer(offset + 3) + &H80)
    End Sub

    Friend Shared Sub writeMInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset + 3) = CByte(value And &HFF)
        buffer(offset + 2) = CByte((value And &HFF00) / &H100)
        buffer(offset + 1) = CByte((value And &HFF0000) / &H10000)
        buffer(offset + 0) = CByte((value And &H7F000000) / &H1000000)
        If value < 0 Then buffer(offset + 0) = CByte(buffer(offset + 0) + &H80)
    End Sub


    Friend Shared Sub writeMInt16(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Integer)
        buffer(offset + 1) = CByte(value And &HFF)
        buffer(offset + 0) = CByte((value And &HFF00) / &H100)
    End Sub
#End Region

#Region "符号なし整数書き込み"
    Friend Shared Sub writeUInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        buffer(offset) = CByte(value And &HFFL)
        buffer(offset + 1) = CByte((value And &HFF00L) / &H100)
        buffer(offset + 2) = CByte((value And &HFF0000L) / &H10000)
        buffer(offset + 3) = CByte((value And &HFF000000) / &H1000000)
    End Sub

    Friend Shared Sub writeMUInt32(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        buffer(offset + 3) = CByte(value And &HFFL)
        buffer(offset + 2) = CByte((value And &HFF00L) / &H100)
        buffer(offset + 1) = CByte((value And &HFF0000L) / &H10000)
        buffer(offset + 0) = CByte((value And &HFF000000) / &H1000000)
    End Sub

#End Region

#Region "Int64書き込み"
    Friend Shared Sub writeInt64(ByVal buffer() As Byte, ByVal offset As Integer, ByVal value As Long)
        writeInt32(buffer, offset, value And &H7FFFFFFF)
        If (value And &H80000000L) <> 0 Then buffer(offset + 3) = CByte(buffer(offset + 3) Or &H80)
        writeInt32(buffer, offset + 4, value >> 32)
    End Sub
#End Region

#Region "数値変換"
    Public Shared Function int2UInt(ByVal value As Integer) As Long
        If value < 0 Then
            Return value + &H100000000L
        Else
            Return value
        End If
    End Function

    Public Shared Function uInt2Int(ByVal value As Long) As Integer
        Dim tmpInt As Integer
        tmpInt = value And &H7FFFFFFF
        If value >= &H80000000L Then
            Return tmpInt + &H80000000
        Else
            Return tmpInt
        End If
    End Function
#End Region

#Region "ストリングの変換 char[]/string"

    Public Shared Function byte2String(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        Dim ch As Char
        Dim i As Integer

        Dim tmp As String = ""
        i = 0
        While i < buffer.Length - offset And i < length
            If buffer(offset + i) = 0 Then
                Exit While
            End If
            ch = Chr(buffer(offset + i))
            If ch = Chr(0) Then
                ch = Chr(buffer(offset + i) * 256 + buffer(offset + 1 + i))
                i += 1
            End If
            i += 1
            tmp = tmp & ch
        End While
        Return tmp
    End Function

    Public Shared Sub string2Byte(ByVal str As String, ByVal buffer() As Byte, ByVal offset As Integer)
        Dim i As Integer
        For i = 0 To str.Length() - 1
            buffer(i + offset) = CByte(Asc(str.Chars(i)))
        Next
    End Sub

    Public Shared Function string2Byte(ByVal str As String) As Byte()
        Dim buffer(str.Length * 2) As Byte
        Dim iChar As Integer
        Dim c1, c2 As Integer
        c1 = 0
        For c2 = 0 To str.Length - 1
            iChar = Asc(str.Chars(c2)) And &HFFFF
            If iChar >= &H100 Then
                buffer(c1) = CByte(Int(iChar / &H100))
                iChar = iChar - (CInt(buffer(c1)) * &H100)
                buffer(c1 + 1) = CByte(iChar)
                c1 = c1 + 2
            Else
                buffer(c1) = CByte(iChar)
                c1 = c1 + 1
            End If
        Next
        buffer(c1) = 0
        Return copyBytes(buffer, 0, c1 + 1)
    End Function

    Public Shared Function string2Byte(ByVal str As String, ByVal codePage As Integer) As Byte()

        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(codePage)
        Dim b As Byte() = enc.GetBytes(str)
        Dim dest() As Byte = New Byte((b.Length)) {}

        copyBytes(b, 0, dest, 0, b.Length)
        dest(b.Length) = 0
        Return dest
    End Function

    Public Shared Function byte2String(ByVal buff() As Byte, ByVal offset As Integer, ByVal size As Integer, ByVal codePage As Integer) As String
        Dim i As Integer

        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(codePage)
        While (i < size)
            If buff(i + offset) = 0 Then
                size = i
                Exit While
            End If
            i += 1
        End While
        Dim tmpChars() As Char = enc.GetChars(buff, offset, size)
        Return New String(tmpChars)
    End Function

    Public Shared Function uString2Byte(ByVal str As String) As Byte()
        Dim buffer(str.Length * 2 + 1) As Byte

        Dim i As Integer = 0
        For Each c As Char In str
            buffer(i * 2) = CByte(AscW(c) Mod &H100)
            buffer(i * 2 + 1) = CByte(AscW(c) \ &H100)
            i += 1
        Next
        buffer(i * 2) = 0
        buffer(i * 2 + 1) = 0

        Return buffer
    End Function

    Public Shared Sub uString2Byte(ByVal buffer() As Byte, ByVal offset As Integer, ByVal str As String)
        Dim tmpStr() As Char
        Dim i As Integer
        tmpStr = str.ToCharArray
        For i = 0 To tmpStr.Length - 1
            writeInt16(buffer, offset, AscW(tmpStr(i)))
            offset += 2
        Next
    End Sub

    Public Shared Function muString2Byte(ByVal str As String) As Byte()
        Dim buffer(str.Length * 2 + 1) As Byte

        Dim i As Integer = 0
        For Each c As Char In str
            buffer(i * 2 + 1) = CByte(AscW(c) Mod &H100)
            buffer(i * 2) = CByte(AscW(c) \ &H100)
            i += 1
        Next
        buffer(i * 2) = 0
        buffer(i * 2 + 1) = 0

        Return buffer
    End Function

    Public Shared Sub muString2Byte(ByVal buffer() As Byte, ByVal offset As Integer, ByVal str As String)
        Dim tmpStr() As Char
        Dim i As Integer
        tmpStr = str.ToCharArray
        For i = 0 To tmpStr.Length - 1
            writeMInt16(buffer, offset, AscW(tmpStr(i)))
            offset += 2
        Next
    End Sub

    Public Shared Function byte2UString(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        Dim ch(CInt(Int(length / 2 - 1))) As Char, i As Integer
        For i = 0 To (length And &HFFFFFFFE) - 1 Step 2
            ch(i \ 2) = ChrW(readUInt16(buffer, offset + i))
            If ch(i \ 2) = ChrW(0) Then Exit For
        Next
        Return (New String(ch, 0, i \ 2))
    End Function

    Public Shared Function byte2MUString(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Integer) As String
        Dim ch(CInt(Int(length / 2 - 1))) As Char, i As Integer
        For i = 0 To (length And &HFFFFFFFE) - 1 Step 2
            ch(i \ 2) = ChrW(readMUInt16(buffer, offset + i))
            If ch(i \ 2) = ChrW(0) Then Exit For
        Next
        Return (New String(ch, 0, i \ 2))
    End Function

    Public Shared Function byte2Boolean(ByVal buffer() As Byte, _
                                        ByVal offset As Integer, _
                                        ByVal length As Integer) As Boolean()
        Dim tmpAry(length - 1) As Boolean
        Dim i As Integer

        For i = 0 To tmpAry.Length - 1
            tmpAry(i) = buffer(i + offset) <> 0
        Next
        Return tmpAry
    End Function

    Public Shared Function boolean2Byte(ByVal buffer() As Boolean) As Byte()
        Dim i As Integer, tmpBytes() As Byte = Nothing

        If Not buffer Is Nothing Then
            ReDim tmpBytes(buffer.Length - 1)

            For i = 0 To buffer.Length - 1
                If buffer(i) Then
                    tmpBytes(i) = 1
                Else
                    tmpBytes(i) = 0
                End If
            Next
        End If

        Return tmpBytes
    End Function

#End Region

#Region "データのコピー"
    ''' <summary>
    ''' バイト列を部分的に抽出する関数
    ''' </summary>
    ''' <param name="buffer">抽出元のバイト列</param>
    ''' <param name="offset">抽出の開始位置</param>
    ''' <param name="length">抽出の長さ</param>
    ''' <returns>抽出されたバイト列</returns>
    ''' <remarks>newオペレータを使わないで新しいバイト列を生成する事に注意すること</remarks>
    Public Shared Function copyBytes(ByVal buffer() As Byte, ByVal offset As Integer, ByVal length As Long) As Byte()
        Dim tmpAry() As Byte, i As Integer

        If length <= 0 Then Return buffer
        ReDim tmpAry(length - 1)
        For i = 0 To length - 1
            tmpAry(i) = buffer(offset + i)
        Next
        Return tmpAry
    End Function

    Public Shared Sub copyBytes(ByVal srcBuffer() As Byte, ByVal srcOffset As Integer, _
        ByVal destBuffer() As Byte, ByVal destOffset As Integer, ByVal length As Long)
        Dim i As Long
        For i = 0 To length - 1
            destBuffer(destOffset + i) = srcBuffer(srcOffset + i)
        Next
    End Sub

    Public Shared Function binaryOut(ByVal value As Integer) As String
        Dim i As Integer
        Dim tmp As String

        tmp = ""
        i = &H40000000
        If value < 0 Then
            tmp = "1"
        Else
            tmp = "0"
        End If
        While i > 0
            tmp &= CType(((value And i) / i), Integer).ToString
            i /= 2
        End While
        Return tmp
    End Function

    Public Shared Function hexOut(ByVal buffer() As Byte) As String
        Dim i As Integer, tmp As String

        tmp = ""
        For i = 0 To buffer.Length - 1
            If (buffer(i) And &HF0) = 0 Then
                tmp = tmp & "0" & Hex(buffer(i)) & " "
            Else
                tmp = tmp & Hex(buffer(i)) & " "
            End If
        Next
        Return tmp
    End Function


    Public Shared Function hexOut(ByVal buffer() As Byte, ByVal ofst As Integer, ByVal leng As Integer) As String
        Dim i As Integer, tmp As String

        tmp = ""
        For i = ofst To ofst + leng - 1
            If (buffer(i) And &HF0) = 0 Then
                tmp = tmp & "0" & Hex(buffer(i)) & " "
            Else
                tmp = tmp & Hex(buffer(i)) & " "
            End If
        Next
        Return tmp
    End Function


    Public Shared Function hexOut(ByVal value As Integer) As String
        Dim tmp As String, i As Integer

        tmp = Hex(value)
        For i = tmp.Length To 8 - 1
            tmp = "0" & tmp
        Next
        Return tmp
    End Function

    Private Shared Function hex2int(ByVal value As Char) As Integer
        If value < "0" Then Return 0
        If value > "F" Then Return 0
        If value <= "9" Then
            Return Asc(value) - &H30
        Else
            Return Asc(value) - &H37
        End If
    End Function

    Public Shared Function hex2int(ByVal value As String) As Integer
        Dim pos As Integer, result As Integer

        If value.Length > 8 Then Return 0
        value = value.ToUpper
        pos = 0
        result = 0
        If value.Length = 8 Then
            pos = 1
            result = hex2int(value.Chars(0))
            If result >= 8 Then
                result = result - &H10
            End If
        End If
        While pos < value.Length
            result = result * &H10 + hex2int(value.Chars(pos))
            pos += 1
        End While
        Return result
    End Function

#End Region
End Class
