''' <summary>
''' Audio transform contract: reports input and output formats and a size, and maps each byte buffer
''' through filterData.
''' </summary>
Public Interface IAudioFilter
    Sub start()
    Function getSourceFormat() As WAVEFORMATEX
    Function getOutputFormat() As WAVEFORMATEX
    Function getSize() As Long
    Function filterData(ByVal buffer() As Byte) As Byte()
    Function getName() As String

    Function getDescription() As String

End Interface
