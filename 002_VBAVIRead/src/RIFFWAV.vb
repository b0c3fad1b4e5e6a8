''' <summary>
''' Builds a RIFF WAVE list, either from an AudioStream as a fmt chunk followed by a data chunk, or
''' by parsing existing bytes through the base list reader.
''' </summary>
Public Class RIFFWAV
    Inherits RIFFLIST

    Public Sub New(ByVal stm As AudioStream)
        MyBase.New()
        chunkType = "RIFF"
        subType = string2Byte("WAVE")
        dataList.Add(New RIFFfmt(stm.getFormat()))
        dataList.Add(New RIFFdata(stm.getDataList(), stm.getFilterList()))
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer)
        MyBase.New(percent, reader, length, 0)
        chunkType = "RIFF"
    End Sub

End Class
