''' <summary>
''' Walks a byte range of a stream and records one entry per system header or packet, each with a
''' text description of its decoded fields, using the MPEG-1 system-layer field names. Every unit
''' starts with a 4-byte start code and a 16-bit length in bytes 4–5, so the scan advances by that
''' length plus 6. Entries go into the inherited streamList, which the base class exposes. getText
''' and parseFile add nothing further.
''' </summary>
Friend Class M1Pack
    Inherits IStreamFile


    Dim name As String


    Public Sub New(ByVal name As String, ByVal data As IStreamData, ByVal start As Long, ByVal leng As Integer)
        Me.name = name
        stmData = data
        Dim pointer As Long
        ' Scanning stops at start + leng or at the first unit that cannot be classified. A length
        ' field of 12 moves the pointer 18 bytes.
        Dim endPointer As Long = start + leng
        pointer = start
        Dim buf(5) As Byte
        Dim i As Integer
        While pointer < endPointer
            data.getRealData(buf, 0, pointer, 6)
            If DataConverter.readMInt32(buf, 0) = &H1BB Then
                Dim lab As Byte() = data.getRealData(pointer + 6, DataConverter.readMInt16(buf, 4))
                ' rate_bound is the first four payload bytes shifted right 9 bits and masked to 22
                ' bits. The flags are single bits: lab(3) = &H07 gives audio_bound 1, fixed_flag 1
                ' and CSPS_flag 1.
                Dim rate_bound As Integer = (DataConverter.readMInt32(lab, 0) \ 512) And &H3FFFFF
                Dim audio_bound As Integer = lab(3) \ 4
                Dim fixed_flag As Integer = (lab(3) \ 2) And 1
                Dim CSPS_flag As Integer = lab(3) And 1
                Dim system_audio_lock_flag As Integer = (lab(4) \ 128) And 1
                Dim system_video_lock_flag As Integer = (lab(4) \ 64) And 1
                Dim video_bound As Integer = lab(4) And 31
                Dim i4 As Integer
                Dim piBounds As New Collections.ArrayList
                i4 = 6
                ' From byte 6, the payload is read in 3-byte groups. Only groups whose first byte
                ' has its top bit set are reported, each with its scale bit and a 13-bit size.
                While i4 < lab.Length
                    If (lab(i4) And &H80) = &H80 Then
                        Dim stdScale As Integer = (lab(i4 + 1) \ 32) And 1
                        Dim stdSize As Integer = DataConverter.readMInt16(lab, i4 + 1) And &H1FFF
                        piBounds.Add("Stream 0x" + Hex(lab(i4)) + " STD_buffer_bound_scale=" + stdScale.ToString + ", STD_buffer_size_bound=" + stdSize.ToString)
                    End If
                    i4 += 3
                End While

                Dim item As New StmFileData
                item.name = "Stream Header"
                item.start = pointer
                item.leng = DataConverter.readMInt16(buf, 4) + 6
                item.value = "Header Start: " + item.start.ToString + ControlChars.NewLine
                item.value += "Header Length: " + item.leng.ToString + ControlChars.NewLine
                item.value += "rate_bound: " + rate_bound.ToString + ControlChars.NewLine
                item.value += "audio_bound: " + audio_bound.ToString + ControlChars.NewLine
                item.value += "fixed_flag: " + fixed_flag.ToString + ControlChars.NewLine
                item.value += "CSPS_flag: " + CSPS_flag.ToString + ControlChars.NewLine
                item.value += "system_audio_lock_flag: " + system_audio_lock_flag.ToString + ControlChars.NewLine
                item.value += "system_video_lock_flag: " + system_video_lock_flag.ToString + ControlChars.NewLine
                item.value += "video_bound: " + video_bound.ToString + ControlChars.NewLine
                For Each s As String In piBounds
                    item.value += s + ControlChars.NewLine
                Next

                streamList.Add(item)
                pointer += DataConverter.readMInt16(buf, 4) + 6
            ElseIf (DataConverter.readMInt32(buf, 0) And &HFFFFFF00) = &H100 And DataConverter.readMInt32(buf, 0) > &H1BB Then
                Dim lab As Byte() = data.getRealData(pointer + 6, DataConverter.readMInt16(buf, 4))
                ' i numbers packets only, starting from 1; system headers are not counted.
                i += 1
                Dim item As New StmFileData
                item.name = "Packet " + i.ToString
                item.start = pointer
                item.leng = DataConverter.readMInt16(buf, 4) + 6
                item.value = "Packet Start: " + item.start.ToString + ControlChars.NewLine
                item.value += "Packet Length: " + item.leng.ToString + ControlChars.NewLine
                Dim streamType As String = ""
                If buf(3) = &HBC Then
                    streamType = "reserved stream"
                ElseIf buf(3) = &HBD Then
                    streamType = "private_stream_1"
                ElseIf buf(3) = &HBE Then
                    streamType = "padding stream"
                ElseIf buf(3) = &HBF Then
                    streamType = "private_stream_2"
                ElseIf (buf(3) And &HE0) = &HC0 Then
                    streamType = "Audio stream " + ((buf(3) And &H1F)).ToString
                ElseIf (buf(3) And &HF0) = &HE0 Then
                    streamType = "Video stream " + ((buf(3) And &HF)).ToString
                ElseIf (buf(3) And &HF0) = &HF0 Then
                    streamType = "Data stream " + ((buf(3) And &HF)).ToString
                End If
                item.value += "Stream Id: 0x" + Hex(buf(3)) + " (" + streamType + ")" + ControlChars.NewLine

                Dim pointer2 As Integer = 0
                ' For stream id 0xBF no header fields are parsed, so the whole payload counts as
                ' data.
                If DataConverter.readMInt32(buf, 0) = &H1BF Then
                Else


                    ' Leading bytes with the top bit set are counted as stuffing, and pointer2
                    ' then indexes the first byte after them.
                    While (lab(pointer2) And &H80) = &H80
                        pointer2 += 1
                    End While
                    item.value += "stuffing_byte: " + pointer2.ToString + ControlChars.NewLine

                    ' Top two bits 01 mark a 2-byte STD buffer field.
                    If (lab(pointer2) And &HC0) = &H40 Then
                        Dim stdScale As Integer = (lab(pointer2) \ 32) And 1
                        Dim stdSize As Integer = DataConverter.readMInt16(lab, pointer2) And &H1FFF
                        item.value += "STD_buffer_scale: " + stdScale.ToString + ControlChars.NewLine
                        item.value += "STD_buffer_size: " + stdSize.ToString + ControlChars.NewLine
                        pointer2 += 2
                    End If

                    Dim ptm, dtm As Long
                    ' High nibble 2 means a presentation timestamp only (5 bytes). High nibble 3
                    ' means presentation and decoding timestamps (10 bytes).
                    If (lab(pointer2) And &HF0) = &H20 Then
                        ' The 33-bit value is built from three parts, each dropping its marker
                        ' bit. The first byte masked by &HE is scaled by 2^29, the next 16 bits
                        ' without their low bit are multiplied by 16384, and the last 16 bits are
                        ' halved. For a first byte of &H21 with 16-bit reads of 1 and 3, ptm = 0 +
                        ' 0 + 1 = 1.
                        ptm = (CLng(lab(pointer2)) And &HE) * &H20000000L + (DataConverter.readMInt16(lab, pointer2 + 1) And &HFFFE) * 16384L + (DataConverter.readMInt16(lab, pointer2 + 3) And &HFFFF) \ 2
                        item.value += "presentation_time_stamp: " + M1PFile.ts2str(ptm) + ControlChars.NewLine
                        pointer2 += 5
                    ElseIf (lab(pointer2) And &HF0) = &H30 Then
                        ptm = (CLng(lab(pointer2)) And &HE) * &H20000000L + (DataConverter.readMInt16(lab, pointer2 + 1) And &HFFFE) * 16384L + (DataConverter.readMInt16(lab, pointer2 + 3) And &HFFFF) \ 2
                        item.value += "presentation_time_stamp: " + M1PFile.ts2str(ptm) + ControlChars.NewLine
                        pointer2 += 5
                        dtm = (CLng(lab(pointer2)) And &HE) * &H20000000L + (DataConverter.readMInt16(lab, pointer2 + 1) And &HFFFE) * 16384L + (DataConverter.readMInt16(lab, pointer2 + 3) And &HFFFF) \ 2
                        item.value += "decoding_time_stamp: " + M1PFile.ts2str(dtm) + ControlChars.NewLine
                        pointer2 += 5
                    ElseIf lab(pointer2) = &HF Then
                        pointer2 += 1
                    Else
                        ' Any other byte leaves the outer loop and ends the scan, and this packet
                        ' is not added.
                        Exit While
                    End If

                End If

                ' Data length is the payload minus the stuffing, buffer and timestamp bytes just
                ' consumed.
                item.value += "Data Length: " + (lab.Length - pointer2).ToString + ControlChars.NewLine
                streamList.Add(item)
                pointer += DataConverter.readMInt16(buf, 4) + 6
            Else
                Exit While
            End If
        End While
    End Sub

#Region "IFile Members"

    Public Overrides Function getName() As String
        Return name
    End Function

#End Region

#Region "IStreamFile Members"

    ''' <summary>
    ''' This stream offers neither text nor nested parsing.
    ''' </summary>
    Public Overrides Function getText() As String
        Return ""
    End Function

    Public Overrides Function parseFile(ByVal index As Integer) As IStreamFile
        Return Nothing
    End Function

#End Region
End Class
