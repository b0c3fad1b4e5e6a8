Imports System.IO

''' <summary>
''' Reads a file made of a 196-byte header, holding stream offsets and a video stream header, then a
''' run of 8-byte records that each give where a video frame is and how long it is. It serves one
''' video stream and one audio stream. Both are built on FileData objects given the BinaryReader
''' kept open here, and close releases it.
''' </summary>
Public Class LimeFile
    Implements IVideoFile
    Implements IAudioFile

    Public fname As String
    ''' <summary>
    ''' Frames in file order, with each frame's number equal to its position; getVideoStream hands
    ''' this same list to the stream.
    ''' </summary>
    Public dataList As New ArrayList
    Private reader As BinaryReader
    Private stmhdr As RIFFstrh
    Private stmfoot As RIFFstrfvids
    ''' <summary>
    ''' Audio format is fixed by the private constructor as 8-bit mono PCM at 44100 samples per
    ''' second, not read from the file.
    ''' </summary>
    Private wavFormat As WAVEFORMATEX

    Private indexStart As Long
    Private videoStart As Long
    Private audioStart As Long
    Private audioLeng As Long

    Private videoName As String


#Region "Initialization"
    Private Sub New()
        Me.wavFormat = New WAVEFORMATEX
        Me.wavFormat.size = 18
        Me.wavFormat.nAvgBytesPerSec = 44100
        Me.wavFormat.nBlockAlign = 1
        Me.wavFormat.nChannels = 1
        Me.wavFormat.nSamplesPerSec = 44100
        Me.wavFormat.wBitsPerSamples = 8
        Me.wavFormat.wFormatTag = 1
        Me.wavFormat.cbSize = 0
        Me.wavFormat.other = New Byte() {}
    End Sub

    Public Sub New(ByVal fileName As String, ByVal percent As IProgressionViewer)
        Me.New()
        Try
            Me.fname = fileName
            ' The StreamReader is only used for its underlying stream.
            Me.readFile(New BinaryReader(New StreamReader(fileName).BaseStream), percent)

        Catch ex As IOException
            ' Only IOException is turned into this message; format errors thrown by readFile pass
            ' through unchanged.
            Throw New Exception("Error in opening the file")
        End Try
    End Sub

    Private Sub readFile(ByVal reader As BinaryReader, ByVal percent As IProgressionViewer)
        Dim hdr(195) As Byte
        Dim chunkHdr(7) As Byte
        Me.reader = reader

        percent.resetPercentage("Loading (Esc to cancel)... ", System.Drawing.Color.Violet)
        Try
            percent.changePercentage(reader.BaseStream.Position, reader.BaseStream.Length)
            reader.Read(hdr, 0, hdr.Length)
            If Not (isThisSupported(hdr, 0)) Then
                ' The reader is closed before throwing, because the caller receives no object it
                ' could close.
                reader.Close()
                Throw New Exception("Error in file format")
            End If

            ' Four offsets and lengths: audioStart and audioLeng later define the single audio
            ' chunk.
            Me.indexStart = DataConverter.readUInt32(hdr, 0)
            Me.videoStart = DataConverter.readUInt32(hdr, 4)
            Me.audioStart = DataConverter.readUInt32(hdr, 8)
            Me.audioLeng = DataConverter.readUInt32(hdr, 12)

            stmhdr = New RIFFstrh
            stmhdr.strType = DataConverter.copyBytes(hdr, 16, 4)
            stmhdr.fccType = DataConverter.copyBytes(hdr, 20, 4)
            stmhdr.dwFlags = DataConverter.readInt32(hdr, 24)
            stmhdr.wPriority = DataConverter.readInt16(hdr, 28)
            stmhdr.wLanguage = DataConverter.readInt16(hdr, 30)
            stmhdr.dwInitialFrames = DataConverter.readInt16(hdr, 32)
            stmhdr.dwScale = DataConverter.readInt32(hdr, 36)
            stmhdr.dwRate = DataConverter.readInt32(hdr, 40)
            stmhdr.dwStart = DataConverter.readInt32(hdr, 44)
            stmhdr.dwLength = DataConverter.readInt32(hdr, 48)
            stmhdr.dwSuggestedBufferSize = DataConverter.readInt32(hdr, 56)
            stmhdr.dwQuality = DataConverter.readInt32(hdr, 60)
            stmhdr.dwSampleSize = DataConverter.readInt32(hdr, 64)
            stmhdr.rcFrame = New Clipper
            stmhdr.rcFrame.Left = DataConverter.readInt32(hdr, 68)
            stmhdr.rcFrame.Top = DataConverter.readInt32(hdr, 72)
            stmhdr.rcFrame.Right = DataConverter.readInt32(hdr, 76)
            stmhdr.rcFrame.Bottom = DataConverter.readInt32(hdr, 80)

            ' Shows a 64-byte text field from the header to the user during loading.
            MessageBox.Show(DataConverter.byte2String(hdr, 92, 64))
            ' The bitmap header sits at bytes 156 to 195, its 40 bytes filling the rest of the
            ' header buffer.
            stmfoot = New RIFFstrfvids(New BITMAPINFOHEADER(hdr, 156))

            ' Records are read right after the header until fewer than 8 bytes remain or a record
            ' ends the list.
            Do While (reader.Read(chunkHdr, 0, 8) = 8)
                'If it is the end of the file -- a chunk header with its type
                ' size =0 and its body is 0

                If Not (DataConverter.readInt32(chunkHdr, 4) = 0) Then
                    ' The frame number is the list count before adding, so frames are numbered 0,
                    ' 1, 2 and so on. The first field of the record is the start and the second
                    ' the length.
                    Me.dataList.Add(New LimeVideoFrame(Me.dataList.Count, _
                        New FileData(reader, DataConverter.readUInt32(chunkHdr, 0), _
                            DataConverter.readUInt32(chunkHdr, 4))))
                Else
                    ' A record whose second field is zero marks the end of the list.
                    Exit Do
                End If

                ' On cancel the frames read so far are kept and the object is still constructed.
                If percent.isCancelled Then Exit Do
            Loop

        Catch ex As IOException
            reader.Close()
            Throw New Exception("Error in reading the file")
        End Try

    End Sub
