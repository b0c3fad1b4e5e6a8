' Converts 32-bit LPCM audio into 16-bit LPCM as one IAudioFilter stage. The constructor accepts
' only a 32-bit PCM source and derives the 16-bit output format and output size from it, and the
' getters return those values. filterData then converts each buffer by keeping the upper 16 bits
' of every sample.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class LPCM16bitWriterFilter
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
        ' destFormat is a new WAVEFORMATEX built from the source's bytes, so the field changes
        ' below leave srcFormat as it was. Block align and byte rate are then recomputed: stereo
        ' at 44100 Hz gives 2 * 2 = 4 bytes per block and 176400 bytes per second.
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        destFormat.wBitsPerSamples = 16
        destFormat.nBlockAlign = CInt(destFormat.wBitsPerSamples / 8 * destFormat.nChannels)
        destFormat.nAvgBytesPerSec = destFormat.nSamplesPerSec * destFormat.nBlockAlign
        srcSize = size
        ' Output is half the input size because every 32-bit sample becomes 16 bits, so 1000
        ' source bytes give 500.
        destSize = CInt(size * destFormat.wBitsPerSamples / srcFormat.wBitsPerSamples)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "LPCM 16bits Writer Filter"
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
        ' Output length is buffer.Length scaled by the ratio of block sizes, so buffer must hold
        ' whole 4-byte samples. For example, 16 bytes of stereo input (two 8-byte blocks) give 8
        ' output bytes.
        ReDim dest(CInt(buffer.Length * destFormat.nBlockAlign / srcFormat.nBlockAlign) - 1)
        i = 0 : j = 0
        Do While i < buffer.Length
            Dim val As Integer = DataConverter.readInt32(buffer, i)
            i += 4
            ' Dividing by 65536 and flooring keeps the top 16 bits with their sign, like an
            ' arithmetic shift: &H12345678 becomes &H1234, and -1 stays -1 rather than rounding
            ' toward zero.
            DataConverter.writeInt16(dest, j, CInt(Math.Floor(val / 65536)))
            j += 2
        Loop
        Return dest
    End Function
End Class
