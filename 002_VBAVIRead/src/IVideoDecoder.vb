''' <summary>
''' Represent a decoder that produces video frames into a pixel buffer.
''' </summary>
Public Interface IVideoDecoder
    ''' <summary>
    ''' mypix is a caller-supplied buffer that the frame is decoded into. The Boolean reports
    ''' success.
    ''' </summary>
    Function getNextFrame(ByVal mypix() As Byte) As Boolean
    Function getFirstFrame(ByVal mypix() As Byte) As Boolean
    Function getNextKeyFrame(ByVal mypix() As Byte) As Boolean
    Function getPrevKeyFrame(ByVal mypix() As Byte) As Boolean
    Function seekToFrame(ByVal frameNum As Integer, ByVal mypix() As Byte) As Boolean
    Function getCurrentFrameNumber() As Integer
    Sub close()
End Interface
