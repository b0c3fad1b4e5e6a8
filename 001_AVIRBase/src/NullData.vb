''' <summary>
''' Represents an empty stretch of stream data: it reports size 0, returns zero-length arrays,
''' writes nothing and returns itself for any sub-range. StreamDataList.getPartialData returns one
''' when the requested offset is at or past the list's end.
''' </summary>
Public Class NullData
    Implements IStreamData

    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Dim ret(-1) As Byte
        Return ret
    End Function

    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        Dim ret(-1) As Byte
        Return ret
    End Function

    Public Function getSize() As Long Implements IStreamData.getSize
        Return 0
    End Function

    Public Sub saveToFile(ByVal writer As System.IO.BinaryWriter) Implements IStreamData.saveToFile
    End Sub

    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        Return Me
    End Function

    Public Function getRealData(ByVal buff As Byte(), ByVal buffOfst As Integer, ByVal fileOfst As Long, ByVal length As Long) As Long Implements IStreamData.getRealData
        Return 0
    End Function

End Class
