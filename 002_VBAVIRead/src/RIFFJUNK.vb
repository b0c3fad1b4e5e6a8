Imports System
Imports System.IO

''' <summary>
''' Represents a filler chunk whose payload is kept as raw bytes. It is either read from a stream
''' after the caller has consumed the 8-byte header, or created at a given size, zero-filled and
''' stamped at its start with a program identification string. saveChunk rebuilds the header and
''' appends a zero pad byte for odd sizes.
''' </summary>
Public Class RIFFJUNK
    Implements IRIFFFormat

    ' junk data

    Public junkData() As Byte

    ' constructor

    Public Sub New()
    End Sub

    Public Sub New(ByVal size As Integer)
        ' Payload of size bytes, cleared from the last index down before the text is placed at the
        ' start.
        ReDim junkData(size - 1)

        Dim i As Integer = junkData.Length
        Do While i > 0
            i -= 1
            junkData(i) = 0
        Loop

        ' Text goes at payload offset 0; the rest of the payload stays zero.
        DataConverter.string2Byte("AVIRead " + AVIRead.versionText, junkData, 0)

    End Sub

    ' constructor

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal length As Integer)
        MyClass.New()

        ' allocate 

        ReDim junkData(length - 1)

        ' read.

        reader.Read(junkData, 0, length)

        ' padding

        If (length And 1) = 1 Then
            ' The pad byte of an odd-length chunk is skipped by seeking rather than by reading.
            reader.BaseStream.Seek(1, SeekOrigin.Current)
        End If

    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "JUNK"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        ' Upper bound rounds the total up to even: 9 payload bytes give getSize 17 and bound 17,
        ' so 18 bytes.
        Dim data(CInt(getSize - 1 + (getSize And 1))) As Byte

        ' write a name and size.

        DataConverter.string2Byte(getRIFFType, data, 0)

        ' The size word is the payload only, the total minus the 8-byte header.
        DataConverter.writeUInt32(data, 4, getSize - 8)

        ' copy the data

        DataConverter.copyBytes(junkData, 0, data, 8, junkData.Length)

        ' padding

        If getSize And 1 Then
            data(data.Length - 1) = 0
        End If

        writer.Write(data, 0, data.Length)
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' Header included, pad byte not; the list that holds this chunk adds the pad.
        Return junkData.Length + 8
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
        Return "JUNK chunk" + vbCrLf + _
                "Size = " + junkData.Length.ToString + vbCrLf + _
                "String = " + DataConverter.byte2String(junkData, 0, junkData.Length)
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' Case-sensitive match on the four id bytes.
        Return DataConverter.byte2String(buffer, offset, 4) = "JUNK"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        MyBase.Finalize()
    End Sub

End Class
