' Converts 32-bit LPCM audio into 20-bit LPCM packed in 3-byte containers, as one IAudioFilter
' stage. The constructor rejects anything but 32-bit PCM, sets the output to 20 bits per sample in
' 3 bytes per channel, and sizes the output at three quarters of the input. filterData keeps the
' top 20 bits of each sample in that 24-bit slot.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class LPCM20bitWriterFilter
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
        destFormat.wBitsPerSamples = 20
        ' A 20-bit sample still takes 3 whole bytes, so block align is set directly rather than
        ' from the bit count, which would give 2.5 bytes per channel. Stereo gives 6.
        destFormat.nBlockAlign = 3 * destFormat.nChannels
        destFormat.nAvgBytesPerSec = destFormat.nSamplesPerSec * destFormat.nBlockAlign
        srcSize = size
        ' Each 4-byte sample shrinks to 3 bytes, so 1000 source bytes give 750.
        destSize = CInt(size * 3 / 4)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "LPCM 20bits Writer Filter"
    End Function

    Public Function getDescription() As String Implements IAudioFilter.getDescription
        Return "This filter only support 32-bit LPCM audio (wFormatTag=1) " & vbCrLf & "Not all program support this type of audio"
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
            Dim val As Integer = DataConverter.readInt32(buffer, i)
            i += 4
            ' Flooring val / 256 keeps the top 24 bits, and the mask then clears the lowest 4,
            ' leaving 20 significant bits left-justified: &H12345678 gives &H123456 and then
            ' &H123450. Because the mask is positive it also limits negative samples to 24 bits,
            ' so -1 becomes &HFFFFF0.
            DataConverter.writeInt24(dest, j, CInt(Math.Floor(val / 256)) And &HFFFFF0)
            j += 3
        Loop
        Return dest
    End Function
End Class
