Imports System
Imports System.IO
Imports System.Collections

''' <summary>
''' Represents a base index chunk: a 24-byte header followed by fixed-size entries, each held as an
''' IndxData with a 64-bit offset, a 32-bit length and a frame number. One constructor builds a
''' header with 126 zero entries; another parses the chunk from a stream positioned just after its
''' 8-byte header. saveChunk writes id and size, then the header fields at the same offsets they are
''' parsed from, then every entry.
''' </summary>
Public Class RIFFindx
    Implements IRIFFFormat

    ' original format

    ' must type of BASE OFFS chunk.

    Public wLongsPerEntry As Integer ' 4.
    Public bIndexSubType As Byte ' 0.
    Public bIndexType As Byte ' 0.
    Public nEntriesInUse As Integer ' amount of index
    Public dwChunkId As Byte() ' need 4bytes
    Public dwReserved1 As Integer ' 4bytes (0)
    Public dwReserved2 As Integer ' 4bytes (0)
    Public dwReserved3 As Integer ' 4bytes (0)

    ' additional data

    Public indexes As New ArrayList

    ' constructor

    Private Sub New()

    End Sub

    ''' <summary>
    ''' nEntriesInUse takes streamCount while the list holds 126 zero entries, so getSize reports
    ''' 126 * 16 + 32 = 2048 bytes.
    ''' </summary>
    Public Sub New(ByVal streamCount As Integer)
        MyClass.New()

        ' pre-defined values

        wLongsPerEntry = 4
        bIndexSubType = 0
        bIndexType = 0

        nEntriesInUse = streamCount

        ' empty

        dwReserved1 = 0
        dwReserved2 = 0
        dwReserved3 = 0

        Dim i As Integer

        For i = 0 To 125

            indexes.Add(New IndxData(0, 0, 0))

        Next
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal length As Integer)
        MyClass.New()

        Dim buffer(23) As Byte
        ' Entry bytes left after the 24-byte header: length 56 leaves 32, two 16-byte entries.
        Dim remainLength As Integer = length - 24
        reader.Read(buffer, 0, 24)

        ' Header fields sit at fixed offsets: 0 longs per entry, 2 subtype, 3 type, 4 entry count,
        ' 8 chunk id, 12 to 23 reserved.
        wLongsPerEntry = DataConverter.readInt16(buffer, 0)
        bIndexSubType = buffer(2)
        bIndexType = buffer(3)
        nEntriesInUse = DataConverter.readInt32(buffer, 4)
        dwChunkId = DataConverter.copyBytes(buffer, 8, 4)
        dwReserved1 = DataConverter.readInt32(buffer, 12)
        dwReserved2 = DataConverter.readInt32(buffer, 16)
        dwReserved3 = DataConverter.readInt32(buffer, 20)

        ' Entries are read until the chunk size is used up; nEntriesInUse does not set the count.
        Do While remainLength > 0

            reader.Read(buffer, 0, wLongsPerEntry * 4)

            ' Each entry is parsed as an 8-byte offset at 0, a length at 8 and a frame number at
            ' 12.
            Dim data As New IndxData( _
            DataConverter.readInt64(buffer, 0), _
            DataConverter.readInt32(buffer, 8), _
            DataConverter.readInt32(buffer, 12))

            indexes.Add(data)

            remainLength -= 16
        Loop

        ' padding

        If (length And 1) = 1 Then
            ' Consumes the pad byte of an odd-length chunk.
            reader.Read(buffer, 0, 1)
        End If
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "indx"
    End Function

    Public Sub addData(ByVal theData As IndxData)
        indexes.Add(theData)
    End Sub

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim data(7) As Byte
        Dim index As IndxData

        ' write a name and size.

        DataConverter.string2Byte(getRIFFType, data, 0)

        ' The size word is the total minus the 8-byte id and size.
        DataConverter.writeUInt32(data, 4, getSize - 8)

        ' write data.

        writer.Write(data, 0, data.Length)

        ' write base data.

        ReDim data(23)

        ' Same layout the stream constructor reads, so a parsed chunk is written back field for
        ' field.
        DataConverter.writeInt16(data, 0, wLongsPerEntry)
        data(2) = bIndexSubType
        ' 0
        data(3) = bIndexType
        DataConverter.writeInt32(data, 4, nEntriesInUse)

        DataConverter.copyBytes(dwChunkId, 0, data, 8, 4)
        DataConverter.writeInt32(data, 12, dwReserved1)
        DataConverter.writeInt32(data, 16, dwReserved2)
        DataConverter.writeInt32(data, 20, dwReserved3)

        ' write base data

        writer.Write(data, 0, data.Length)

        ' write index data

        ReDim data(wLongsPerEntry * 4 - 1)

        ' Each entry fills a wLongsPerEntry * 4 byte buffer, 16 bytes when it is 4, with offset,
        ' length and frame number at 0, 8 and 12.
        For Each index In indexes
            DataConverter.writeInt64(data, 0, index.baseOffset)
            DataConverter.writeUInt32(data, 8, index.length)
            DataConverter.writeInt32(data, 12, index.frameNum)

            writer.Write(data, 0, data.Length)
        Next

    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' Header 8 plus fields 24 plus entries: three entries of 4 longs give 3 * 16 + 32 = 80.
        Return indexes.Count * wLongsPerEntry * 4 + 8 + 24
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
        Return "Base Index Form (" + getRIFFType + ")" + vbCrLf + _
               "wLongsPerEntry = " + wLongsPerEntry.ToString + vbCrLf + _
               "bIndexSubType = " + bIndexSubType.ToString + vbCrLf + _
               "bIndexType = " + bIndexType.ToString + vbCrLf + _
               "nEntriesInUse = " + nEntriesInUse.ToString + vbCrLf + _
               "dwChunkID = " + DataConverter.byte2String(dwChunkId, 0, 4) + vbCrLf + _
               "dwReserved1 = " + dwReserved1.ToString + vbCrLf + _
               "dwReserved2 = " + dwReserved2.ToString + vbCrLf + _
               "dwReserved3 = " + dwReserved3.ToString + vbCrLf + _
               "Number of indexes = " + indexes.Count.ToString
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' Case-sensitive match on the four id bytes.
        Return DataConverter.byte2String(buffer, offset, 4) = "indx"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