#End Region

#Region "Implement IVideoFile"
    ''' <summary>
    ''' reader is set to Nothing, so a second call does nothing.
    ''' </summary>
    Public Sub close()
        If Not (reader Is Nothing) Then
            reader.Close()
            reader = Nothing
        End If
    End Sub

    Public Function getVideoStreamCount() As Integer Implements IVideoFile.getVideoStreamCount
        Return 1
    End Function

    Public Function getVideoStream(ByVal stmNum As Integer) As VideoStream Implements IVideoFile.getVideoStream
        ' Only stream 0 exists; any other number gives Nothing.
        If stmNum <> 0 Then Return Nothing
        Dim stm As VideoStream

        'A LIME video file has one video stream
        stm = New VideoStream(Me.stmhdr, Me.stmfoot)
        stm.VideoFrames = Me.dataList

        Return stm
    End Function

    Public Function getTotalVideoFrame() As Integer Implements IVideoFile.getTotalVideoFrame
        Return Me.dataList.Count
    End Function
#End Region

#Region "Implement IAudioFile"
    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        Dim list As New ArrayList

        ' Each call builds a new one-chunk stream covering audioStart for audioLeng bytes,
        ' whatever index is passed.
        list.Add(New FileData(reader, Me.audioStart, Me.audioLeng))
        Return New AudioStream(Me.wavFormat, list, False)
    End Function

    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        Return 1
    End Function
#End Region

    ''' <summary>
    ''' Only the first 32-bit word is checked against &amp;HC4.
    ''' </summary>
    Public Shared Function isThisSupported(ByVal buff() As Byte, ByVal offset As Integer) As Boolean
        Return (DataConverter.readInt32(buff, offset) = &HC4)
    End Function
End Class

''' <summary>
''' Wraps one frame's stream data and number. Every frame reports itself as a key frame, and
''' setKeyFrame has no effect.
''' </summary>
Friend Class LimeVideoFrame
    Implements IVideoFrame

    Private frameNo As Integer
    Private data As IStreamData

    Public Sub New(ByVal frameNo As Integer, ByVal data As IStreamData)
        Me.frameNo = frameNo
        Me.data = data
    End Sub

    Public Function getFrameData() As IStreamData Implements IVideoFrame.getFrameData
        Return Me.data
    End Function

    Public Function getFrameDataSize() As Integer Implements IVideoFrame.getFrameDataSize
        Return Me.data.getSize
    End Function

    Public Function getFrameNumber() As Integer Implements IVideoFrame.getFrameNumber
        Return Me.frameNo
    End Function

    Public Sub setFrameNumber(ByVal num As Integer) Implements IVideoFrame.setFrameNumber
        Me.frameNo = num
    End Sub

    Public Sub setKeyFrame(ByVal isKey As Boolean) Implements IVideoFrame.setKeyFrame
    End Sub

    Public Function isKeyFrame() As Boolean Implements IVideoFrame.isKeyFrame
        Return True
    End Function
End Class
