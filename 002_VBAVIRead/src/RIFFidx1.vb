''' <summary>
''' A class that contains the <c>Array</c> of Indexes (#LIST -definitions)
''' </summary>
''' <remarks>
''' In this implementation the <c>'idx1'</c> chunk contains a dynamically
''' realloced <c>ArrayList</c> of <c>IDX1Data</c>'s. The chunk implements
''' Custom accesors.
''' <c>getRIFFType() = "idx1"</c>
''' </remarks>
Public Class RIFFidx1
    Implements IRIFFFormat
#Region "Class members"
    ''' <summary>An Array of IDX1Data's </summary>
    Public indexes As ArrayList
#End Region
#Region "Constructors"

    Public Sub New()
        indexes = New ArrayList
    End Sub
    ''' <summary>
    ''' Reading in a <c>idx1</c> chunk from the <c>RIFFFile</c>
    ''' </summary>
    ''' <param name="percent">Percentage view</param>
    ''' <param name="reader">The <c>BinaryReader</c> that reads the external <c>RIFFFile</c></param>
    ''' <param name="length">Size of the chunk</param>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        Me.New()
        Dim buffer() As Byte = New Byte(15) {}
        While length > 0
            reader.Read(buffer, 0, 16) 'we now we can read 16 chars.
            length -= 16 'so this much we'll take off from the total length. If length = -n we are reading past
            'end of chunk, but also know we shouldn't reset the reader, since that would put it EXACTLY at the 
            'start of a new RIFF container!
            Dim x As New IDX1Data
            DataConverter.copyBytes(buffer, 0, x.chunkType, 0, 4)
            x.dwFlags = DataConverter.readInt32(buffer, 4)
            x.startLocation = DataConverter.readUInt32(buffer, 8)
            x.length = DataConverter.readUInt32(buffer, 12)
            If x.length = 0 Then ' MEMENTO 20030107: 
                'This was earlier not set, but then too many frames would be regarded as 'key-frames' (=>haffazard caching).
                'On top, some really badly muxed AVI's had incorrectly placed key-frames.. (3av.avi from www.3ivx.com)
                x.dwFlags = 0
            End If
            indexes.Add(x)
        End While
        If (length And 1) = 1 Then
            reader.Read(buffer, 0, 1)
        End If

    End Sub
#End Region
#Region "methods"


    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "idx1"
    End Function

    Public Sub addData(ByVal theData As IDX1Data)
        indexes.Add(theData)
    End Sub

    Public Sub replaceIdx1(ByVal idx1 As RIFFidx1)
        indexes = idx1.indexes
    End Sub

    ''' <summary>
    ''' Argument <c>writer</c> needs to be open for writing, and it
    ''' will be writen until the End of Chunk...
    ''' </summary>
    ''' <param name="percent"></param>
    ''' <param name="reader"></param>
    ''' <param name="writer"></param>
    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer() As Byte = New Byte(7) {}
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeInt32(buffer, 4, indexes.Count * 16)
        writer.Write(buffer, 0, buffer.Length)
        buffer = New Byte(15) {}
        For Each x As IDX1Data In indexes
            DataConverter.copyBytes(x.chunkType, 0, buffer, 0, 4)
            DataConverter.writeInt32(buffer, 4, x.dwFlags)
            DataConverter.writeUInt32(buffer, 8, (x.startLocation))
            DataConverter.writeUInt32(buffer, 12, (x.length))
            writer.Write(buffer, 0, buffer.Length)
        Next x
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return (indexes.Count * 16) + 8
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
        Return "Index chunk (" + getRIFFType + ")" + vbCrLf + _
            "Number of indexes = " + indexes.Count.ToString

    End Function

#End Region
#Region "Class members"
    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "idx1"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class

''' <summary>
''' Contains one Subchunk-reference in the <c>RIFFidx1</c> chunk
''' </summary>
''' <remarks>
''' The meaning of <c>startLocation</c>  and <c>Length</c> is allegotic...
''' </remarks>
Public Class IDX1Data
    ''' <summary>4 character code for the subchunk being refered to in this index</summary>
    Public chunkType(3) As Byte
    ''' <summary>Does it represent a Key frame or not?</summary>
    Public dwFlags As Int32
    ''' <summary>
    ''' This is padded
    ''' </summary>
    ''' <remarks>'00dc' Starts at the 5. character...</remarks>
    Public startLocation As Long
    ''' <remarks>The length is not padded</remarks>
    Public length As Long
End Class
