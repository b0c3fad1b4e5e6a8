Imports System.IO

''' <summary>
''' Represent any kind of data that can read a stream of binary data.
''' </summary>
Public Interface IStreamData
    ''' <summary>
    ''' Get the size of this data.
    ''' </summary>
    Function getSize() As Long
    ''' <summary>
    ''' Get the binary data from this stream, from offset 0 until end.
    ''' </summary>
    Function getRealData() As Byte()
    ''' <summary>
    ''' Get the binary data, based on the given offset  until the given offset+length.
    ''' Some requirement in making this request is that
    ''' <br/>0 &lt;= offset &lt; length &lt;= getSize
    ''' </summary>
    ''' <param name="offset">The offset of the request</param>
    ''' <param name="length">The length of the data to request</param>
    ''' <returns>The data from the request offset until the offset+length value</returns>
    Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte()
    ''' <summary>
    ''' Get the part of the data that is specified within the range <paramref>offset</paramref>
    ''' until <paramref>offset</paramref> + <paramref>length</paramref>.
    ''' </summary>
    ''' <param name="offset">The offset from the start of the stream</param>
    ''' <param name="length">The length of the data to read from.</param>
    ''' <returns>The snippet of the data.</returns>
    Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData
    ''' <summary>
    ''' Save the content to a file
    ''' </summary>
    ''' <param name="writer">the file to save to</param>
    Sub saveToFile(ByVal writer As BinaryWriter)
End Interface
