''' <summary>
''' Holds a rectangle's four edges, read as consecutive 16-bit values from a byte buffer in the
''' order left, top, right, bottom at offsets 0, 2, 4 and 6.
''' </summary>
Public Class Clipper
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
    Public Sub New()
    End Sub
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer)
        Me.New()
        readValue(buffer, offset)
    End Sub
    Public Sub readValue(ByVal buffer() As Byte, ByVal offset As Integer)
        Left = DataConverter.readInt16(buffer, offset)
        Top = DataConverter.readInt16(buffer, offset + 2)
        Right = DataConverter.readInt16(buffer, offset + 4)
        Bottom = DataConverter.readInt16(buffer, offset + 6)
    End Sub
End Class
