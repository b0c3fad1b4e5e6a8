''' <summary>
''' Interface for any package file containing multiple audio items.
''' </summary>
Public Interface IAudioPackage
    ''' <summary>
    ''' Valid indexes run from 0 to itemCount - 1. SRBFile returns Nothing outside that range.
    ''' </summary>
    Function item(ByVal index As Integer) As AudioItem
    Function itemCount() As Integer
End Interface
