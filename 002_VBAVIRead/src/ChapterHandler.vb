''' <summary>
''' What frmChapters asks of the window that owns the chapters: the list of Chapter, its update
''' and the move to a chapter's frame.
''' </summary>
Public Interface ChapterHandler
    Function getChapters() As ArrayList
    Sub updateChapters(ByVal chapters As ArrayList)
    Sub updatePosition(ByVal frameNo As Integer)
End Interface
