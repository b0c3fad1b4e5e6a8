' Represents a video chunk with no payload: it keeps a chunk type and frame number, stores
' NullData as its data, and saves as a header whose length field is 0, the same pattern
' isDropChunk detects.
Imports System.IO

Public Class DropFrame
    Inherits RIFF00dc

    Public Sub New()
        MyBase.New()
        chkType = "00dc"
        idxType = 0
        data = New NullData()
    End Sub

    ' Construct a drop frame.
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal chType As String, ByVal length As Integer, ByVal framehandle As Integer)
        Me.New()
        Me.chkType = chType
        setFrameNum(framehandle)
    End Sub

    ' Save the drop frame
    Public Overrides Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal writer As BinaryWriter)
        Dim buffer() As Byte
        ' ReDim zero-fills, so every byte after the type and the zero length field is zero.
        ReDim buffer(getSize() - 1)
        DataConverter.string2Byte(getRIFFType(), buffer, 0)
        DataConverter.writeInt32(buffer, 4, 0)
        writer.Write(buffer, 0, buffer.Length)
    End Sub


    Public Shared Function isDropChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' A chunk counts as a drop only when the base chunk test passes and its length field is 0,
        ' which matches what saveChunk writes.
        Return RIFF00dc.isThisChunk(buffer, offset) And DataConverter.readInt32(buffer, offset + 4) = 0
    End Function
End Class
