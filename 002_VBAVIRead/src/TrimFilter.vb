''' <summary>
''' Audio filter that replaces each 32-bit PCM sample with its difference from the previous sample
''' on the same channel, clamped to the Int32 range. The constructor rejects other formats and
''' reuses the source format as output. start clears the per-channel history, and filterData then
''' handles interleaved blocks, carrying history and channel position from one call to the next.
''' </summary>
Public Class TrimFilter
    Implements IAudioFilter

    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long
    Private sTime As Integer
    Private eTime As Integer
    Private bufferptr As Integer
    ''' <summary>
    ''' Last sample seen on each channel; bufferptr names the channel of the next sample and wraps
    ''' to 0 after the last one.
    ''' </summary>
    Private buffer() As Integer
    Public Sub New(ByVal percent As IProgressionViewer, ByVal stm As AudioStream, ByVal sTime As Integer, ByVal eTime As Integer)

        Me.sTime = sTime
        Me.eTime = eTime
        srcFormat = stm.getFormat()
        If srcFormat.wFormatTag <> 1 _
       Or srcFormat.wBitsPerSamples <> 32 Then

            Throw New System.Exception("Unsupported format")
        End If
        destFormat = New WAVEFORMATEX(srcFormat.getBytes(), 0, srcFormat.getSize())
        srcSize = stm.getFilteredDataSize()
        destSize = srcSize
        ReDim buffer(srcFormat.nChannels - 1)

    End Sub

#Region "IAudioFilter Members"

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

    ''' <summary>
    ''' Zeroing the history makes each channel's first sample pass through unchanged (x - 0).
    ''' </summary>
    Public Sub start() Implements IAudioFilter.start
        Dim nLoop As Integer = 0
        While nLoop < buffer.Length
            buffer(nLoop) = 0
            nLoop += 1
        End While
        bufferptr = 0
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData

        Dim srcptr As Integer = 0
        Dim destptr As Integer = 0
        Dim tmp32 As Integer
        Dim tmp64 As Long
        Dim result() As Byte = New Byte(buffer.Length - 1) {}
        While (srcptr < buffer.Length)

            ' Reads 4 bytes per sample, so the input length is expected to be a multiple of 4; a
            ' previous 100 and current 40 on that channel give -60.
            tmp32 = DataConverter.readInt32(buffer, srcptr)
            srcptr = srcptr + 4
            tmp64 = CLng(tmp32) - CLng(Me.buffer(bufferptr))
            Me.buffer(bufferptr) = tmp32
            bufferptr = bufferptr + 1
            If bufferptr >= Me.buffer.Length Then
                bufferptr = bufferptr - Me.buffer.Length
            End If
            ' The difference is taken as Long because two Int32 values can differ by more than
            ' Int32 holds; 2147483647 after -1 clamps to Integer.MaxValue.
            If tmp64 > Integer.MaxValue Then
                tmp32 = Integer.MaxValue
            ElseIf tmp64 < Integer.MinValue Then
                tmp32 = Integer.MinValue
            Else
                tmp32 = CInt(tmp64)
            End If
            DataConverter.writeInt32(result, destptr, tmp32)
            destptr = destptr + 4
        End While
        Return result
    End Function

#End Region
End Class
