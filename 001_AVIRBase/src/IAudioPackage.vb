''' <summary>
''' Indexed collection of audio items, read through itemCount and item.
''' </summary>
Public Interface IAudioPackage
    Function item(ByVal index As Integer) As AudioItem
    Function itemCount() As Integer
End Interface
