' Parses, rebuilds and prints one audio format block. The WAVEFORMATEX class reads a fixed 14-byte
' head of five fields from a byte array at a given offset. It then adds the two optional 16-bit
' fields and a raw tail as far as its size allows. getBytes writes everything back at the same
' offsets, starting from zero, and all reads and writes go through DataConverter. getFormatString
' turns a format tag into a readable name, and ToString uses it when printing the fields. The
' public size field is the shared state: the value it holds when getBytes or ToString runs decides
' the output length and which fields appear.
Option Strict On
Option Explicit On 

''' <summary>
''' Holds one audio format block. The size field decides which trailing fields are read, written and
''' printed, so the constructor, getBytes and ToString all test it against the same limits: a field
''' is taken only when the size covers all of it, 16 for wBitsPerSamples and 18 for cbSize.
''' </summary>
Public Class WAVEFORMATEX

    ''' <summary>
    ''' Format tag, read and written as two bytes at block offset 0; getFormatString and ToString
    ''' turn it into a name.
    ''' </summary>
    Public wFormatTag As Integer
    ''' <summary>
    ''' Each numeric field is held as an Integer, whether it spans two or four bytes in the block;
    ''' nChannels is the two bytes at offset 2.
    ''' </summary>
    Public nChannels As Integer
    ''' <summary>
    ''' Four bytes at block offset 4.
    ''' </summary>
    Public nSamplesPerSec As Integer
    ''' <summary>
    ''' Four bytes at block offset 8.
    ''' </summary>
    Public nAvgBytesPerSec As Integer
    ''' <summary>
    ''' Two bytes at block offset 12, the last field of the 14-byte head that the byte constructor
    ''' reads whatever the size.
    ''' </summary>
    Public nBlockAlign As Integer
    ''' <summary>
    ''' Two bytes at block offset 14; the byte constructor leaves it at 0 when size is below 16.
    ''' </summary>
    Public wBitsPerSamples As Integer
    ''' <summary>
    ''' Two bytes at block offset 16; it stays 0 unless size is at least 18 when the block is read.
    ''' </summary>
    Public cbSize As Integer
    ''' <summary>
    ''' Bytes after block offset 18. getBytes copies exactly size - 18 bytes out of it, so whenever
    ''' size exceeds 18 this array must hold at least that many bytes.
    ''' </summary>
    Public other() As Byte
    ''' <summary>
    ''' Total byte length of the block, counted from its first byte and including the 14-byte head;
    ''' getBytes allocates exactly this many bytes, so assigning it directly changes both the output
    ''' length and which fields are written and printed.
    ''' </summary>
    Public size As Long

    ''' <summary>
    ''' Builds an 18-byte block with every number at 0. With size 18 the tail is never written; the
    ''' one-element array (Byte(0) gives index 0 only) is used only if size is later raised, and
    ''' then only size 19 is covered.
    ''' </summary>
    Public Sub New()
        cbSize = Nothing
        other = New Byte(0) {}
        size = 18
    End Sub


    ''' <summary>
    ''' Reads the block that starts at offset in buffer; size is the length the caller declares for
    ''' it.
    ''' </summary>
    Public Sub New(ByVal buffer() As Byte, ByVal offset As Integer, ByVal size As Long)
        ' Stored before the checks so the same value drives every threshold below; if a check
        ' throws, the object is never returned.
        Me.size = size

        If buffer Is Nothing Then Throw New ArgumentNullException("buffer")
        ' At least 14 bytes must lie after offset even when size is smaller, because the head
        ' below is read unconditionally. For example, offset 10 with size 18 needs a buffer of 28
        ' or more bytes, and size 4 still needs 24. CLng makes the sum Long arithmetic, so a large
        ' offset cannot overflow Integer here.
        If offset < 0 OrElse size < 0 OrElse CLng(offset) + Math.Max(14L, size) > buffer.LongLength Then
            Throw New ArgumentOutOfRangeException("size")
        End If

        ' Head fields come from the fixed offsets 0, 2, 4, 8 and 12 past offset, the same offsets
        ' getBytes writes them to.
        wFormatTag = DataConverter.readInt16(buffer, offset)
        nChannels = DataConverter.readInt16(buffer, offset + 2)
        nSamplesPerSec = DataConverter.readInt32(buffer, offset + 4)
        nAvgBytesPerSec = DataConverter.readInt32(buffer, offset + 8)
        nBlockAlign = DataConverter.readInt16(buffer, offset + 12)

        ' Fields past the first 14 bytes are read only when the declared size covers them whole.
        ' If they are not read, they keep their default of 0.
        If size >= 16 Then wBitsPerSamples = DataConverter.readInt16(buffer, offset + 14)
        If size >= 18 Then cbSize = DataConverter.readInt16(buffer, offset + 16)
        ' For size 20 the bytes at offset + 18 and offset + 19 are copied into other. For size 18
        ' or less other is not assigned here and keeps its default of Nothing, which getBytes
        ' never touches at that size.
        If size > 18 Then other = DataConverter.copyBytes(buffer, offset + 18, size - 18)
    End Sub


    Public Function getBytes() As Byte()
        ' A VB array bound is the upper index, so size - 1 yields exactly size elements; for size
        ' 18 the indices run 0 to 17, and cbSize fills 16 and 17. CInt throws OverflowException
        ' when size - 1 is beyond the Integer range.
        Dim buffer(CInt(getSize() - 1)) As Byte

        ' The head is written at the same offsets the byte constructor reads, so the output has
        ' the layout of the block that was read.
        DataConverter.writeInt16(buffer, 0, wFormatTag)
        DataConverter.writeInt16(buffer, 2, nChannels)
        DataConverter.writeInt32(buffer, 4, nSamplesPerSec)
        DataConverter.writeInt32(buffer, 8, nAvgBytesPerSec)
        DataConverter.writeInt16(buffer, 12, nBlockAlign)
        ' The thresholds match the constructor's, so a field the block did not cover is not
        ' written, and its bytes stay 0 from the new array.
        If (size >= 16) Then DataConverter.writeInt16(buffer, 14, wBitsPerSamples)
        If (size >= 18) Then DataConverter.writeInt16(buffer, 16, cbSize)
        ' Copies the tail from the start of other to index 18 onward; for size 20, other(0) and
        ' other(1) land at indices 18 and 19.
        If (size > 18) Then DataConverter.copyBytes(other, 0, buffer, 18, size - 18)

        Return buffer
    End Function


    ''' <summary>
    ''' Returns the stored size as is; it is not derived from cbSize or from the length of other, so
    ''' those can disagree with it.
    ''' </summary>
    Public Function getSize() As Long
        Return size
    End Function

    ''' <summary>
    ''' Maps a format tag to a fixed description by exact match on single constants, so the order of
    ''' the cases does not affect the result.
    ''' </summary>
    Public Shared Function getFormatString(ByVal format As Integer) As String
        Select Case format

            Case 1
                Return ("Linear PCM")
            Case 2
                Return ("Microsoft Corp ADPCM")
            Case 3
                Return ("Microsoft Corp PCM Audio in IEEE Floating-point format")
            Case 4
                Return ("Compaq VSELP codec for Windows CE 2.0 device")
            Case 5
                Return ("IBM CVSD")
            Case 6
                Return ("Microsoft Corp ALaw")
            Case 7
                Return ("Microsoft Corp MULaw")
            Case 8
                Return ("Microsoft DTS")
            Case 9
                Return ("Microsoft Digital Rights Managed encrypted audio")
            Case 10
                Return ("Microsoft Speech audio codec")
            Case 11
                Return ("Windows Media RT Voice")

            Case 16
                Return ("OKI ADPCM")
            Case 17
                Return ("Intel DVI ADPCM / IMA ADPCM")
            Case 18
                Return ("Videologic Mediaspace ADPCM")
            Case 19
                Return ("Sierra Semiconductor Corp ADPCM")
            Case 20
                Return ("Antex Electronics Corp G723 ADPCM")
            Case 21
                Return ("DSP Solutions Inc DigiStd")
            Case 22
                Return ("DSP Solutions Inc DigiFix")
            Case 23
                Return ("Dialogic Corp OKI ADPCM")
            Case 24
                Return ("Media Vision Inc ADPCM")
            Case 25
                Return ("HP CU Codec")
            Case 26
                Return ("HP Dynamic voice")

            Case 32
                Return ("Yamaha Corp ADPCM")
            Case 33
                Return ("Speech Compression SONARC")
            Case 34
                Return ("DSP Group Inc TrueSpeech")
            Case 35
                Return ("Echo Speech Corp EchoSC1")
            Case 36
                Return ("Ahead Audiofile AF36")
            Case 37
                Return ("Audio Processing Technology APTX")
            Case 38
                Return ("Audiofile AF10")
            Case 39
                Return ("Aculab Prosody CTI speech card")
            Case 40
                Return ("Merging LRC")

            Case 48
                Return ("Dolby Laboratories AC2")
            Case 49
                Return ("Microsoft Corp GSM 610")

            Case 50
                Return ("Microsoft Corp MSN Audio")

            Case 51
                Return ("Antex Electronics Corp ADPCME")

            Case 52
                Return ("Control Resources Ltd VQLPC")
            Case 53
                Return ("DSP Solutions Inc DigiReal")
            Case 54
                Return ("DSP Solutions Inc DigiADPCM")
            Case 55
                Return ("Control Resources Ltd CR10")
            Case 56
                Return ("Natural MicroSystems VBX ADPCM")
            Case 57
                Return ("Roland RDAC Proprietary format")
            Case 58
                Return ("Echo Speech Corp EchoSC3")
            Case 59
                Return ("Rockwell Int ADPCM")
            Case 60
                Return ("Rockwell Int DigiTalk")
            Case 61
                Return ("Xebec Multimedia Solutions Ltd")
            Case 64
                Return ("Antex Electronics Corp G721 ADPCM")
            Case 65
                Return ("Antex Electronics Corp G728 CELP")
            Case 66
                Return ("Microsoft G723")
            Case 67
                Return ("Microsoft G723.1")
            Case 68
                Return ("Microsoft G729")
            Case 69
                Return ("Microsoft SPG726")
            Case 80
                Return ("Microsoft Corp MPEG")
            Case 82
                Return ("InSoft RT24")
            Case 83
                Return ("InSoft PAC")
            Case 85
                Return ("ISO/MPEG Audio Layer III")
            Case 89
                Return ("Lucent G723")
            Case 96
                Return ("Cirrus Logic Cirrus")
            Case 97
                Return ("ESS Technology ESPCM")
            Case 98
                Return ("DivX Audio / Voxware Inc")
            Case 99
                Return ("Canopus Co. Ltd ATRAC")
            Case 100
                Return ("APICOM G726 ADPCM")
            Case 101
                Return ("APICOM G722 ADPCM")
            Case 102
                Return ("Microsoft Corp DSAT")
            Case 103
                Return ("Microsoft Corp DSAT Display")
            Case 105
                Return ("Voxware Byte Aligned")
            Case 112
                Return ("Voxware AC8")
            Case 113
                Return ("Voxware AC10")
            Case 114
                Return ("Voxware AC16")
            Case 115
                Return ("Voxware AC20")

            Case 116
                Return ("Voxware RT24")
            Case 117
                Return ("Voxware RT29")
            Case 118
                Return ("Voxware RT29HW")
            Case 119
                Return ("Voxware VR12")
            Case 120
                Return ("Voxware VR18")
            Case 121
                Return ("Voxware TQ40")
            Case 122
                Return ("Voxware SC3")
            Case 123
                Return ("Voxware SC3")
            Case 128
                Return ("Softsound")
            Case 129
                Return ("Voxware TQ60")
            Case 130
                Return ("Microsoft RT24")
            Case 131
                Return ("AT&T G729A")
            Case 132
                Return ("Motion Pixels MVI MVI2")
            Case 133
                Return ("Datafusion G726")
            Case 134
                Return ("Datafusion GSM610")
            Case 136
                Return ("Iterated Audio")
            Case 137
                Return ("OnLive! Technologies Inc")
            Case 138
                Return ("Multitude FT SX20")
            Case 139
                Return ("Infocom ITS A/S ADPCM G721")
            Case 140
                Return ("Convedia G729")
            Case 141
                Return ("Cogruency Audio Codec")
            Case 145
                Return ("Siemens Business Communication 24")
            Case 146
                Return ("Sonic Foundry Dolby AC3 SPDIF")
            Case 147
                Return ("Mediasonic G723")
            Case 148
                Return ("Prosody CTI speech card")
            Case 151
                Return ("ZyXEL ADPCM")
            Case 152
                Return ("Philips LPCBB")
            Case 153
                Return ("Studer Professional Audio packed")

            Case 160
                Return ("Malden Phony talk")
            Case 161
                Return ("Racal Recorder GSM")
            Case 162
                Return ("Racal Recorder G720.a")
            Case 163
                Return ("Racal G723.1")
            Case 164
                Return ("Racal Tetra ACELP")

            Case 176
                Return ("NEC AAC")
            Case 256
                Return ("Rhetorex Inc ADPCM")
            Case 257
                Return ("BeCubed IRAT")
            Case 273
                Return ("Vivo G723")
            Case 274
                Return ("Vivo Siren")
            Case 288
                Return ("Philips CELP")
            Case 289
                Return ("Philips Grundig")
            Case 291
                Return ("Digital Equipment G723")
            Case 293
                Return ("Sanyo LD-ADPCM wave type")
            Case 304
                Return ("Sipro Lab ACELPNET")
            Case 305
                Return ("Sipro Lab ACELP4800")
            Case 306
                Return ("Sipro Lab ACELP8V3")
            Case 307
                Return ("Sipro Lab G729")
            Case 308
                Return ("Sipro Lab G729.A")
            Case 309
                Return ("Sipro Lab Kelvin")
            Case 310
                Return ("VoiceAge AMR")
            Case 320
                Return ("Dictaphone G726 ADPCM")
            Case 321
                Return ("Dictaphone CELP68")
            Case 322
                Return ("Dictaphone CELP54")

            Case 336
                Return ("QUALCOMM PureVoice")
            Case 337
                Return ("QUALCOMM HalfRate")
            Case 352
                Return ("Microsoft Corp MSAUDIO1")
            Case 353
                Return ("Microsoft Corp WMAv2")
            Case 354
                Return ("Microsoft Corp MSAUDIO3")
            Case 355
                Return ("Microsoft Corp WMA lossless")
            Case 356
                Return ("Microsoft Corp WMA Pro over S/PDIF")
            Case 368
                Return ("Unisys NAP ADPCM")
            Case 369
                Return ("Unisys NAP ULAW")
            Case 370
                Return ("Unisys NAP ALAW")
            Case 371
                Return ("Unisys NAP 16K")
            Case 372
                Return ("Sycom ACM SYC008")
            Case 373
                Return ("Sycom ACM SYC701 G726L")
            Case 374
                Return ("SyCom ACM SYC701 CELP54")
            Case 375
                Return ("SyCom ACM SYC701 CELP68")
            Case 376
                Return ("Knowledge Adventure ADPCM")
            Case 384
                Return ("Fraunhofer IIS MPEG2AAC")
            Case 400
                Return ("Digital Theater System (DTS) DS")


            Case 512
                Return ("Creative Labs Inc ADPCM")
            Case 514
                Return ("Creative Labs Inc FastSpeech8")
            Case 515
                Return ("Creative Labs Inc FastSpeech10")
            Case 528
                Return ("UHER informatik ADPCM")
            Case 544
                Return ("Quarterdeck(Corp)")
            Case 560
                Return ("I-Link Worldwide VC")
            Case 576
                Return ("Aureal RAW Sport")
            Case 592
                Return ("Interactive Products HSX")
            Case 593
                Return ("Interactive Products RPELP")
            Case 608
                Return ("Consistent Software CS2")
            Case 624
                Return ("Sony SCX")
            Case 625
                Return ("Sony SCY")
            Case 626
                Return ("Sony ATRAC3")
            Case 627
                Return ("Sony SPC")
            Case 640
                Return ("Telum")
            Case 641
                Return ("Telum IA")
            Case 645
                Return ("Norcom NCVS ADPCM")
            Case 768
                Return ("Fujitsu Corp FMTownsSND")
            Case 848
                Return ("Micronas DEVELOPMENT")
            Case 849
                Return ("Micronas CELP833")

            Case 1024
                Return ("Brooktree Corp BTV Digital")
            Case 1104
                Return ("QDesign Music")
            Case 1664
                Return ("AT&T VME VMPCM")
            Case 1665
                Return ("AT&T TPC")


            Case 4096
                Return ("Ing C. Olivetti & C., S.p.A. OLI GSM")
            Case 4097
                Return ("Ing C. Olivetti & C., S.p.A. OLI ADPCM")
            Case 4098
                Return ("Ing C. Olivetti & C., S.p.A. OLI CELP")
            Case 4099
                Return ("Ing C. Olivetti & C., S.p.A. OLI SBC")
            Case 4100
                Return ("Ing C. Olivetti & C., S.p.A. OLI OPR")

            Case 4352
                Return ("Lernout & Hauspie LH Codec")
            Case 4353
                Return ("Lernout & Hauspie LH CELP")
            Case 4354
                Return ("Lernout & Hauspie LH SB8")
            Case 4355
                Return ("Lernout & Hauspie LH SB12")
            Case 4356
                Return ("Lernout & Hauspie LH SB16")


            Case 5120
                Return ("Norris Communications Inc")
            Case 5376
                Return ("AT&T SoundSpace MusicCompress")


            Case 6513
                Return ("Sonic Foundary Lossless")



            Case 8192
                Return ("Dolby AC-3")
            Case 8193
                Return ("Digital Theater System (DTS)")
            Case 8320
                Return ("CRI ADX stream")
            Case 8321
                Return ("PSS ADPCM stream")


            Case 16707
                Return ("Divio's AAC")
            Case 16897
                Return ("Nokia adaptive multirate (AMR)")
            Case 16963
                Return ("Divio's G726")

            Case 28672
                Return ("3Com NBX")

            Case 31265
                Return ("Microsoft Corp Adaptive multirate")
            Case 31266
                Return ("Microsoft Corp AMR with silence detection")


            Case 41216
                Return ("Comverse Infosys G723.1")
            Case 41217
                Return ("Comverse Infosys AVQSBC")
            Case 41218
                Return ("Comverse infosys OldSBC")
            Case 41219
                Return ("Symbol Tech G729A")
            Case 41220
                Return ("VoiceAge Corp AMR WB")

            Case 41221
                Return ("Ingenient's G726")
            Case 41222
                Return ("ISO/MPEG-4 advance audio Coding (AAC)")
            Case 41223
                Return ("Encore Software Ltd's G726")

            ' Every value not listed, including the gaps between cases such as 12 to 15 and any
            ' negative number, ends here, so a String is always returned and never Nothing.
            Case Else
                Return ("Unknown Format")
        End Select
    End Function

    ''' <summary>
    ''' Builds one line per field, joined by vbCrLf with no trailing line break. Hex prints the tag
    ''' in uppercase with no padding, so tag 1 gives "wFormatTag = 0x1 (Linear PCM)".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim str As String
        str = "wFormatTag = 0x" & Hex(wFormatTag) & " (" & getFormatString(wFormatTag) & ")" & vbCrLf & _
            "nChannels = " & nChannels.ToString() & vbCrLf & _
            "nSamplesPerSec = " & nSamplesPerSec.ToString() & vbCrLf & _
            "nAvgBytesPerSec = " & nAvgBytesPerSec.ToString() & vbCrLf & _
            "nBlockAlign = " & nBlockAlign.ToString()
        ' Uses the same thresholds as the constructor and getBytes, so fields the size does not
        ' cover are left out even though they hold 0; the bytes in other are never printed.
        If size >= 16 Then str = str & vbCrLf & "wBitsPerSamples = " & wBitsPerSamples.ToString()
        If size >= 18 Then str = str & vbCrLf & "cbSize = " & cbSize.ToString()

        Return str
    End Function

End Class
