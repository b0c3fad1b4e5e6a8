''' <summary>
''' Turns interleaved 32-bit PCM into the difference between each sample and the previous sample of
''' the same channel, with format and size unchanged. One Integer per channel holds the last sample
''' seen, and bufferPtr tracks which channel the next sample belongs to. Both persist between
''' filterData calls, so a stream can be fed in pieces, and start clears them for a fresh pass.
''' </summary>
Public Class DiffienciationFilter
    Implements IAudioFilter

    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long
    Private buffer() As Integer
    Private bufferPtr As Integer

    Public Sub New(ByVal percent As IProgressionViewer, ByVal format As WAVEFORMATEX, ByVal size As Long)
        srcFormat = format
        ' Only tag 1 with 32 bits per sample is accepted; anything else throws before any state is
        ' built.
        If (format.wFormatTag <> 1) Or (format.wBitsPerSamples <> 32) Then
            Throw New Exception("Unhandled formats.")
        End If
        destFormat = New WAVEFORMATEX(srcFormat.getBytes(), 0, srcFormat.getSize())
        srcSize = size
        destSize = size
        ReDim buffer(srcFormat.nChannels - 1)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "Diffiential Filter"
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
        Dim i As Integer
        For i = 0 To buffer.Length - 1
            buffer(i) = 0
        Next
        bufferPtr = 0
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        Dim temp() As Byte
        Dim ptr, dp As Integer
        ReDim temp(buffer.Length - 1)
        ptr = 0
        dp = 0
        ' Each pass consumes one 4-byte sample, and the output has the input's length, so the
        ' input is expected to hold whole samples.
        While ptr < buffer.Length
            Dim sample As Integer = DataConverter.readInt32(buffer, ptr)
            ptr = ptr + 4
            ' The subtraction is done in Long and clamped: a previous value of 2000000000 and a
            ' current one of -2000000000 give -4000000000, which is written as Int32.MinValue.
            Dim r As Long = CLng(sample) - CLng(Me.buffer(bufferPtr))
            Me.buffer(bufferPtr) = sample
            bufferPtr = bufferPtr + 1
            ' Wraps to channel 0 after the last channel, so with 2 channels the samples alternate
            ' between slots 0 and 1.
            If bufferPtr >= Me.buffer.Length Then
                bufferPtr = bufferPtr - Me.buffer.Length
            End If
            If r > Int32.MaxValue Then
                sample = Int32.MaxValue
            ElseIf r < Int32.MinValue Then
                sample = Int32.MinValue
            Else
                sample = CInt(r)
            End If
            DataConverter.writeInt32(temp, dp, sample)
            dp = dp + 4
        End While
        Return temp
    End Function
End Class
