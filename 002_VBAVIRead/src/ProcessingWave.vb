''' <summary>
''' Two audio filters for 32-bit integer PCM that rescale each sample by a gain derived from the
''' largest absolute sample in a sliding window. Both keep a circular Integer buffer allocated in
''' start, so start must run before filterData. addData writes each sample, advances the write slot
''' and keeps maxValue and maxAddress as the window's peak, calling findMaximum for a full rescan
''' only when the old peak slides out. The first class feeds input samples into the window and
''' scales them up toward full range; the second uses the reverse ratios and feeds its own output
''' into the window. Results are clamped to the Int32 range and the output has the input's byte
''' length.
''' </summary>
Public Class DynamicRangeFilter
    Implements IAudioFilter
    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    ''' <summary>
    ''' srcSize and destSize are equal because filterData writes one four-byte sample for each one
    ''' it reads.
    ''' </summary>
    Private srcSize As Long
    Private destSize As Long

    ''' <summary>
    ''' Holds nChannels*(samplingRate+delay) slots; only the newest nChannels*samplingRate are
    ''' scanned for the peak, so one peak is shared by all interleaved channels and the delay slots
    ''' just hold older samples.
    ''' </summary>
    Private dataBuffer() As Integer
    Private bufferPtr As Integer
    Private overThreshold As Boolean
    ''' <summary>
    ''' Largest absolute sample in the scanned window, and the slot holding it.
    ''' </summary>
    Private maxValue As Long
    Private maxAddress As Integer

    Private samplingRate As Integer
    Private delay As Integer
    Private threshold As Integer
    Private thresholdVolume As Integer

    Public Sub New(ByVal percent As IProgressionViewer, ByVal format As WAVEFORMATEX, ByVal size As Long, ByVal samplingRate As Integer, ByVal delay As Integer, ByVal threshold As Integer, ByVal thresholdVolume As Integer)
        ' Only wFormatTag 1 with 32 bits per sample is accepted, since filterData reads and writes
        ' raw Int32 values. thresholdVolume must be at least threshold, so the low-level gain
        ' thresholdVolume/threshold is never below 1.
        If format.wFormatTag <> 1 Or format.wBitsPerSamples <> 32 Then Throw New Exception("Unhandled formats.")
        If samplingRate <= 0 Or delay < 0 Or threshold <= 0 Or thresholdVolume < threshold Then Throw New Exception("Error in input parameters")

        srcFormat = format
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        srcSize = size
        destSize = size
        Me.samplingRate = samplingRate
        Me.delay = delay
        Me.threshold = threshold
        Me.thresholdVolume = thresholdVolume
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "Dynamic Range Filter"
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
        ' Allocates the window; filterData writes into dataBuffer, so it depends on this having
        ' run.
        ReDim dataBuffer(0 To destFormat.nChannels * (samplingRate + delay) - 1)
        Dim i As Integer
        For i = 0 To dataBuffer.Length - 1
            dataBuffer(i) = 0
        Next
        bufferPtr = 0
        overThreshold = False
    End Sub

    Private Sub findMaximum()
        Dim location As Integer
        Dim i As Integer
        Dim goal As Integer = destFormat.nChannels * samplingRate
        Dim x As Long
        Dim max As Long = 0
        Dim maxAddress As Integer = 0
        i = 0
        ' The newest sample is at bufferPtr (addData advances it after the rescan).
        location = bufferPtr + 1
        ' Example: 10 slots, goal 8, bufferPtr 2 visits 2,1,0,9,8,7,6,5; walking newest to oldest
        ' with a strict comparison keeps the newest slot on ties.
        Do While (i < goal)
            location = location - 1
            If location < 0 Then
                location = location + dataBuffer.Length
            End If

            ' Negating in Long keeps Integer.MinValue from overflowing.
            If dataBuffer(location) > 0 Then
                x = dataBuffer(location)
            Else
                x = -CLng(dataBuffer(location))
            End If

            If x > max Then
                max = x
                maxAddress = location
            End If
            i = i + 1
        Loop
        Me.maxValue = max
        Me.maxAddress = maxAddress
    End Sub

    Private Sub addData(ByVal value As Integer)
        ' A sample whose magnitude is above the current peak replaces it at once, without a rescan.
        If Math.Abs(CLng(value)) > Me.maxValue Then
            Me.maxValue = Math.Abs(CLng(value))
            Me.maxAddress = bufferPtr
            If maxValue > threshold Then overThreshold = True
            dataBuffer(bufferPtr) = value
        Else
            dataBuffer(bufferPtr) = value
            ' The slot goal samples behind the write slot has just left the window, and only if it
            ' held the peak is a rescan needed. Example: 10 slots, goal 8, bufferPtr 2 gives slot
            ' 4, while the window now spans 5 through 2.
            If ((bufferPtr - destFormat.nChannels * samplingRate + dataBuffer.Length) Mod dataBuffer.Length) = maxAddress Then
                findMaximum()
            End If
        End If
        bufferPtr = bufferPtr + 1
        If bufferPtr >= dataBuffer.Length Then bufferPtr = bufferPtr - dataBuffer.Length
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        Dim output() As Byte
        ReDim output(0 To buffer.Length - 1)
        Dim i As Integer = 0
        Dim ptr As Integer = 0
        Dim sample As Integer
        Dim scaled As Long
        While i < buffer.Length
            sample = DataConverter.readInt32(buffer, i)
            i += 4
            ' addData runs before scaling, so the current input sample is already part of the peak
            ' used for its own gain.
            addData(sample)
            If maxValue > Me.threshold Then
                ' With M = Integer.MaxValue and peak P, the target T = M -
                ' (M-P)/(M-threshold)*(M-thresholdVolume) and every sample is multiplied by T/P. T
                ' equals thresholdVolume when P equals threshold and M when P equals M, so a peak
                ' halfway between threshold and M is brought halfway between thresholdVolume and
                ' M.
                scaled = sample / maxValue * (Integer.MaxValue - CInt((Integer.MaxValue - maxValue) / (Integer.MaxValue - threshold) * (Integer.MaxValue - thresholdVolume)))
            Else
                ' Below threshold the gain is fixed; example: threshold 1000, thresholdVolume 4000
                ' turns sample -250 into -1000, which matches the upper branch at P = threshold.
                scaled = sample / threshold * thresholdVolume
            End If
            ' The Double result is rounded into the Long scaled. Values outside the Int32 range are
            ' clamped instead of overflowing.
            If scaled > Integer.MaxValue Then
                sample = Integer.MaxValue
            ElseIf scaled < Integer.MinValue Then
                sample = Integer.MinValue
            Else
                sample = scaled
            End If
            DataConverter.writeInt32(output, ptr, sample)
            ptr += 4
        End While
        Return output
    End Function
