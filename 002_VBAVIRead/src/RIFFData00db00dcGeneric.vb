' Represents one AVI video chunk, "NNdc" or "NNdb", whose payload is an IStreamData. It serves
' both as a RIFF chunk that can be written back and as a video frame with a key flag and a frame
' number. Frames read from a file are numbered from a shared list of frameHandler counters keyed
' by a handle. resetFrameNum restarts a counter, and each reading constructor takes the current
' value and advances it. The key flag comes from a constructor argument or is later copied from a
' matching ix01 entry by isThisIndex, and isThisChunk is the shared test for which fourCCs belong
' here.
Imports System.IO
Imports VB_AVIRead.DataConverter
Public Class RIFF00dc
    Implements IRIFFFormat
    Implements IVideoFrame
    Implements IAVIStreamFrame
    Implements IIndexable

    ''' <summary>
    ''' Set by the constructors and by isThisIndex, and exposed through IIndexable.idxtype.
    ''' </summary>
    Public idxTypeValue As Int32
    Protected thisFrame As Int32
    Protected chkType As String
    Protected data As IStreamData
    Protected stmNum As Int32
    ''' <summary>
    ''' Shared by all instances, with one frameHandler per handle; entries are only added or reset
    ''' in this code, so separate handles keep separate counts.
    ''' </summary>
    Private Shared frameNumber As New ArrayList

    Public Property idxtype() As Integer Implements IIndexable.idxtype
        Get
            Return idxTypeValue
        End Get
        Set(ByVal value As Integer)
            idxTypeValue = value
        End Set
    End Property

    Protected Sub New()
        ' Here stmNum is still 0, so chkType starts as "00dc"; the reading constructor overwrites
        ' it with the real fourCC.
        chkType = getStreamNumber().ToString("00") & "dc"
    End Sub
    Public Sub New(ByVal stmNum As Int32, ByVal isKeyFrame As Boolean, ByVal data As IStreamData)
        Me.stmNum = stmNum
        If (isKeyFrame) Then
            ' AVIIF_KEYFRAME is the key-frame value that isKeyFrame, ToString and isThisIndex all test.
            idxtype = VFW32.AVIIF_KEYFRAME
        Else
            idxtype = 0
        End If
        chkType = getStreamNumber().ToString("00") & "dc"
        Me.data = data
    End Sub
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal chType As String, ByVal length As Int32, ByVal framehandle As Integer)
        Me.New()
        ' The payload is referenced by position and length rather than read, so the reader must
        ' sit on the first payload byte, just past the 8-byte chunk header.
        data = New FileData(reader, reader.BaseStream.Position, length)
        ' Skips the payload plus one pad byte when the length is odd, e.g. length 1001 advances
        ' 1002, leaving the reader on the next chunk header.
        reader.BaseStream.Seek(length + (length And 1), SeekOrigin.Current)
        chkType = chType
        ' The first two fourCC characters are the stream number, e.g. "01db" gives 1; non-digits
        ' there make CInt throw.
        stmNum = CInt(chType.Substring(0, 2))
        ' Takes the next number from this handle's counter; a handle with no counter yet gets one,
        ' and this frame becomes 0.
        setFrameNum(framehandle)
    End Sub

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return chkType
    End Function

    Public Overridable Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal writer As BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer(7) As Byte
        string2Byte(getRIFFType(), buffer, 0)
        ' Chunk header is the fourCC followed by the payload size as a 32-bit value, which does
        ' not count the pad byte.
        writeUInt32(buffer, 4, data.getSize())
        writer.Write(buffer, 0, 8)
        data.saveToFile(writer)
        ' RIFF chunks are word aligned, so an odd-sized payload is followed by one zero byte, the
        ' same byte the reading constructor skips.
        If ((data.getSize() And 1) = 1) Then
            buffer(0) = 0
            writer.Write(buffer, 0, 1)
        End If
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' Header plus payload, without any pad byte.
        Return CInt(data.getSize() + 8)
    End Function

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return True
    End Function
    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function
    Public Overrides Function ToString() As String
        Dim frameType As String
        If (idxTypeValue = VFW32.AVIIF_KEYFRAME) Then frameType = "Key Frame" Else frameType = "Delta Frame"
        ' An empty payload makes getSize return 8, and such a chunk is labelled a drop frame
        ' whatever its key flag.
        If (getSize() = 8) Then frameType = "Drop Frame"
        Return "Video frame" & vbNewLine & _
        "Frame number = " & thisFrame.ToString() & vbNewLine & _
        "Size = " & (getSize() - 8).ToString() & vbNewLine & _
        "Frame Type = " & frameType & vbNewLine & _
        "Stream Number = " & stmNum.ToString()
    End Function

    Public Function getFrameData() As IStreamData Implements IVideoFrame.getFrameData
        Return data
    End Function

    Public Function getFrameDataSize() As Integer Implements IVideoFrame.getFrameDataSize
        Return CInt(data.getSize())
    End Function

    Public Function isKeyFrame() As Boolean Implements IVideoFrame.isKeyFrame
        Return (idxTypeValue = VFW32.AVIIF_KEYFRAME)
    End Function

    Public Sub setKeyFrame(ByVal isKey As Boolean) Implements IVideoFrame.setKeyFrame
        'never change key frames
    End Sub

    Public Function getFrameNumber() As Int32 Implements IVideoFrame.getFrameNumber
        Return thisFrame
    End Function

    Private Sub setFrameNumber(ByVal num As Int32) Implements IVideoFrame.setFrameNumber
        thisFrame = num
    End Sub
    ''' <summary>
    ''' Restarts the handle's counter at 0, creating it if absent, so the next frame read with that
    ''' handle is numbered 0.
    ''' </summary>
    Public Shared Sub resetFrameNum(ByVal handle As Integer)
        Dim pt As Integer = 0
        Dim found As Boolean = False
        While (pt < frameNumber.Count)
            If (CType(frameNumber.Item(pt), frameHandler).handleID = handle) Then
                CType(frameNumber.Item(pt), frameHandler).frameNum = 0
                found = True
                Exit While
            End If
            pt = pt + 1
        End While
        If (found = False) Then
            frameNumber.Add(New frameHandler(handle, 0))
        End If
    End Sub
    
    Public Sub setFrameNum(ByVal handle As Integer)
        Dim pt As Integer = 0
        Dim found As Boolean = False
        While (pt < frameNumber.Count)
            If (CType(frameNumber.Item(pt), frameHandler).handleID = handle) Then
                ' The frame takes the counter's current value before it advances, e.g. counter 5
                ' gives frame 5 and leaves 6.
                thisFrame = CType(frameNumber.Item(pt), frameHandler).frameNum
                CType(frameNumber.Item(pt), frameHandler).frameNum += 1
                found = True
                Exit While
            End If
            pt = pt + 1
        End While
        If (found = False) Then
            frameNumber.Add(New frameHandler(handle, 1))
            thisFrame = 0
        End If
    End Sub

    Public Function getStreamNumber() As Int32 Implements IAVIStreamFrame.getStreamNumber
        Return Me.stmNum
    End Function
    Public Function isThisIndex(ByVal ix01 As IX01Data, ByVal baseOffset As Long) As Boolean Implements IAVIStreamFrame.isThisIndex
        ' A match needs equal length and, for a non-empty chunk, the index offset plus baseOffset
        ' equal to the chunk's file offset. An empty chunk matches on length alone and keeps its
        ' flag.
        If (ix01.getLength() <> data.getSize()) Then Return False
        If (data.getSize() > 0) Then
            ' Requires the payload to be a FileData, as the reading constructor creates it.
            If (ix01.offset + baseOffset <> CType(data, FileData).offset) Then Return False
            If (ix01.isKeyFrame()) Then
                idxTypeValue = VFW32.AVIIF_KEYFRAME
            Else
                idxTypeValue = 0
            End If
        End If
        Return True
    End Function
    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Int32) As Boolean
        Dim fourCC As String
        fourCC = byte2String(buffer, offset, 4)
        ' Strings of two characters or fewer are rejected before Substring(2) runs.
        If (fourCC.Length <= 2) Then Return False
        ' Accepts "dc" or "db" after two numeric characters, e.g. "00db" and "12dc" pass, while
        ' "01wb" fails.
        If ((fourCC.Substring(2) = "dc") Or (fourCC.Substring(2) = "db")) And IsNumeric(fourCC.Substring(0, 2)) Then
            Return True
        Else
            Return False
        End If
    End Function
    Public Sub close() Implements IRIFFFormat.close
        GC.SuppressFinalize(data)
        GC.SuppressFinalize(Me)
    End Sub
End Class
''' <summary>
''' One counter per handle: handleID names it, and frameNum is the number the next frame read with
''' that handle will get.
''' </summary>
Friend Class frameHandler

    Public handleID As Int32
    Public frameNum As Int32
    Public Sub New(ByVal handle As Integer, ByVal frameN As Integer)
        handleID = handle
        frameNum = frameN

    End Sub
End Class
