''' <summary>
''' Parses stream data into a list of audio items once, at construction. A 32-byte header gives an
''' entry count. Each 16-byte entry after the header whose first byte is 4 becomes an AudioStream
''' over a FilteredData slice, with a fixed two-channel format. item and itemCount only read that
''' list, and isThisSupported checks a signature beforehand.
''' </summary>
Public Class SRBFile
    Implements IAudioPackage
    Private dataList As ArrayList 'Array of audio items
    Private fileSize, dataSize As Long

    Public Sub New(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        parsePackData(data, percent)
    End Sub

    Private Sub parsePackData(ByVal data As IStreamData, ByVal percent As IProgressionViewer)
        Dim audioList As New ArrayList
        Dim ast As AudioStream
        Dim dataL As ArrayList
        Dim wfx As WAVEFORMATEX
        Dim readbuf() As Byte
        Dim index, entryCount, dSize As Int32
        Dim len, start As Long
        Dim newItem As AudioItem
        Dim total As Long = data.getSize
        readbuf = data.getRealData(0, 32)
        ' Data shorter than the header yields an empty package, not an error.
        If readbuf Is Nothing OrElse readbuf.Length < 32 Then
            dataList = audioList
            Return
        End If
        fileSize = DataConverter.readUInt32(readbuf, 8)
        dSize = DataConverter.readInt16(readbuf, 22)
        entryCount = DataConverter.readInt16(readbuf, 26)
        For index = 0 To entryCount - 1
            ' Stops at the first entry that would run past the data, so a header count larger than
            ' the data does no harm.
            If 32 + (CLng(index) + 1) * 16 > total Then Exit For
            readbuf = data.getRealData(32 + (index * 16), 16)
            If readbuf Is Nothing OrElse readbuf.Length < 16 Then Exit For
            If readbuf(0) = 4 Then ' This item is an audio stream
                wfx = New WAVEFORMATEX
                wfx.cbSize = 0
                wfx.nSamplesPerSec = DataConverter.readUInt16(readbuf, 14)
                wfx.nChannels = 2
                wfx.nBlockAlign = 8192 * wfx.nChannels
                wfx.nAvgBytesPerSec = (wfx.nSamplesPerSec * wfx.nChannels * 8) \ 14
                wfx.wBitsPerSamples = 0
                wfx.wFormatTag = 8321
                dataL = New ArrayList
                ' Entry fields at 4 and 8 give start and length including a 16-byte lead, which is
                ' skipped.
                start = DataConverter.readUInt32(readbuf, 4) + 16
                len = DataConverter.readUInt32(readbuf, 8) - 16
                If len > total - start Then len = total - start
                ' Trimmed to whole 16384-byte blocks; 40000 becomes 32768, and less than one block
                ' is dropped below.
                len = len - (len Mod wfx.nBlockAlign)
                If len > 0 Then
                    dataL.Add(New FilteredData(data.getPartialData(start, len)))
                    ast = New AudioStream(wfx, dataL, False)
                    newItem = New AudioItem
                    newItem.itemData = ast
                    ' Names follow the entry index, so skipped entries leave gaps such as
                    ' Audio000, Audio002.
                    newItem.name = "Audio" + index.ToString("000")
                    audioList.Add(newItem)
                End If
            End If
        Next
        dataList = audioList
    End Sub

    Public Function item(ByVal index As Integer) As AudioItem Implements IAudioPackage.item
        If dataList Is Nothing Then Return Nothing
        If index < 0 Or index >= dataList.Count Then Return Nothing
        Return DirectCast(dataList.Item(index), AudioItem)
    End Function

    Public Function itemCount() As Integer Implements IAudioPackage.itemCount
        If dataList Is Nothing Then Return 0
        Return dataList.Count
    End Function

    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        ' The first word must match the signature and the second must equal 131073.
        Return DataConverter.readInt32(buffer, offset) = &H30425253 And DataConverter.readInt32(buffer, offset + 4) = 2 ^ 17 + 1
    End Function
End Class
