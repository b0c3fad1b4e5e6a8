' Converts 32-bit LPCM audio into 8-bit unsigned LPCM as one IAudioFilter stage. The constructor
' rejects anything but 32-bit PCM and derives a one-byte-per-channel output format and a
' quarter-size output length. filterData keeps only the most significant byte of each sample and
' moves it from signed to unsigned range.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class LPCM8bitWriterFilter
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
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        destFormat.wBitsPerSamples = 8
        destFormat.nBlockAlign = CInt(destFormat.wBitsPerSamples / 8 * destFormat.nChannels)
        destFormat.nAvgBytesPerSec = destFormat.nSamplesPerSec * destFormat.nBlockAlign
        srcSize = size
        ' 8/32 of the source remains, so 1000 source bytes give 250.
        destSize = CInt(size * destFormat.wBitsPerSamples / srcFormat.wBitsPerSamples)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "LPCM 8bits Writer Filter"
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
        ReDim dest(CInt(buffer.Length * destFormat.nBlockAlign / srcFormat.nBlockAlign) - 1)
        i = 0 : j = 0
        Do While i < buffer.Length
            ' In little-endian LPCM the fourth byte of each 4-byte sample is the most significant,
            ' so reading that byte alone truncates the sample to 8 bits.
            Dim val As Byte = buffer(i + 3)
            i += 4
            ' 8-bit LPCM is unsigned with silence at 128, so flipping the top bit maps signed to
            ' unsigned: &H80 (-128) becomes 0, 0 becomes 128, and &H7F becomes 255.
            dest(j) = CByte(val Xor 128)
            j += 1
        Loop
        Return dest
    End Function
End Class
