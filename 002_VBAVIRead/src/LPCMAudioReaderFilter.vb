' Widens 8-, 16-, 20- or 24-bit LPCM audio into the 32-bit LPCM that the writer filters here
' require as input. The constructor accepts any PCM source, builds a 32-bit output format and
' scales the size by the block-size ratio. filterData reads each source sample at its own width
' and writes it left-justified into 4 bytes, so full scale at every width lands near the 32-bit
' limits.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class LPCMAudioReaderFilter
    Implements IAudioFilter

    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long

    Public Sub New(ByVal percent As IProgressionViewer, ByVal format As WAVEFORMATEX, ByVal size As Long)
        ' No bit depth is checked here, so an unsupported width passes the constructor and fails
        ' only when filterData meets its first sample.
        If format.wFormatTag <> 1 Then
            Throw (New Exception("Unhandled formats."))
        End If
        srcFormat = format
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        destFormat.wBitsPerSamples = 32
        destFormat.nBlockAlign = 4 * destFormat.nChannels
        destFormat.nAvgBytesPerSec = destFormat.nBlockAlign * destFormat.nSamplesPerSec
        srcSize = size
        ' Size scales by whole blocks: 1000 bytes of 16-bit stereo (4-byte blocks) is 250 blocks,
        ' which gives 2000 bytes at 8 bytes per block.
        destSize = CLng(size / srcFormat.nBlockAlign * destFormat.nBlockAlign)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "LPCM Audio Reader Filter"
    End Function

    Public Function getDescription() As String Implements IAudioFilter.getDescription
        Return "This filter only support LPCM audio (wFormatTag=1)"
    End Function

    Public Function getSourceFormat() As WAVEFORMATEX Implements IAudioFilter.getSourceFormat
        Return srcFormat
    End Function

    Public Function getOutputFormat() As WAVEFORMATEX Implements IAudioFilter.getOutputFormat
        Return destFormat
    End Function

    Public Function getSize() As Long Implements IAudioFilter.getSize
        Return destSize
    End Function

    Public Sub start() Implements IAudioFilter.start
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        If srcFormat.wBitsPerSamples = 32 Then
            ' A 32-bit source already matches the output format, so the same buffer object is
            ' returned.
            Return buffer
        End If

        Dim dest() As Byte, i, j, val As Integer
        ReDim dest(CInt(buffer.Length * destFormat.nBlockAlign / srcFormat.nBlockAlign) - 1)
        i = 0 : j = 0
        Do While i < buffer.Length
            Select Case srcFormat.wBitsPerSamples
                Case 8
                    ' 8-bit samples are unsigned around 128, so subtracting 128 and multiplying by
                    ' 2^24 puts the signed value in the top byte: 0 gives -2147483648 and 255
                    ' gives 127 * 16777216.
                    val = (buffer(i) - 128) * 16777216
                    i += 1
                Case 16
                    val = DataConverter.readInt16(buffer, i) * 65536
                    i += 2
                Case 20
                    ' 20-bit samples sit left-justified in 3 bytes, so they are read and shifted
                    ' exactly like 24-bit ones.
                    val = DataConverter.readInt24(buffer, i) * 256
                    i += 3
                Case 24
                    val = DataConverter.readInt24(buffer, i) * 256
                    i += 3
                Case Else
                    ' This is reached only inside the loop, so an empty buffer of an unsupported
                    ' width returns an empty array instead of throwing.
                    Throw (New Exception("Error: unhandled audio type"))
            End Select
            DataConverter.writeInt32(dest, j, val)
            j += 4
        Loop
        Return dest
    End Function
End Class
