''' <summary>
''' A rectangle stored as four 16 bit values (left, top, right, bottom)
''' </summary>
Public Class Clipper
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Constructor reading the rectangle from the buffer
    ''' </summary>
    ''' <param name="buffer">Byte[] that contains the data</param>
    ''' <param name="offset">The offset in buffer where the rectangle starts</param>
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        readValue(buffer, offset)
    End Sub
#End Region

#Region "Methods"
    Public Sub readValue(ByVal buffer() As Byte, ByVal offset As Integer)
        Left = DataConverter.readInt16(buffer, offset)
        Top = DataConverter.readInt16(buffer, offset + 2)
        Right = DataConverter.readInt16(buffer, offset + 4)
        Bottom = DataConverter.readInt16(buffer, offset + 6)
    End Sub
#End Region
End Class
