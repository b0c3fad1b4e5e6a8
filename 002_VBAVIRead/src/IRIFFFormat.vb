Imports System.IO

''' <summary>
''' Represent an interface for each RIFF chunk or block.
''' </summary>
Public Interface IRIFFFormat
    ''' <summary>
    ''' Identify the type of RIFF chuck. For the main RIFF chunk, it represent
    ''' the file type such as "AVI " or "WAVE". For RIFF LIST chunk, this represent
    ''' the list type such as "hdrl", "movi" etc. For RIFF data, it is
    ''' the chunk data FourCC. "avih", "strh" for example.
    ''' </summary>
    ''' <returns>The FourCC of the list. For main RIFF chunk, it represent file type</returns>
    Function getRIFFType() As String
    ''' <summary>
    ''' Save the chunk to a stream. Called by the parent RIFF File and not by the user.
    ''' </summary>
    ''' <param name="reader">The stream of the file data</param>
    ''' <param name="writer">The stream to write to</param>
    Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal writer As BinaryWriter)
    ''' <summary>
    ''' Get the estimate size of the RiFF chunk inclusive its header.
    ''' </summary>
    Function getSize() As Long
    ''' <summary>
    ''' Check if this chunk is a vdieo frame
    ''' </summary>
    ''' <returns>True if the chunk is a vdieo frame</returns>
    Function isVideoFrame() As Boolean
    ''' <summary>
    ''' Counterpart of isVideoFrame for audio chunks. saveChunk receives the same reader the file
    ''' was opened with, so chunks are saved before the file is closed.
    ''' </summary>
    Function isAudioFrame() As Boolean
    ''' <summary>
    ''' Check if this chunk is a LIST type RIFF chunk
    ''' </summary>
    ''' <returns>True if the chunk is a LIST type</returns>
    Function isList() As Boolean
    ''' <summary>
    ''' Close all data associated with it. Read or Write will
    ''' fail after this call!
    ''' </summary>
    Sub close()
End Interface
