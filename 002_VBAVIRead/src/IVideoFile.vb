''' <summary>
''' Represent a class that will contain video data.
''' </summary>
Public Interface IVideoFile
    Function getVideoStreamCount() As Integer
    ''' <summary>
    ''' stmNum selects one of the getVideoStreamCount streams.
    ''' </summary>
    Function getVideoStream(ByVal stmNum As Integer) As VideoStream
    Function getTotalVideoFrame() As Integer
End Interface
