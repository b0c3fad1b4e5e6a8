''' <summary>
''' Represent the data processed from a stream of data and the result is to
''' create a new different type of data.
''' </summary>
Public Interface IAudioFilter
    ' Initialize or open the filter, useful in some cases such as audio compressor.
    Sub start()
    ''' <summary>
    ''' Format of the data fed to filterData. getOutputFormat gives the format of what filterData
    ''' returns. The two formats differ for a decoder.
    ''' </summary>
    Function getSourceFormat() As WAVEFORMATEX
    Function getOutputFormat() As WAVEFORMATEX
    ' Generally supposed to be equal to the size of the original data.
    Function getSize() As Long
    ' Decode using the filter according to its codec.
    ' If the filter is a copy and paste type. Return 'buffer as result
    Function filterData(ByVal buffer() As Byte) As Byte()
    ''' <summary>
    ''' Get the name of the filter. Typically the name of the encoding
    ''' schema as (MPEG coding layer in VBR)
    ''' </summary>
    Function getName() As String
    ''' <summary>
    ''' Provide some description of the filter. Usually showed as the
    ''' codec detail information.
    ''' </summary>
    ''' <returns> The detail description of the filter.</returns>
    Function getDescription() As String
End Interface
