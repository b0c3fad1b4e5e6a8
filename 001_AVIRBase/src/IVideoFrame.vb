''' <summary>
''' One video frame: its number and key-frame mark, both settable, plus its data and that data's
''' size.
''' </summary>
Public Interface IVideoFrame
    Function isKeyFrame() As Boolean
    Function getFrameNumber() As Integer
    Sub setFrameNumber(ByVal num As Integer)
    Sub setKeyFrame(ByVal isKey As Boolean)
    Function getFrameDataSize() As Integer
    Function getFrameData() As IStreamData

End Interface
