''' <summary>
''' Scans an MPEG-1 system stream pack by pack and records each pack, and the end code, as an entry
''' in streamList. The constructor walks the stream once. At each pack header it decodes the system
''' clock reference and mux rate, then steps over system headers and packets by their length fields
''' until a code that is neither closes the pack, and records the pack's start, length and counts.
''' MPGFile.handleData checks the first five bytes and builds an M1PFile only for MPEG-1 packs.
''' parseFile then hands one recorded pack, without its 12-byte header, to M1Pack.
''' </summary>
Friend Class M1PFile
    Inherits IStreamFile
    Private name As String

    Friend Shared Function ts2str(ByVal ts As Long) As String
        ' Timestamps are shown in hexadecimal.
        Return Hex(ts)
    End Function
    Public Sub New(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer)
        Me.name = name
        Me.stmData = data

        Dim fSize As Long = data.getSize

        percent.resetPercentage("Parsing MPG file", Color.Crimson)
        percent.changePercentage(0, fSize)
        Dim pos As Long = 0
        Dim buf(11) As Byte
        Dim chunkCount As Integer = 0
        Do
            ' A zero-byte read means the scan has reached the end of the stream.
            If data.getRealData(buf, 0, pos, 12) = 0 Then
                Exit Do
            End If
            percent.changePercentage(pos)
            Dim chunkStart As Long

            ' 442 is the pack start code and 441 the end code; any other code stops the scan.
            If DataConverter.readMInt32(buf, 0) = 442 Then
                ' Pack Header
                chunkStart = pos
                pos += 12

                ' Read SCR and mux rate
                Dim ph0 As Long = buf(4) And &HE&
                Dim ph1 As Long = (DataConverter.readMInt16(buf, 5) And &HFFFE&)
                Dim ph2 As Int32 = (DataConverter.readMInt16(buf, 7) And &HFFFF) \ 2
                ' The 33-bit SCR is stored as 3 + 15 + 15 bits with marker bits between them. ph0
                ' keeps bits 1-3 of byte 4, so multiplying by 2^29 puts them at bits 30-32. ph1
                ' keeps the top 15 bits of its word and is scaled by 2^14 to bits 15-29. ph2 is
                ' halved to drop its marker bit.
                Dim SCR As Long = ph0 * &H20000000& + ph1 * &H4000& + ph2
                ' Bytes 9-11 hold a marker, the 22-bit mux rate and another marker; the mask and
                ' the halving remove both markers.
                Dim MRate As Integer = (DataConverter.readMInt32(buf, 8) And &H7FFFFE) \ 2

                ' Find number of packets
                Dim numHeader As Integer = 0
                Dim numPacket As Integer = 0
                Do
                    ' A short read at the end of the data ends the pack, as any other code does.
                    If data.getRealData(buf, 0, pos, 6) < 6 Then Array.Clear(buf, 0, 6)
                    ' System headers and packets carry a 16-bit length after their 4-byte code, so
                    ' the next item is 6 + length bytes on. A packet is any 00 00 01 prefix with a
                    ' code above 443.
                    If DataConverter.readMInt32(buf, 0) = 443 Then
                        ' system header
                        numHeader += 1
                        pos += DataConverter.readMInt16(buf, 4) + 6
                    ElseIf (DataConverter.readMInt32(buf, 0) And &HFFFFFF00) = &H100 And DataConverter.readMInt32(buf, 0) > 443 Then
                        ' Packet
                        numPacket += 1
                        pos += DataConverter.readMInt16(buf, 4) + 6
                    Else
                        ' The first other code closes the pack; its length runs from the pack
                        ' start to here, and the outer loop reads this code again.
                        chunkCount += 1
                        Dim mpg As New IStreamFile.StmFileData
                        mpg.name = "pack " + chunkCount.ToString
                        mpg.start = chunkStart
                        mpg.leng = pos - chunkStart
                        mpg.value = "No of Header: " + numHeader.ToString + vbCrLf
                        mpg.value = mpg.value + "No of Packet: " + numPacket.ToString + vbCrLf
                        mpg.value = mpg.value + "Data Start: " + mpg.start.ToString + vbCrLf
                        mpg.value = mpg.value + "Data Length: " + mpg.leng.ToString + vbCrLf
                        mpg.value = mpg.value + "system_clock_reference: " + M1PFile.ts2str(SCR) + vbCrLf
                        mpg.value = mpg.value + "mux_rate: " + MRate.ToString + vbCrLf
                        streamList.Add(mpg)
                        Exit Do
                    End If
                Loop

            ElseIf DataConverter.readMInt32(buf, 0) = 441 Then ' ISO_11172_END_CODE
                Dim mpg As New IStreamFile.StmFileData
                mpg.name = "iso_11172_end_code"
                mpg.start = pos
                mpg.leng = 4
                mpg.value = "End of file"
                streamList.Add(mpg)
                Exit Do
            Else
                Exit Do
            End If
        Loop
        percent.close()
    End Sub
    Public Overrides Function getName() As String
        Return name + " (MPEG-1)"
    End Function
    Public Overrides Function getText() As String
        Return ""
    End Function
    Public Overrides Function parseFile(ByVal index As Integer) As IStreamFile
        If index < 0 Or index >= streamList.Count Then
            Return Nothing
        Else
            Dim mpg As IStreamFile.StmFileData = streamList(index)
            ' Skips the 12-byte pack header, so M1Pack receives only the system headers and
            ' packets.
            Return New M1Pack(getName + " - " + getName(index), stmData, mpg.start + 12, mpg.leng - 12)
        End If
    End Function
End Class
Friend Class MPGFile
    Implements IFileHandler

    Public Sub New()

    End Sub

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("MPEG-1 System Stream", "*.MPG")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal [percent] As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(4) As Byte
        data.getRealData(buf, 0, 0, 5)

        Dim file As IFile

        ' An MPEG-1 pack header has 0010 in the top four bits of byte 4; for anything else file
        ' stays Nothing, which is what handleData returns.
        If DataConverter.readMInt32(buf, 0) = 442 And (buf(4) And &HF0) = &H20 Then
            file = New M1PFile(name, data, percent)
        Else
            'MP2S
            ' not supported
        End If
        Return file
    End Function
End Class
