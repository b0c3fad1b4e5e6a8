''' <summary>
''' Declarations for the Video for Windows compression manager in MSVFW32; handles are passed as
''' Integer.
''' </summary>
Public Class VFW32
    Public Const BI_RGB As Integer = 0
    ''' <summary>
    ''' mmioFOURCC('Y', 'V', '1', '2'), low byte first.
    ''' </summary>
    Public Const BI_YV12 As Integer = &H32315659
    ''' <summary>
    ''' mmioFOURCC('Y', 'U', 'Y', '2'), low byte first.
    ''' </summary>
    Public Const BI_YUY2 As Integer = &H32595559

    Public Const DRV_USER As Integer = 16384
    ''' <summary>
    ''' Compression manager messages are offsets from DRV_USER; ICM_DECOMPRESS_BEGIN is 16384 + 12 =
    ''' 16396.
    ''' </summary>
    Public Const ICM_USER As Integer = DRV_USER
    Public Const ICM_DECOMPRESS_GET_FORMAT As Integer = ICM_USER + 10
    Public Const ICM_DECOMPRESS_QUERY As Integer = ICM_USER + 11
    Public Const ICM_DECOMPRESS_BEGIN As Integer = ICM_USER + 12
    Public Const ICM_DECOMPRESS As Integer = ICM_USER + 13
    Public Const ICM_DECOMPRESS_END As Integer = ICM_USER + 14
    Public Const ICM_DECOMPRESS_SET_PALETTE As Integer = ICM_USER + 29
    Public Const ICM_DECOMPRESS_GET_PALETTE As Integer = ICM_USER + 30


    Public Const ICTYPE_VIDEO As Integer = &H63646976 ' mmioFOURCC('v', 'i', 'd', 'c')
    Public Const ICTYPE_AUDIO As Integer = &H63647561 ' mmioFOURCC('a', 'u', 'd', 'c')

    ''' <summary>
    ''' Zero is success; positive values are status codes the caller may act on, and negative values
    ''' are errors.
    ''' </summary>
    Public Const ICERR_OK As Integer = 0
    Public Const ICERR_DONTDRAW As Integer = 1
    Public Const ICERR_NEWPALETTE As Integer = 2
    Public Const ICERR_GOTOKEYFRAME As Integer = 3
    Public Const ICERR_STOPDRAWING As Integer = 4

    Public Const ICERR_UNSUPPORTED As Integer = -1
    Public Const ICERR_BADFORMAT As Integer = -2
    Public Const ICERR_MEMORY As Integer = -3
    Public Const ICERR_INTERNAL As Integer = -4
    Public Const ICERR_BADFLAGS As Integer = -5
    Public Const ICERR_BADPARAM As Integer = -6
    Public Const ICERR_BADSIZE As Integer = -7
    Public Const ICERR_BADHANDLE As Integer = -8
    Public Const ICERR_CANTUPDATE As Integer = -9
    Public Const ICERR_ABORT As Integer = -10
    Public Const ICERR_ERROR As Integer = -100
    Public Const ICERR_BADBITDEPTH As Integer = -200
    Public Const ICERR_BADIMAGESIZE As Integer = -201
    Public Const ICERR_CUSTOM As Integer = -400


    ' ICOpen() ouMode field
    Public Const ICMODE_COMPRESS As Integer = 1
    Public Const ICMODE_DECOMPRESS As Integer = 2
    Public Const ICMODE_FASTDECOMPRESS As Integer = 3
    Public Const ICMODE_QUERY As Integer = 4
    Public Const ICMODE_FASTCOMPRESS As Integer = 5
    Public Const ICMODE_DRAW As Integer = 8


    Public Const AVIIF_LIST As Integer = &H1         ' chunk is a 'LIST'
    Public Const AVIIF_TWOCC As Integer = &H2
    Public Const AVIIF_KEYFRAME As Integer = &H10     ' this frame is a key frame.

    Public Const ICQUALITY_LOW As Integer = 0
    Public Const ICQUALITY_HIGH As Integer = 10000
    Public Const ICQUALITY_DEFAULT As Integer = -1


    Public Const VIDCF_QUALITY As Integer = &H1                    ' supports quality
    Public Const VIDCF_CRUNCH As Integer = &H2                     ' supports crunching to a frame size
    Public Const VIDCF_TEMPORAL As Integer = &H4                   ' supports inter-frame compress
    Public Const VIDCF_COMPRESSFRAMES As Integer = &H8             ' wants the compress all frames message
    Public Const VIDCF_DRAW As Integer = &H10                      ' supports drawing
    Public Const VIDCF_FASTTEMPORALC As Integer = &H20             ' does not need prev frame on compress
    'VIDCF_FASTTEMPORALD is actually defined as VIDCF_FASTTEMPORAL, but that's a bit confusing
    'since it should be set for both compress and decompress.
    Public Const VIDCF_FASTTEMPORALD As Integer = &H80             ' does not need prev frame on decompress

    Public Const ICSTATUS_START As Integer = 0                     ' call function with lFrame=frame you want
    Public Const ICSTATUS_STATUS As Integer = 1                    ' query status of frame lFrame
    Public Const ICSTATUS_END As Integer = 2                       ' last frame
    Public Const ICSTATUS_ERROR As Integer = 3                     ' returns error number
    Public Const ICSTATUS_YIELD As Integer = 4                     ' called periodically, can be ignored

    ''' <summary>
    ''' A hex literal with the top bit set is a negative Integer in VB, so test these flags with And
    ''' rather than by comparing values.
    ''' </summary>
    Public Const ICDECOMPRESS_HURRYUP As Integer = &H80000000      ' don't draw just buffer (hurry up!)
    Public Const ICDECOMPRESS_UPDATE As Integer = &H40000000      ' don't draw just update screen
    Public Const ICDECOMPRESS_PREROLL As Integer = &H20000000      ' this frame is before real start
    Public Const ICDECOMPRESS_NULLFRAME As Integer = &H10000000      ' repeat last frame
    Public Const ICDECOMPRESS_NOTKEYFRAME As Integer = &H8000000      ' this frame is not a key frame

    Public Const ICDRAW_QUERY As Integer = &H1               ' test for support
    Public Const ICDRAW_FULLSCREEN As Integer = &H2               ' draw to full screen
    Public Const ICDRAW_HDC As Integer = &H4               ' draw to hdc/hwnd
    Public Const ICDRAW_ANIMATE As Integer = &H8               ' expect palette animation
    Public Const ICDRAW_CONTINUE As Integer = &H10              ' draw is a continuation of previous draw
    Public Const ICDRAW_MEMORYDC As Integer = &H20              ' DC is offscreen, by the way
    Public Const ICDRAW_UPDATING As Integer = &H40               ' We're updating, as opposed to playing
    Public Const ICDRAW_RENDER As Integer = &H80               ' used to render data not draw it
    Public Const ICDRAW_BUFFER As Integer = &H100               '  render into buffer not frame buffer

    Public Const ICDRAW_HURRYUP As Integer = &H80000000      ' don't draw just buffer (hurry up!)
    Public Const ICDRAW_UPDATE As Integer = &H40000000      ' don't draw just update screen
    Public Const ICDRAW_PREROLL As Integer = &H20000000      ' this frame is before real start
    Public Const ICDRAW_NULLFRAME As Integer = &H10000000      ' repeat last frame
    Public Const ICDRAW_NOTKEYFRAME As Integer = &H8000000      ' this frame is not a key frame

    Public Const ICMF_CHOOSE_KEYFRAME As Integer = &H1     ' show KeyFrame Every box
    Public Const ICMF_CHOOSE_DATARATE As Integer = &H2     ' show DataRate box
    Public Const ICMF_CHOOSE_PREVIEW As Integer = &H4      ' allow expanded preview dialog
    Public Const ICMF_CHOOSE_ALLCOMPRESSORS As Integer = &H8      ' don't only show those that handle format


    'BOOL VFWAPI ICInfo( 
    '  DWORD fccType,       // type 
    '  DWORD fccHandler,    // handler 
    '  ICINFO FAR* lpicinfo // pointer to information structure 
    ');
    Declare Unicode Function ICInfo Lib "MSVFW32" (ByVal fccType As Integer, ByVal fccHandler As Integer, ByVal lpicinfo() As Byte) As Boolean


    'LRESULT VFWAPI ICClose( 
    '  HIC hic  // handle to open compressor 
    ');
    Declare Unicode Function ICClose Lib "MSVFW32" (ByVal hic As Integer) As Integer


    'HIC VFWAPI ICOpen( 
    '  DWORD fccType, // type 
    '  DWORD fccHandler,    // handler 
    '  UINT wMode           // mode 
    ');
    Declare Unicode Function ICOpen Lib "MSVFW32" (ByVal fccType As Integer, ByVal fccHandler As Integer, ByVal wMode As Integer) As Integer


    'LRESULT VFWAPI ICSendMessage( 
    '  HIC hic,       // handle to compressor 
    '  UINT msg,      // message to send 
    '  DWORD dw1,     // first message parameter 
    '  DWORD dw2      // second message parameter 
    ');
    Declare Unicode Function ICSendMessage Lib "MSVFW32" (ByVal hic As Integer, ByVal msg As Integer, ByVal dw1 As Integer, ByVal dw2 As Integer) As Integer

    ''' <summary>
    ''' Byte-array overload for messages whose parameters point at structures, such as the format
    ''' headers passed by ICDecompressBegin.
    ''' </summary>
    Declare Unicode Function ICSendMessage Lib "MSVFW32" (ByVal hic As Integer, ByVal msg As Integer, ByVal dw1() As Byte, ByVal dw2() As Byte) As Integer

    'LRESULT VFWAPI ICDecompress( 
    '  HIC hic,              // handle to decompressor 
    '  DWORD dwFlags,        // flags 
    '  LPBITMAPINFOHEADER lpbiFormat,   // pointer to format 
    '  LPVOID lpData,        // pointer to data 
    '  LPBITMAPINFOHEADER lpbi, // pointer to destination format 
    '  LPVOID lpBits         // pointer to destination bits 
    ');
    Declare Unicode Function ICDecompress Lib "MSVFW32" (ByVal hic As Integer, ByVal dwFlags As Integer, _
          ByVal lpbiFormat() As Byte, ByVal lpData() As Byte, ByVal lpbi() As Byte, ByVal lpBits As IntPtr) As Integer


    ''' <summary>
    ''' Overload that decodes into a managed array, which must be large enough for the image
    ''' described by lpbi.
    ''' </summary>
    Declare Unicode Function ICDecompress Lib "MSVFW32" (ByVal hic As Integer, ByVal dwFlags As Integer, _
          ByVal lpbiFormat() As Byte, ByVal lpData() As Byte, ByVal lpbi() As Byte, ByVal lpBits() As Byte) As Integer

    ''' <summary>
    ''' Prepares the decompressor for the given input and output formats; call it before
    ''' ICDecompress and pair it with ICDecompressEnd.
    ''' </summary>
    Public Shared Function ICDecompressBegin(ByVal hic As Integer, ByVal lpbiInput() As Byte, ByVal lpbiOutput() As Byte) As Integer
        Return ICSendMessage(hic, VFW32.ICM_DECOMPRESS_BEGIN, lpbiInput, lpbiOutput)
    End Function
    ''' <summary>
    ''' Ends a decompression begun with ICDecompressBegin; the message takes no parameters.
    ''' </summary>
    Public Shared Function ICDecompressEnd(ByVal hic As Integer) As Integer
        Return ICSendMessage(hic, VFW32.ICM_DECOMPRESS_END, 0, 0)
    End Function

End Class

''' <summary>
''' ICINFO kept as its raw 568-byte layout so it can be passed to ICInfo as is. Offsets: fccType 4,
''' fccHandler 8, dwFlags 12, dwVersion 16, dwVersionICM 20, szName 24 (16 wide chars),
''' szDescription 56 and szDriver 312 (128 wide chars each), ending at 568.
''' </summary>
Public Class ICINFO

    Private struct(567) As Byte

    ''' <summary>
    ''' Returns the backing array itself, so writes made through the properties show up in it.
    ''' </summary>
    Public Function getStructure() As Byte()
        Return struct
    End Function

    Public Property fccType() As String


        Get
            Return DataConverter.byte2String(struct, 4, 4)
        End Get

        Set(ByVal Value As String)
            ' All four bytes are cleared first so a code shorter than four characters is
            ' zero-padded; longer values are ignored.
            If (Value.Length <= 4) Then
                DataConverter.writeInt32(struct, 4, 0)
                DataConverter.string2Byte(Value, struct, 4)
            End If
        End Set

    End Property

    Public Property fccHandler() As String
        Get
            Return DataConverter.byte2String(struct, 8, 4)
        End Get
        Set(ByVal Value As String)
            If (Value.Length <= 4) Then
                DataConverter.writeInt32(struct, 8, 0)
                DataConverter.string2Byte(Value, struct, 8)

            End If
        End Set
    End Property
    Public Property dwFlag() As Integer
        Get
            Return DataConverter.readInt32(struct, 12)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 12, Value)
        End Set
    End Property


    Public Property dwVersion() As Integer
        Get
            Return DataConverter.readInt32(struct, 16)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 16, Value)
        End Set
    End Property

    Public Property dwVersionICM() As Integer
        Get
            Return DataConverter.readInt32(struct, 20)
        End Get
        Set(ByVal Value As Integer)
            DataConverter.writeInt32(struct, 20, Value)
        End Set
    End Property

    Public Property szName() As String

        Get
            Return DataConverter.byte2UString(struct, 24, 16 * 2)
        End Get
        Set(ByVal Value As String)
            Dim tmp() As Byte = DataConverter.uString2Byte(Value)
            ' The name field is 32 bytes; longer encodings are cut to fit, leaving no terminator
            ' inside the field.
            If tmp.Length < 32 Then
                DataConverter.copyBytes(tmp, 0, struct, 24, tmp.Length)
            Else
                DataConverter.copyBytes(tmp, 0, struct, 24, 32)
            End If
        End Set
    End Property

    Public Property szDescription() As String
        Get
            Return DataConverter.byte2UString(struct, 56, 128 * 2)
        End Get
        Set(ByVal Value As String)
            Dim tmp() As Byte = DataConverter.uString2Byte(Value)
            ' The description and driver fields are 256 bytes each; longer encodings are cut at
            ' that size.
            If tmp.Length < 256 Then
                DataConverter.copyBytes(tmp, 0, struct, 56, tmp.Length)
            Else
                DataConverter.copyBytes(tmp, 0, struct, 56, 256)
            End If
        End Set
    End Property
    Public Property szDriver() As String
        Get
            Return DataConverter.byte2UString(struct, 312, 128 * 2)
        End Get
        Set(ByVal Value As String)
            Dim tmp() As Byte = DataConverter.uString2Byte(Value)
            If tmp.Length < 256 Then
                DataConverter.copyBytes(tmp, 0, struct, 312, tmp.Length)
            Else
                DataConverter.copyBytes(tmp, 0, struct, 312, 256)
            End If
        End Set
    End Property

End Class
