' Scans a raw DTS stream into a list of sync frames and derives a single audio format from the
' first frame. Parsing happens in the constructor. Leading zero bytes are skipped, then frames are
' read back to back, each frame's declared size moving the position to the next one. The scan
' stops when a block fails the sync check, the data ends, or the progress viewer reports
' cancellation. getAudioStream wraps every frame's data slice with that format as the file's one
' stream.
Imports System.IO

Public Class DTSFile
    Implements IAudioFile
    Public format As WAVEFORMATEX
    Public frameList As ArrayList

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        MyBase.New()
        parseDTSData(data, percent)
    End Sub

    Private Sub parseDTSData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim buf() As Byte
        Dim ptr As Long = 0
        Dim frame As DTSsyncframe
        frameList = New ArrayList()
        format = New WAVEFORMATEX()
        percent.resetPercentage("Parsing DTS data", Color.CadetBlue)
        ' Looking for the first sync frame
        percent.changePercentage(0, data.getSize())
        buf = data.getRealData(ptr, 16)
        ' Skips zero padding one byte at a time; only buf(0) is tested, so the scan stops at the
        ' first nonzero byte or at the end of the data.
        While (buf(0) = 0) And (ptr < data.getSize())
            ptr = ptr + 1
            buf = data.getRealData(ptr, 16)
        End While

        While ptr < data.getSize() And Not percent.isCancelled()
            buf = data.getRealData(ptr, 16)
            If Not DTSsyncframe.isDTSFrame(buf, 0) Then Exit While
            frame = New DTSsyncframe(buf, data, ptr)
            frameList.Add(frame)
            ' Advances by the frame's slice size, fsize + 1, which lands on the next sync word
            ' when frames are contiguous; anything after the first block that fails the sync test
            ' is ignored.
            ptr = ptr + frame.data.getSize()
            If frameList.Count Mod 32 = 0 Then
                percent.changePercentage(ptr)
            End If
        End While

        ' An empty or cancelled scan sets wFormatTag, nChannels and nSamplesPerSec to 0 and leaves
        ' the other format fields as the new object had them.
        If frameList.Count = 0 Or percent.isCancelled() Then
            format.wFormatTag = 0
            format.nChannels = 0
            format.nSamplesPerSec = 0
        Else
            frame = frameList(0)
            format.wFormatTag = &H2001
            Select Case frame.amode
                Case 0
                    format.nChannels = 1
                Case 1, 2, 3, 4
                    format.nChannels = 2
                Case 5, 6
                    format.nChannels = 3
                Case 7, 8
                    format.nChannels = 4
                Case 9
                    format.nChannels = 5
                Case 10, 11, 12
                    format.nChannels = 6
                Case 13
                    format.nChannels = 7
                Case 14, 15
                    format.nChannels = 8
            End Select
            ' An lff value of 1 or 2 adds one channel, so amode 9 with lff 1 gives 6 channels;
            ' amode values above 15 match no case and leave nChannels as the new WAVEFORMATEX had
            ' it.
            If frame.lff = 1 Or frame.lff = 2 Then format.nChannels = format.nChannels + 1
            Select Case frame.sfreq
                Case 1
                    format.nSamplesPerSec = 8000
                Case 2
                    format.nSamplesPerSec = 16000
                Case 3
                    format.nSamplesPerSec = 32000
                Case 6
                    format.nSamplesPerSec = 11025
                Case 7
                    format.nSamplesPerSec = 22050
                Case 8
                    format.nSamplesPerSec = 44100
                Case 11
                    format.nSamplesPerSec = 12000
                Case 12
                    format.nSamplesPerSec = 24000
                Case 13
                    format.nSamplesPerSec = 48000
                Case Else
                    Throw New Exception("SFREQ invalid")
            End Select
            ' Rate times frame bytes, divided by (nblks + 1) blocks of 32, with integer division
            ' at each step: for 48000 Hz, fsize 2012 and nblks 15, 48000 * 2013 \ 16 \ 32 gives
            ' 188718.
            format.nAvgBytesPerSec = format.nSamplesPerSec * (frame.fsize + 1) \ (frame.nblks + 1) \ 32
            format.nBlockAlign = 1
            format.wBitsPerSamples = 0
            format.cbSize = 0
            format.size = 18

        End If

    End Sub

    ''' <summary>
    ''' index is not used because getAudioStreamCount reports a single stream; the list holds each
    ''' frame's data slice in file order.
    ''' </summary>
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim dataList As ArrayList = New ArrayList()
        Dim i As Integer
        For i = 0 To frameList.Count - 1
            dataList.Add(CType(frameList.Item(i), DTSsyncframe).data)
        Next
        Dim stream As AudioStream = New AudioStream(format, dataList, True)
        stream.isVBR = False
        Return stream
    End Function
    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function

    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.readInt32(buffer, offset) = &H180FE7F And (buffer(offset + 4) And &HFC) = &HFC
    End Function
End Class
