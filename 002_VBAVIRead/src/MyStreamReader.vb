' Reads a text file line by line through a 4096-byte buffer. If the first two bytes read as
' 0xFEFF, they are skipped and text is taken as 16-bit units. Otherwise bytes are decoded singly,
' or through the given code page when it is positive. readLine shifts and refills the buffer as it
' goes, so peek and close work on the same shared buffer and reader.
Imports System.IO
Public Class MyStreamReader
    Private reader As BinaryReader
    Private buffer As Byte() = New Byte(4095) {}
    Private bufferPoint, bufferSize As Integer
    Private isUnicode As Boolean
    Private codePage As Integer
    Public Sub New(ByVal fileName As String)
        ' The StreamReader is used only to open the file; all reading goes through the
        ' BinaryReader on its stream.
        reader = New BinaryReader(New StreamReader(fileName).BaseStream)
        bufferSize = reader.Read(buffer, 0, buffer.Length)
        bufferPoint = 0
        isUnicode = False
        If DataConverter.readUInt16(buffer, 0) = &HFEFF Then
            isUnicode = True
            bufferPoint += 2
        End If
        ' -1 means no code page, so readLine never creates an Encoding.
        codePage = -1

    End Sub
    Public Sub New(ByVal fileName As String, ByVal codePage As Integer)
        reader = New BinaryReader(New StreamReader(fileName).BaseStream)
        bufferSize = reader.Read(buffer, 0, buffer.Length)
        bufferPoint = 0
        isUnicode = False
        If DataConverter.readUInt16(buffer, 0) = &HFEFF Then
            isUnicode = True
            bufferPoint += 2
        End If
        Me.codePage = codePage
    End Sub
    Public Function readLine() As String

        Dim temp As Char
        Dim ret As String = ""
        Dim enc As Text.Encoding
        If codePage > 0 Then enc = Text.Encoding.GetEncoding(codePage)
        ' Returns Nothing once the buffer holds no unread bytes, which marks the end of the file.
        If bufferPoint >= bufferSize Then
            Return Nothing
        End If
        While bufferPoint < bufferSize
            If isUnicode Then
                If DataConverter.readUInt16(buffer, bufferPoint) = &HD Then
                    Exit While
                ElseIf DataConverter.readUInt16(buffer, bufferPoint) = &HA Then
                    Exit While
                End If
            Else
                If buffer(bufferPoint) = &HD Then
                    Exit While
                ElseIf buffer(bufferPoint) = &HA Then
                    Exit While
                End If
            End If

            If isUnicode Then
                temp = ChrW(DataConverter.readUInt16(buffer, bufferPoint))
                bufferPoint += 2
            Else

                If enc Is Nothing Then
                    temp = Chr(buffer(bufferPoint))
                    ' Without an encoding, a zero byte is dropped and the byte after it is taken
                    ' as the character, using up two bytes.
                    If temp = Chr(0) Then
                        temp = Chr((buffer(bufferPoint) * 256) + buffer(bufferPoint + 1))
                        bufferPoint += 1
                    End If

                    bufferPoint += 1
                Else
                    ' If two bytes decode to one character, they are taken as a double-byte
                    ' character; otherwise one byte is decoded.
                    If enc.GetCharCount(buffer, bufferPoint, 2) = 1 Then
                        temp = enc.GetChars(buffer, bufferPoint, 2)(0)
                        bufferPoint += 2
                    Else
                        temp = enc.GetChars(buffer, bufferPoint, 1)(0)
                        bufferPoint += 1
                    End If

                End If
            End If
            ' Once the pointer passes 2048, unread bytes are moved to the front. A refill happens
            ' only if the buffer was full. For example, with the pointer at 2050 and size 4096,
            ' 2046 bytes move, and up to 2050 more are read. A shorter earlier read means the file
            ' has ended.
            If bufferPoint > buffer.Length \ 2 Then
                DataConverter.copyBytes(buffer, bufferPoint, buffer, 0, bufferSize - bufferPoint)
                If bufferSize = buffer.Length Then
                    bufferSize -= bufferPoint
                    bufferPoint = 0
                    bufferSize += reader.Read(buffer, bufferSize, buffer.Length - bufferSize)
                Else
                    bufferSize -= bufferPoint
                    bufferPoint = 0
                End If
            End If
            ret += CType(temp, String)
        End While
        ' CR, LF or CR followed by LF each end one line and are consumed, so the next call starts
        ' on the following line.
        If isUnicode Then
            If DataConverter.readUInt16(buffer, bufferPoint) = &HD Then
                bufferPoint += 2
            End If
            If DataConverter.readUInt16(buffer, bufferPoint) = &HA Then
                bufferPoint += 2
            End If
        Else
            If buffer(bufferPoint) = &HD Then
                bufferPoint += 1
            End If
            If buffer(bufferPoint) = &HA Then
                bufferPoint += 1
            End If
        End If

        Return ret
    End Function
    Public Function peek() As Integer
        'Returns the integer value of the next character in the stream, without incrementing
        'the position pointer.
        If bufferPoint >= bufferSize Then
            peek = -1
        Else
            ' Returns the raw next byte, not a decoded character.
            peek = buffer(bufferPoint)
        End If
    End Function
    Public Sub close()
        reader.Close()
    End Sub
End Class
