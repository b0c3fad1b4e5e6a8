''' <summary>
''' Fixed layout of four Short fields followed by two Byte fields.
''' </summary>
Public Structure MYPIXEL
    Public v As Short
    Public u As Short
    Public y As Short
    Public alpha As Short
    Public motionx As Byte
    Public motiony As Byte
End Structure
