Imports System
Imports System.IO
Imports System.Collections

''' <summary>
''' Represents a per-stream standard index chunk whose id is ix followed by a two-digit stream
''' number: a 24-byte header with a 64-bit base offset, then 8-byte entries of offset and length
''' held as IX01Data. It is either built empty for a stream number or parsed from a stream
''' positioned after its 8-byte header, in which case the stream number comes from the id's last two
''' characters. RIFFLIST uses getStreamNumber, qwBaseOffset and the entries to match frames to index
''' entries, and getEntrySize totals either bytes or entries depending on the indexed chunk id.
''' </summary>
Public Class RIFFix00
    Implements IRIFFFormat

    ' original format

    Private chType As String ' >"ix" + streamnumber

    Private streamNumber As Integer

    ' must type of BASE OFFS chunk.

    Public wLongsPerEntry As Integer ' 2.
    Public bIndexSubType As Byte ' 0.
    Public bIndexType As Byte ' 1.
    Public nEntriesInUse As Integer ' amount of index
    Public dwChunkId As Byte() ' need 4bytes
    Public qwBaseOffset As Long ' 8bytes
    Public dwReserved3 As Integer ' 4bytes (0)

    ' additional data

    Public indexes As New ArrayList

    ' constructor

    Private Sub New()

    End Sub

    Public Sub New(ByVal streamNum As Integer)
        MyClass.New()

        ' Stream 3 gives the id ix03; the 00 format keeps the id at four characters for numbers
        ' below 100.
        chType = "ix" + streamNum.ToString("00")
        streamNumber = streamNum

        ' pre-defined values

        wLongsPerEntry = 2
        bIndexSubType = 0
        bIndexType = 1

        ' empty

        dwReserved3 = 0
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal chkType As String, ByVal length As Integer)
        MyClass.New()

        chType = chkType
        ' The digits after ix give the number, so ix01 gives 1; isThisChunk has already checked
        ' that they are numeric.
        streamNumber = CInt(chkType.Substring(2))
        Dim buffer(23) As Byte
        ' Entry bytes left after the 24-byte header, at 8 bytes per entry.
        Dim remainLength As Integer = length - 24
        reader.Read(buffer, 0, 24)

        ' Header layout: 0 longs per entry, 2 subtype, 3 type, 4 entry count, 8 chunk id, 12 the
        ' 8-byte base offset, 20 reserved.
        wLongsPerEntry = DataConverter.readInt16(buffer, 0)
        bIndexSubType = buffer(2)
        bIndexType = buffer(3)
        nEntriesInUse = DataConverter.readInt32(buffer, 4)
        dwChunkId = DataConverter.copyBytes(buffer, 8, 4)
        qwBaseOffset = DataConverter.readInt64(buffer, 12)
        dwReserved3 = DataConverter.readInt32(buffer, 20)

        ' Entries are read until the chunk size is used up; nEntriesInUse does not set the count.
        Do While remainLength > 0

            reader.Read(buffer, 0, 8)

            ' The first four bytes of an entry go to IX01Data as its offset and the next four as
            ' its length.
            Dim data As New IX01Data( _
                        DataConverter.readInt32(buffer, 0), _
                        DataConverter.readInt32(buffer, 4))

            indexes.Add(data)

            remainLength -= 8
        Loop

        ' padding

        If (length And 1) = 1 Then
            ' Consumes the pad byte of an odd-length chunk.
            reader.Read(buffer, 0, 1)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return chType
    End Function

    Public Sub addData(ByVal theData As IX01Data)
        indexes.Add(theData)
    End Sub

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim data(7) As Byte
        Dim index As IX01Data

        ' write a name and size.

        DataConverter.string2Byte(getRIFFType, data, 0)

        ' The size word is the total minus the 8-byte id and size.
        DataConverter.writeUInt32(data, 4, getSize - 8)

        ' write data.

        writer.Write(data, 0, data.Length)

        ' write base data.

        ReDim data(23)

        DataConverter.writeInt16(data, 0, wLongsPerEntry)
        data(2) = bIndexSubType
        ' 0
        data(3) = bIndexType
        ' 1
        DataConverter.writeInt32(data, 4, nEntriesInUse)

        DataConverter.copyBytes(dwChunkId, 0, data, 8, 4)
        ' The base offset goes back at 12 as 8 bytes, as it was parsed.
        DataConverter.writeInt64(data, 12, qwBaseOffset)
        DataConverter.writeInt32(data, 20, dwReserved3)

        ' write base data

        writer.Write(data, 0, data.Length)

        ' write index data

        ReDim data(7)
        ' Each entry is written as offset then length, 8 bytes.
        For Each index In indexes
            DataConverter.writeInt32(data, 0, index.offset)
            DataConverter.writeInt32(data, 4, index.length)

            writer.Write(data, 0, data.Length)
        Next

    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' 8 header plus 24 fields plus 8 per entry: 10 entries give 112.
        Return indexes.Count * 8 + 8 + 24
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
        Return "AVI Standard Index chunk (" + getRIFFType + ")" + vbCrLf + _
               "wLongsPerEntry = " + wLongsPerEntry.ToString + vbCrLf + _
               "bIndexSubType = " + bIndexSubType.ToString + vbCrLf + _
               "bIndexType = " + bIndexType.ToString + vbCrLf + _
               "nEntriesInUse = " + nEntriesInUse.ToString + vbCrLf + _
               "dwChunkID = " + DataConverter.byte2String(dwChunkId, 0, 4) + vbCrLf + _
               "qwBaseOffset = " + qwBaseOffset.ToString + vbCrLf + _
               "dwReserved3 = " + dwReserved3.ToString + vbCrLf + _
               "Number of indexes = " + indexes.Count.ToString
    End Function

    Public Function getStreamNumber() As Integer
        Return streamNumber
    End Function

    ''' <summary>
    ''' For a chunk id ending in wb, the sum of every entry's getLength, a byte total; for any other
    ''' id, nEntriesInUse from the header rather than the number of entries in the list.
    ''' </summary>
    Public Function getEntrySize() As Integer
        If DataConverter.byte2String(dwChunkId, 0, 4).Substring(2) = "wb" Then
            ' using bytes.

            Dim i As Integer

            getEntrySize = 0

            For i = 0 To indexes.Count - 1
                getEntrySize += DirectCast(indexes(i), IX01Data).getLength
            Next
        Else
            ' using count

            getEntrySize = nEntriesInUse
        End If
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' Matches ix followed by two characters that IsNumeric accepts, such as ix00 or ix01.
        Return DataConverter.byte2String(buffer, offset, 2) = "ix" And _
                IsNumeric(DataConverter.byte2String(buffer, offset + 2, 2))
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub
End Class
