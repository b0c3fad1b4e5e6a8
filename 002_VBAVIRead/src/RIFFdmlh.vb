''' <summary>
''' Contains additional information for the <c>Open-DML</c> standard.
''' Currently only the Total number of frames is supported
''' </summary>
''' <remarks>
''' I've never seen this data with other data than the total number of frames.. so
''' the rest of the data is not implemented.
''' <c>getRIFFType() = "dmlh"</c>
''' </remarks>
Public Class RIFFdmlh
    Implements IRIFFFormat
#Region "Class members"
    Public dwFrames As Integer
    Public data() As Byte
#End Region
#Region "Constructors"
    ''' <summary>
    ''' Constructor reading a <c>'dmlh'</c> chunk from file
    ''' </summary>
    ''' <param name="percent">Interface for viewing progress...</param>
    ''' <param name="reader">The stream that reads out the data</param>
    ''' <param name="length">The member reads out <c>length</c>
    '''bytes from the stream <c>reader</c></param>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        Me.New()
        ReDim Me.data(length - 5)
        reader.Read(data, 0, 4)
        dwFrames = DataConverter.readInt32(data, 0)
        reader.Read(data, 0, length - 4)
        If (length And 1) = 1 Then reader.BaseStream.Seek(1, IO.SeekOrigin.Current)
    End Sub

    Public Sub New()
        Me.data = New Byte((4 * 61) - 1) {}
    End Sub

#End Region
#Region "methods"
    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return "dmlh"
    End Function

    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer() As Byte = New Byte(getSize() - 1 + (getSize() And 1)) {}
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeUInt32(buffer, 4, getSize() - 8)
        DataConverter.writeInt32(buffer, 8, dwFrames)
        DataConverter.copyBytes(Me.data, 0, buffer, 12, Me.data.Length)
        If (getSize() And 1) Then
            buffer(buffer.Length - 1) = 0
        End If
        writer.Write(buffer, 0, buffer.Length)

    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return (data.Length) + 12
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

    Public Overrides Function toString() As String
        Return "dmlh chunk" + vbCrLf + _
            "Size = " + (data.Length + 4).ToString + vbCrLf + _
            "Total number of frames = " + dwFrames.ToString
    End Function
#End Region

#Region "Class functions"
    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "dmlh"
    End Function

    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
