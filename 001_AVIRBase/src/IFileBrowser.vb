''' <summary>
''' Accepts a display name and wildcard pattern pair, which is how handlers register their file
''' types.
''' </summary>
Public Interface IFileBrowser
    Sub addFilter(ByVal name As String, ByVal extension As String)

End Interface