End Class

''' <summary>
''' Same window and peak tracking as DynamicRangeFilter, but the gain ratios are inverted and the
''' window is fed with output samples rather than input samples.
''' </summary>
Public Class DynamicRangeControlFilter
    Implements IAudioFilter
    Private srcFormat As WAVEFORMATEX
    Private destFormat As WAVEFORMATEX
    Private srcSize As Long
    Private destSize As Long

    Private dataBuffer() As Integer
    Private bufferPtr As Integer
    Private overThreshold As Boolean
    Private maxValue As Long
    Private maxAddress As Integer

    Private samplingRate As Integer
    Private delay As Integer
    Private threshold As Integer
    Private thresholdVolume As Integer

    Public Sub New(ByVal percent As IProgressionViewer, ByVal format As WAVEFORMATEX, ByVal size As Long, ByVal samplingRate As Integer, ByVal delay As Integer, ByVal threshold As Integer, ByVal thresholdVolume As Integer)
        If format.wFormatTag <> 1 Or format.wBitsPerSamples <> 32 Then Throw New Exception("Unhandled formats.")
        If samplingRate <= 0 Or delay < 0 Or threshold <= 0 Or thresholdVolume < threshold Then Throw New Exception("Error in input parameters")

        srcFormat = format
        destFormat = New WAVEFORMATEX(srcFormat.getBytes, 0, srcFormat.getSize)
        srcSize = size
        destSize = size
        Me.samplingRate = samplingRate
        Me.delay = delay
        Me.threshold = threshold
        Me.thresholdVolume = thresholdVolume
    End Sub

    Public Function getName() As String Implements IAudioFilter.getName
        Return "Dynamic Range Control Filter"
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
        ReDim dataBuffer(0 To destFormat.nChannels * (samplingRate + delay) - 1)
        Dim i As Integer
        For i = 0 To dataBuffer.Length - 1
            dataBuffer(i) = 0
        Next
        bufferPtr = 0
        overThreshold = False
    End Sub

    Private Sub findMaximum()
        Dim location As Integer
        Dim i As Integer
        Dim goal As Integer = destFormat.nChannels * samplingRate
        Dim x As Long
        Dim max As Long = 0
        Dim maxAddress As Integer = 0
        i = 0
        ' This scan walks forward over the nChannels*samplingRate newest samples, ending at the
        ' write slot that holds the newest one.
        location = bufferPtr - goal + dataBuffer.Length
        ' Example: 10 slots, goal 8, bufferPtr 2 starts at 4 and visits 5,6,7,8,9,0,1,2; walking
        ' oldest to newest, ties keep the oldest slot.
        Do While (i < goal)
            location = location + 1
            If location >= dataBuffer.Length Then
                location = location - dataBuffer.Length
            End If

            If dataBuffer(location) > 0 Then
                x = dataBuffer(location)
            Else
                x = -CLng(dataBuffer(location))
            End If

            If x > max Then
                max = x
                maxAddress = location
            End If
            i = i + 1
        Loop
        Me.maxValue = max
        Me.maxAddress = maxAddress
    End Sub

    Private Sub addData(ByVal value As Integer)
        If Math.Abs(CLng(value)) > Me.maxValue Then
            Me.maxValue = Math.Abs(CLng(value))
            Me.maxAddress = bufferPtr
            If maxValue > threshold Then overThreshold = True
            dataBuffer(bufferPtr) = value
        Else
            dataBuffer(bufferPtr) = value
            ' As in the other class, a rescan happens only when the slot that just left the window
            ' held the peak.
            If ((bufferPtr - destFormat.nChannels * samplingRate + dataBuffer.Length) Mod dataBuffer.Length) = maxAddress Then
                findMaximum()
            End If
        End If
        bufferPtr = bufferPtr + 1
        If bufferPtr >= dataBuffer.Length Then bufferPtr = bufferPtr - dataBuffer.Length
    End Sub

    Public Function filterData(ByVal buffer() As Byte) As Byte() Implements IAudioFilter.filterData
        Dim output() As Byte
        ReDim output(0 To buffer.Length - 1)
        Dim i As Integer = 0
        Dim ptr As Integer = 0
        Dim sample As Integer
        Dim scaled As Long
        While i < buffer.Length
            sample = DataConverter.readInt32(buffer, i)
            i += 4
            ' maxValue here is the peak of earlier outputs, since addData for this sample runs
            ' only after scaling.
            If maxValue > Me.threshold Then
                ' Divides by the target T computed from that output peak and multiplies by the
                ' peak, the reciprocal of the other filter's T/P ratio.
                scaled = sample / (Integer.MaxValue - CInt((Integer.MaxValue - maxValue) / (Integer.MaxValue - threshold) * (Integer.MaxValue - thresholdVolume))) * Me.maxValue
            Else
                ' Example: threshold 1000, thresholdVolume 4000 turns sample 2000 into 500.
                scaled = sample / thresholdVolume * threshold
            End If
            If scaled > Integer.MaxValue Then
                sample = Integer.MaxValue
            ElseIf scaled < Integer.MinValue Then
                sample = Integer.MinValue
            Else
                sample = scaled
            End If
            ' The clamped output, not the input, enters the peak window.
            addData(sample)
            DataConverter.writeInt32(output, ptr, sample)
            ptr += 4
        End While
        Return output
    End Function
End Class
