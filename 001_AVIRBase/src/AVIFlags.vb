''' <summary>
''' Single-bit flag constants, each a distinct bit, so they can be combined with Or.
''' </summary>
Public Enum AVIFlags
    HASINDEX = &H10
    MUSTUSEINDEX = &H20
    ISINTERLEAVED = &H100
    TRUSTCKTYPE = &H800
    WASCAPTUREFILE = &H10000
    COPYRIGHTED = &H20000
End Enum
