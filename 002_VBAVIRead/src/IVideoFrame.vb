''' <summary>
''' Represent a single frame of a video stream.
''' </summary>
Public Interface IVideoFrame
    Function isKeyFrame() As Boolean
    Function getFrameNumber() As Integer
    ''' <summary>
    ''' Frame number and key flag can be set after the frame is created.
    ''' </summary>
    Sub setFrameNumber(ByVal num As Integer)
    Sub setKeyFrame(ByVal isKey As Boolean)
    Function getFrameDataSize() As Integer
    Function getFrameData() As IStreamData
End Interface
