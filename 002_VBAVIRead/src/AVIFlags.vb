''' <summary>
''' Flag values, each a distinct single bit, combinable with bitwise Or.
''' </summary>
Public Enum AVIFlags As Int32
    HASINDEX = &H10
    MUSTUSEINDEX = &H20
    ISINTERLEAVED = &H100
    TRUSTCKTYPE = &H800
    WASCAPTUREFILE = &H10000
    COPYRIGHTED = &H20000
End Enum
