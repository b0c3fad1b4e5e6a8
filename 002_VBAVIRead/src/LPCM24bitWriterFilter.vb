' Converts 32-bit LPCM audio into 24-bit LPCM as one IAudioFilter stage. The constructor accepts
' only 32-bit PCM sources and builds a 24-bit output format with matching block align and byte
' rate. It also records the output size that getSize reports, and filterData drops the lowest byte
' of each sample.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class LPCM24bitWriterFilter
    Implements IAudioFilter

    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long

    Public Sub New(ByVal percent As IProgressionViewer, ByVal format As WAVEFORMATEX, ByVal size As Long)
        If format.wFormatTag <> 1 Or format.wBitsPerSamples <> 32 Then
            Throw (New Exception("Unhandled formats."))
        End If
        srcFormat = format
        ' The output format is a new WAVEFORMATEX built from the source's bytes, and only the
        ' fields tied to sample width are changed. Stereo at 48000 Hz gives 6 bytes per block and
        ' 288000 bytes per second.
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        destFormat.wBitsPerSamples = 24
        destFormat.nBlockAlign = CInt(destFormat.wBitsPerSamples / 8 * destFormat.nChannels)
        destFormat.nAvgBytesPerSec = destFormat.nSamplesPerSec * destFormat.nBlockAlign
        srcSize = size
        ' Three of every four bytes remain, so 1000 source bytes give 750.
        destSize = CInt(size * 3 / 4)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "LPCM 24bits Writer Filter"
    End Function

    Public Function getDescription() As String Implements IAudioFilter.getDescription
        Return "This filter only support 32-bit LPCM audio (wFormatTag=1) "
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
        Dim dest() As Byte, i, j As Integer
        ' Output length scales by 3/4 through the block-size ratio. Input is read in 4-byte steps,
        ' so it must hold whole samples.
        ReDim dest(CInt(buffer.Length * destFormat.nBlockAlign / srcFormat.nBlockAlign) - 1)
        i = 0 : j = 0
        Do While i < buffer.Length
            Dim val As Integer = DataConverter.readInt32(buffer, i)
            i += 4
            ' Flooring val / 256 acts as an arithmetic right shift by 8, so the sign survives:
            ' &H12345678 becomes &H123456 and -256 becomes -1.
            DataConverter.writeInt24(dest, j, CInt(Math.Floor(val / 256)))
            j += 3
        Loop
        Return dest
    End Function
End Class
