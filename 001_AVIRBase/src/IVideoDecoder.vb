''' <summary>
''' Decoder that moves to the first frame, the next frame, the next or previous key frame, or a
''' numbered frame, filling the caller's pixel buffer and returning a Boolean.
''' </summary>
Public Interface IVideoDecoder
    Function getNextFrame(ByVal mypix() As Byte) As Boolean
    Function getFirstFrame(ByVal mypix() As Byte) As Boolean
    Function getNextKeyFrame(ByVal mypix() As Byte) As Boolean
    Function getPrevKeyFrame(ByVal mypix() As Byte) As Boolean
    Function seekToFrame(ByVal frameNum As Integer, ByVal mypix() As Byte) As Boolean

    Function getCurrentFrameNumber() As Integer
    Sub close()

End Interface
