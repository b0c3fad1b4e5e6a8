''' <summary>
''' Empty stream data: its size is 0, saving writes nothing, and any partial view returns this same
''' instance. The parameterless read returns an empty array, but the ranged read returns Nothing, so
''' callers must handle both.
''' </summary>
Public Class NullData
    Implements IStreamData
    Public Sub New()
    End Sub
    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Dim res(-1) As Byte
        Return res
    End Function
    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        Dim res() As Byte = Nothing
        Return res
    End Function

    Public Function getSize() As Long Implements IStreamData.getSize
        getSize = 0
    End Function

    Public Sub saveToFile(ByVal writer As IO.BinaryWriter) Implements IStreamData.saveToFile
    End Sub

    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        getPartialData = Me
    End Function

End Class
