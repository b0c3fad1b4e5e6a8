''' <summary>
''' Contract for an object carrying a readable and writable integer idxtype.
''' </summary>
Public Interface IIndexable
    Property idxtype() As Integer

End Interface
