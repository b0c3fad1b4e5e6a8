''' <summary>
''' Reads the MPEG-2 video sequence header at the start of an IStreamData and exposes its fields as
''' public values. The constructor passes the stream to parseM2VData, which checks the 00 00 01 B3
''' start code and the marker bit, unpacks size, aspect, frame rate, bit rate and buffer size from
''' fixed bit positions, and fills the intra and non-intra quantiser matrices from zigzag-ordered
''' header bytes or from defaults. If a sequence extension (00 00 01 B5) follows, its extension bits
''' are added above the base fields; otherwise those fields keep their shorter base values.
''' isThisSupported repeats the header test on a raw buffer so a caller can check a stream before
''' constructing.
''' </summary>
Public Class M2VFile
    Public frameList As ArrayList

    Public width, height, aspect_ratio, frame_rate As Integer
    Public bit_rate, vbv_buffer As Integer
    Public intraQ As Short()(), interQ As Short()()
    Public chromaFormat As Integer

    Public ReadOnly defIntraQ0() As Short = New Short(7) {8, 16, 19, 22, 26, 27, 29, 34}
    Public ReadOnly defIntraQ1() As Short = New Short(7) {16, 16, 22, 24, 27, 29, 34, 37}
    Public ReadOnly defIntraQ2() As Short = New Short(7) {19, 22, 26, 27, 29, 34, 34, 38}
    Public ReadOnly defIntraQ3() As Short = New Short(7) {22, 22, 26, 27, 29, 34, 37, 40}
    Public ReadOnly defIntraQ4() As Short = New Short(7) {22, 26, 27, 29, 32, 35, 40, 48}
    Public ReadOnly defIntraQ5() As Short = New Short(7) {26, 27, 29, 32, 35, 40, 48, 58}
    Public ReadOnly defIntraQ6() As Short = New Short(7) {26, 27, 29, 34, 38, 46, 56, 69}
    Public ReadOnly defIntraQ7() As Short = New Short(7) {27, 29, 35, 38, 46, 56, 69, 83}
    Public ReadOnly defIntraQ()() As Short = New Short(7)() {defIntraQ0, defIntraQ1, defIntraQ2, defIntraQ3, defIntraQ4, defIntraQ5, defIntraQ6, defIntraQ7}

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parseM2VData(data, percent)
    End Sub

    Private Sub parseM2VData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim offset As Integer = 0
        Dim temp() As Byte
        frameList = New ArrayList()
        percent.resetPercentage("Parsing M2V data", Color.CadetBlue)
        percent.changePercentage(0, data.getSize)

        temp = data.getRealData(offset, 140)
        ' The start code bytes 00 00 01 B3 compare equal to &H1B3, so readMInt32 reads the most
        ' significant byte first. Bit 5 of byte 10 is the marker bit that follows the bit-rate
        ' field.
        If (DataConverter.readMInt32(temp, 0) <> &H1B3) Or (temp(10) And (1 << 5)) <> (1 << 5) Then
            Throw New Exception("Error in file format")
        End If
        ' Bytes 4 to 6 hold two 12-bit sizes. Reading bytes 2 to 5 and dropping 4 bits leaves the
        ' width in the low 12 bits, while bytes 3 to 6 end exactly on the height.
        width = (DataConverter.readMInt32(temp, 2) \ 16) And &HFFF
        height = DataConverter.readMInt32(temp, 3) And &HFFF
        aspect_ratio = temp(7) \ 16
        frame_rate = temp(7) And &HF
        ' The 18-bit bit rate ends 6 bits before the end of byte 10 (the marker plus 5 vbv bits).
        ' The 10-bit vbv size ends 3 bits before the end of byte 11 (constrained flag, load flag
        ' and the first matrix bit).
        bit_rate = (DataConverter.readMInt32(temp, 7) \ 64) And &H3FFFF
        vbv_buffer = (DataConverter.readMInt32(temp, 8) \ 8) And &H3FF

        offset = 11

        intraQ = New Short(7)() {}
        interQ = New Short(7)() {}

        Dim i, j As Integer
        i = 0
        Do While i < 8
            intraQ(i) = New Short(8) {}
            interQ(i) = New Short(8) {}
            i += 1
        Loop

        ' Bit 1 of byte 11 is the intra-matrix load flag. When it is set, the 64 values start at
        ' bit 0 of byte 11, one bit off byte alignment, so each value is the low bit of one byte
        ' followed by the top 7 bits of the next.
        If (temp(11) And 2) = 2 Then
            Dim askShift As Boolean = False
            i = 0 : j = 0
            ' The askShift walk covers the anti-diagonals in zigzag order, (0,0), (1,0), (0,1),
            ' (0,2), (1,1), (2,0) and so on, writing (7,7) last when i + j is 14, and it consumes
            ' exactly 64 bytes. Because i advances along a row, the matrices are stored as
            ' [column][row].
            While i + j < 15
                intraQ(i)(j) = CShort((temp(offset) And 1) * 128 + (temp(offset + 1) \ 2))
                If askShift Then
                    If j = 7 Then
                        i += 1 : askShift = False
                    ElseIf i = 0 Then
                        j += 1 : askShift = False
                    Else
                        i -= 1 : j += 1
                    End If
                Else
                    If j = 0 Then
                        i += 1 : askShift = True
                    ElseIf i = 7 Then
                        j += 1 : askShift = True
                    Else
                        i += 1 : j -= 1
                    End If
                End If
                offset += 1
            End While
        Else
            For i = 0 To 7
                For j = 0 To 7
                    ' The default table is written row by row, so it is transposed here into the
                    ' same [column][row] layout that the zigzag path produces.
                    intraQ(i)(j) = defIntraQ(j)(i)
                Next
            Next
        End If

        ' offset is now 11 when no intra matrix was loaded and 75 when one was. In both cases bit
        ' 0 of that byte is the non-intra load flag.
        If (temp(offset) And 1) = 1 Then
            ' Once the flag byte is passed, the non-intra values are byte-aligned and are read
            ' whole, in the same zigzag order.
            offset += 1

            Dim askShift As Boolean = False
            i = 0 : j = 0
            While i + j < 15
                interQ(i)(j) = temp(offset)
                If askShift Then
                    If j = 7 Then
                        i += 1 : askShift = False
                    ElseIf i = 0 Then
                        j += 1 : askShift = False
                    Else
                        i -= 1 : j += 1
                    End If
                Else
                    If j = 0 Then
                        i += 1 : askShift = True
                    ElseIf i = 7 Then
                        j += 1 : askShift = True
                    Else
                        i += 1 : j -= 1
                    End If
                End If
                offset += 1
            End While
        Else
            ' Skipping the flag byte leaves offset just past the header, as in the loaded case,
            ' and every non-intra weight defaults to 16.
            offset += 1
            For i = 0 To 7
                For j = 0 To 7
                    interQ(i)(j) = 16
                Next
            Next
        End If

        ' The first fetch of 140 bytes matches a header that loads both matrices (11 + 64 + 1 +
        ' 64), so offset is always inside it.
        temp = data.getRealData(offset, 10)
        If DataConverter.readMInt32(temp, 0) <> &H1B5 Then
            ' Without the extension start code, the extension-based additions below are skipped
            ' and chromaFormat keeps its default of 0.
            Exit Sub
        End If
        ' Byte 5 holds chroma_format in bits 2-1 and the high bit of the 2-bit width extension in
        ' bit 0. Byte 6 holds that extension's low bit in bit 7 and the height extension in bits
        ' 6-5, and both extensions are scaled to bits 13 and 12, so a width extension of 1 adds
        ' 4096.
        chromaFormat = (temp(5) And 6) \ 2
        width += (temp(5) And 1) * (1 << 13) + (temp(6) And &H80) * (1 << 5)
        height += (temp(6) And &H60) * (1 << 7)
        ' The 12-bit bit-rate extension occupies bits 28 to 17 of bytes 6 to 9. Doubling moves it
        ' to bits 29 to 18, just above the 18-bit base, and the mask removes everything else.
        bit_rate += (DataConverter.readMInt32(temp, 6) * 2) And &H3FFC0000
        ' Byte 8 is the 8-bit vbv extension, placed above the 10-bit base.
        vbv_buffer += temp(8) * (1 << 10)
    End Sub

    Public Shared Overloads Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' Applies the same header test as parseM2VData, but at any offset of a raw buffer, which
        ' must reach at least offset + 10.
        Return (DataConverter.readMInt32(buffer, offset) = &H1B3) And (buffer(offset + 10) And (1 << 5)) = (1 << 5)
    End Function
End Class
