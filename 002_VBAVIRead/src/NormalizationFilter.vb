''' <summary>
''' Returns an audio stream with preamplified data. Uses the amplitude in the stream.
''' </summary>
Public Class NormalizationFilter
    Implements IAudioFilter
    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long
    Private maxLevel As Integer
    Private desiredVolume As Integer
    Public Sub New(ByVal percent As IProgressionViewer, ByVal stm As AudioStream, ByVal desiredVolume As Integer)
        'Set variables for reading...
        srcFormat = stm.getFormat()
        ' Only PCM (tag 1) with 32-bit samples is accepted. Anything else throws.
        If srcFormat.wFormatTag <> 1 Or _
           srcFormat.wBitsPerSamples <> 32 Then Throw New Exception("Unhandled formats.")
        'Set variables for writing 
        destFormat = New WAVEFORMATEX(srcFormat.getBytes(), 0, srcFormat.getSize())

        'Set variables for both
        srcSize = stm.getFilteredDataSize()
        ' Output size equals input size, since each sample is rewritten in the same format.
        destSize = stm.getFilteredDataSize()
        Me.desiredVolume = desiredVolume
        maxLevel = 0

        Dim buff() As Byte
        Dim offset As Long
        Dim length As Integer
        percent.resetPercentage("Processing...", Color.LimeGreen)
        percent.changePercentage(0, srcSize)
        offset = 0
        ' The scan reads one second of audio per call, and the last chunk is shorter.
        length = srcFormat.nAvgBytesPerSec

        stm.initFilters()
        'Pre-processing...
        'Finding the maximum level
        While offset < srcSize
            If (offset + length) > srcSize Then
                buff = stm.getFilteredData(offset, CInt(srcSize - offset))
                offset = srcSize
            Else : buff = stm.getFilteredData(offset, length)
                offset += length
            End If
            Dim i As Integer
            For i = 0 To buff.Length - 1 Step 4
                ' maxLevel holds minus the peak magnitude. Storing it negative lets
                ' Int32.MinValue, whose magnitude does not fit in Int32, be kept.
                Dim val As Integer = DataConverter.readInt32(buff, i)
                If val > 0 Then
                    If -val < maxLevel Then maxLevel = -val
                ElseIf val = Int32.MinValue Then
                    maxLevel = val
                ElseIf val < maxLevel Then
                    maxLevel = val
                End If

            Next
            percent.changePercentage(offset)
        End While
        ' Added only after the scan, so the peak is measured on data not passed through this
        ' filter.
        stm.addFilter(Me)
    End Sub
    Public Function getName() As String Implements IAudioFilter.getName
        getName = "Normalization Filter"
    End Function
    Public Function getDescription() As String Implements IAudioFilter.getDescription
        getDescription = "This filter only support 32-bit LPCM audio (wFormatTag=1) "
    End Function
    Public Function getSourceFormat() As WAVEFORMATEX Implements IAudioFilter.getSourceFormat
        getSourceFormat = srcFormat
    End Function
    Public Function getOutputFormat() As WAVEFORMATEX Implements IAudioFilter.getOutputFormat
        getOutputFormat = destFormat
    End Function
    Public Function getSize() As Long Implements IAudioFilter.getSize
        getSize = destSize
    End Function
    Public Sub start() Implements IAudioFilter.start
        'Nothing more is needed for this filter.
    End Sub
    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        'buffer won't be longer than 4*x...
        Dim res() As Byte
        Dim bufferPoint, resPoint As Integer
        Dim val As Integer
        Dim temp As Long
        res = New Byte(buffer.Length - 1) {}
        bufferPoint = 0
        resPoint = 0
        While bufferPoint < buffer.Length
            val = DataConverter.readInt32(buffer, bufferPoint)
            bufferPoint += 4
            ' Gain is desiredVolume over the peak. With a peak of 1,000,000, a desired volume of
            ' 2,000,000,000 and a sample of 500,000, the result is 1,000,000,000, then clamped to
            ' the Int32 range. A silent stream (peak 0) stays silent.
            temp = If(maxLevel = 0, 0, CLng((-CLng(val) / maxLevel) * desiredVolume))
            If temp > Int32.MaxValue Then
                val = Int32.MaxValue
            ElseIf temp < Int32.MinValue Then
                val = Int32.MinValue
            Else : val = CInt(temp)
            End If
            DataConverter.writeInt32(res, resPoint, val)
            resPoint += 4
        End While
        Return res
    End Function

End Class
