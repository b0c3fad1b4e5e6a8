''' <summary>
''' Contract exposing video streams by index, their count and the total frame count.
''' </summary>
Public Interface IVideoFile

    Function getVideoStreamCount() As Integer
    Function getVideoStream(ByVal stmNum As Integer) As VideoStream
    Function getTotalVideoFrame() As Integer

End Interface
