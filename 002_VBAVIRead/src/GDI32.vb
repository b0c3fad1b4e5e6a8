''' <summary>
''' Declares two Win32 GDI entry points as shared P/Invoke methods, passing every handle and the
''' bits pointer array as 32-bit Integer values, plus the usage flag for a colour table holding
''' literal RGB entries.
''' </summary>
Public Class GDI32
    Public Declare Auto Function CreateDIBSection Lib "GDI32" (ByVal hdc As Integer, _
                                                               ByVal pbmi() As Byte, _
                                                               ByVal iUsage As Integer, _
                                                               ByVal ppvBits() As Integer, _
                                                               ByVal hSection As Integer, _
                                                               ByVal dwOffset As Integer) As Integer

    Public Declare Auto Function DeleteObject Lib "GDI32" (ByVal hObject As Integer) As Boolean

    Public Const DIB_RGB_COLORS As Integer = 0
End Class
