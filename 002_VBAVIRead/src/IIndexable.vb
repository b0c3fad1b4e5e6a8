' Represents an object that will have AVI 1 standard index
' Video Stream for example
Public Interface IIndexable
    ''' <summary>
    ''' Index type used when writing the AVI 1 standard index for this object.
    ''' </summary>
    Property idxtype() As Integer
End Interface
