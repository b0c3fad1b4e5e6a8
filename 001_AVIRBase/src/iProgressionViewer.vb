' Progress display contract: reset with a title and color, set a base and then values, poll for a
' cancel, and close.
Imports System.Drawing

Public Interface IProgressionViewer
    Sub resetPercentage(ByVal title As String, ByVal theColor As Color)
    Sub changePercentage(ByVal value As Long, ByVal base As Long)
    Sub changePercentage(ByVal value As Long)

    Function isCancelled() As Boolean
    Function isShowing() As Boolean
    Sub close()
End Interface
