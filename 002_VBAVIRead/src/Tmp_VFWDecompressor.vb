' TEMPORARY placeholder: replace with the real class and delete this file.
Public Class VFWDecompressor
    Implements IVideoDecoder
    Function getNextFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getNextFrame
    End Function
    Function getFirstFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getFirstFrame
    End Function
    Function getNextKeyFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getNextKeyFrame
    End Function
    Function getPrevKeyFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getPrevKeyFrame
    End Function
    Function seekToFrame(ByVal frameNum As Integer, ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.seekToFrame
    End Function
    Function getCurrentFrameNumber() As Integer Implements IVideoDecoder.getCurrentFrameNumber
    End Function
    Sub close() Implements IVideoDecoder.close
    End Sub
    Public Sub New(ByVal s As VideoStream, ByVal c As ColorSpace)
    End Sub
End Class
