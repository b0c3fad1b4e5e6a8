''' <summary>
''' Reader over a BinaryReader with a 32768-byte window. It can search for a single-byte string and
''' read blocks.
''' </summary>
Public Class MyIOReader

    Private hand As IO.BinaryReader
    ''' <summary>
    ''' Brute-force search for stri within leng bytes from bufferPos. Returns the index in buffer
    ''' where the match starts, or -1.
    ''' </summary>
    Public Function findStringInBuffer(ByVal stri As String, ByVal buffer() As Byte, ByVal bufferPos As Integer, ByVal leng As Integer) As Integer
        Dim found As Boolean
        Dim stringPos As Integer
        Dim i, j, p As Integer
        stringPos = -1
        Dim sub_chars() As Char = stri.ToCharArray()
        Dim sub_bytes() As Byte = New Byte(sub_chars.Length - 1) {}

        For i = 0 To sub_chars.Length - 1
            'Messy conversion, but fairly obvious...
            sub_bytes(i) = CType(Asc(sub_chars(i)), Byte)
        Next
        j = sub_bytes.Length
        ' i counts the remaining start positions, leng - length + 1 of them. A string longer than
        ' leng is never tried, and -1 is returned.
        i = leng - j
        p = bufferPos
        While (i >= 0 And Not found)
            found = True
            j = 0
            While j < sub_bytes.Length And found
                found = (sub_bytes(j) = buffer(p + j)) And found
                j += 1
            End While
            If found Then
                stringPos = p
                Exit While
            End If
            p += 1
            i -= 1
        End While
        findStringInBuffer = stringPos
    End Function
    Private readBuffer As Byte() = New Byte(32767) {}
    Private bufferSize, pos, filePos As Integer

    Public Sub New(ByVal hand As IO.BinaryReader)
        Me.hand = hand
        Me.bufferSize = 0
        Me.pos = 0
        Me.filePos = 0
        fillBuffer()
    End Sub
    ''' <summary>
    ''' Checks whether the buffer should be filled, and loads it with data from file.
    ''' </summary>
    Public Sub fillBuffer()
        ' A refill happens only when the window is used up. A short previous read means end of
        ' file, so nothing more is read.
        If (bufferSize <= pos) Then
            If (bufferSize = 0) Then
                bufferSize = hand.Read(readBuffer, 0, 32768)
            ElseIf (bufferSize = 32768) Then
                bufferSize = hand.Read(readBuffer, 0, 32768)
                pos = 0
            End If
        ElseIf pos > 0 Then
            ' The unread tail moves to the front and the freed space is refilled. With pos 30000
            ' of 32768, 2768 bytes move and up to 30000 are read after them.
            DataConverter.copyBytes(readBuffer, pos, readBuffer, 0, bufferSize - pos)
            bufferSize += hand.Read(readBuffer, bufferSize - pos, pos)
            bufferSize -= pos
            pos = 0
        End If
    End Sub
    ''' <summary>
    ''' Seeks for the string that can be read from the current reader pos
    ''' </summary>
    ''' <param name="str">The string to look for</param>
    ''' <returns> The file pointer for where the <paramref name="str">string</paramref> was found or -1 on error.</returns>
    Public Function seekToString(ByVal str As String) As Integer
        fillBuffer()
        Dim val As Integer = findStringInBuffer(str, readBuffer, pos, bufferSize - pos)
        While val = -1
            ' Each failed attempt skips 16384 bytes. -1 is returned once the skip passes the
            ' loaded data.
            pos += 16384
            filePos += 16384
            If (pos >= bufferSize) Then
                seekToString = -1
                Exit Function
            End If
            fillBuffer()
            val = findStringInBuffer(str, readBuffer, pos, bufferSize - pos)
        End While
        filePos += val
        pos += val
        ' Offset counted from where this reader started reading, not necessarily from the file
        ' start.
        seekToString = filePos
    End Function
    ''' <summary>
    ''' Copies <paramref name="numOfBytes">numOfBytes</paramref> bytes to <paramref name="buffer"/>
    ''' </summary>
    ''' <param name="buffer">The buffer receiving the bytes read</param>
    ''' <param name="numOfBytes">The number of bytes to read</param>
    ''' <returns>How many bytes that actually read.</returns>
    Public Function readToBuffer(ByVal buffer() As Byte, ByVal numOfBytes As Integer) As Integer
        fillBuffer()
        Dim numRemBytes As Integer = numOfBytes
        Dim bufferPos As Integer = 0 'Pointer for the current place in the buffer
        Dim part As Integer ' Dummy varible for passing upwards

        Dim res As Integer = 0
        ' The loop stops early at end of data, so the result can be less than numOfBytes.
        While numRemBytes > 0 And bufferSize > pos
            If numRemBytes > bufferSize Then
                part = bufferSize
            Else : part = numRemBytes
            End If
            DataConverter.copyBytes(readBuffer, pos, buffer, bufferPos, part)
            numRemBytes -= part
            bufferPos += part
            'updating the counters
            res += part
            pos += part
            filePos += part
            'Checking for a need to read more bytes from file into buffer
            fillBuffer()
        End While
        Return res
    End Function
End Class
