' Byte source of known size, read whole or by range, copied into a caller's buffer with a count
' returned, sliced into another IStreamData, or written out.
Imports System.IO

Public Interface IStreamData
    Function getSize() As Long
    Function getRealData() As Byte()
    Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte()
    Function getRealData(ByVal buff() As Byte, ByVal buffOfst As Integer, ByVal fileOfst As Long, ByVal length As Long) As Long
    Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData
    Sub saveToFile(ByVal writer As BinaryWriter)

End Interface
