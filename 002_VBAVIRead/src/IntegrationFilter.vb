''' <summary>
''' Integrates 32-bit PCM audio by keeping a running sum per channel, with bufferPtr stepping
''' through the channels in the order their interleaved samples arrive. The output format and size
''' match the input. start clears the sums and the channel position, and the state then carries
''' across successive filterData calls.
''' </summary>
Public Class IntegrationFilter
    Implements IAudioFilter

    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX

    Private srcSize As Long
    Private destSize As Long

    Private buffer() As Long
    Private bufferPtr As Integer

    Public Sub New(ByVal percent As IProgressionViewer, _
                    ByVal format As WAVEFORMATEX, ByVal size As Long)
        Me.srcFormat = format
        ' Any format other than tag 1 at 32 bits per sample is rejected.
        If Not format.wFormatTag = 1 Or Not format.wBitsPerSamples = 32 Then
            Throw New Exception("Unhandled formats.")
        End If

        ' The output format is built anew from the source format's bytes, giving a separate object
        ' with the same fields.
        Me.destFormat = New WAVEFORMATEX(Me.srcFormat.getBytes(), 0, _
            Me.srcFormat.getSize)

        Me.srcSize = size
        Me.destSize = size

        ' One accumulator per channel, so stereo gives two entries.
        ReDim Me.buffer(Me.srcFormat.nChannels - 1)
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "Integration Filter"
    End Function

    Public Function getDescription() As String Implements IAudioFilter.getDescription
        Return "This filter only support 32-bit LPCM audio (wFormatTag=1) "
    End Function

    Public Function getSourceFormat() As WAVEFORMATEX Implements IAudioFilter.getSourceFormat
        Return Me.srcFormat
    End Function

    Public Function getOutputFormat() As WAVEFORMATEX Implements IAudioFilter.getOutputFormat
        Return Me.destFormat
    End Function

    Public Function getSize() As Long Implements IAudioFilter.getSize
        Return Me.destSize
    End Function

    Public Sub start() Implements IAudioFilter.start
        Dim i As Integer
        For i = 0 To Me.buffer.Length - 1
            Me.buffer(i) = 0
        Next i
        Me.bufferPtr = 0
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        Dim src As Integer
        Dim dst As Integer
        Dim result(buffer.Length - 1) As Byte

        src = 0
        dst = 0

        ' Each 4 bytes is one sample, and the output sample is written at the same position.
        Do While src < buffer.Length

            Dim data As Integer
            data = DataConverter.readInt32(buffer, src)
            src += 4

            'Adder filter
            Dim newData As Long
            ' The sum is kept in Long so adding Integer samples does not wrap, and it keeps its
            ' full value between calls.
            newData = data + Me.buffer(Me.bufferPtr)
            Me.buffer(Me.bufferPtr) = newData
            Me.bufferPtr += 1
            ' Wraps back to the first channel; because the position persists, a buffer that ends
            ' mid-frame continues with the right channel in the next call.
            If Me.bufferPtr >= Me.buffer.Length Then Me.bufferPtr -= Me.buffer.Length

            ' Only the output is clamped: a sum of 2147483647 plus a sample of 10 outputs
            ' Integer.MaxValue, while the accumulator keeps 2147483657.
            If (newData > Integer.MaxValue) Then
                data = Integer.MaxValue
            ElseIf (newData < Integer.MinValue) Then
                data = Integer.MinValue
            Else
                data = CInt(newData)
            End If

            'Write in the result
            DataConverter.writeInt32(result, dst, data)
            dst += 4

        Loop

        Return result
    End Function
End Class
