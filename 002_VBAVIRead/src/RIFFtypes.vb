''' <summary>
''' A Class that represents '##wb' chunks in RIFFLIST('movi')
''' </summary>
''' <remarks>
''' The idxType is set to <c>AVIIF_KEYFRAME</c> when it's first 
''' constructed. When it's read from the file that value is
''' assigned when isThisIndex returns true. If that value
''' gets set later, it won't get written to the file again.
''' </remarks>
Public Class RIFF00wb
    Implements IRIFFFormat, IAVIStreamFrame, IIndexable
#Region "Class Variables"
    ''' <summary>
    ''' The way this chunk should appear in the idx1 chunk!
    ''' </summary>
    Public idxType As Integer
    ''' <summary>
    ''' Exposes idxType through IIndexable, so both names read and write the same value.
    ''' </summary>
    Public Property indexType() As Integer Implements IIndexable.idxtype
        Get
            Return idxType
        End Get
        Set(ByVal Value As Integer)
            idxType = Value
        End Set
    End Property
    ''' <summary>
    ''' Four-character chunk id: a two-digit stream number followed by "wb", for example "01wb".
    ''' </summary>
    Protected chkType As String 'hmm.. hard-coded types! yep...
    'could be varied, but now deemed un necessary =00wb. Lost of time 
    'implementing that...
    Protected data As IStreamData
    ''' <summary>
    ''' The number of the stream this frame belongs to..
    ''' </summary>
    Protected stmNum As Integer
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Returns the body holder, which for chunks read from a file is a FileData.
    ''' </summary>
    Public Function getData() As IStreamData
        Return data
    End Function
    ''' <summary>
    ''' Runs before stmNum is assigned, so getStreamNumber returns 0 and chkType starts as "00wb".
    ''' The reader constructor overwrites it afterward.
    ''' </summary>
    Protected Sub New()
        chkType = getStreamNumber.ToString("00") + "wb"
    End Sub


    ''' <summary>
    ''' Formats the stream number with two digits (3 becomes "03wb") and marks the frame as a
    ''' keyframe by default.
    ''' </summary>
    Public Sub New(ByVal stmNum As Integer, ByVal data As IStreamData)
        Me.data = data
        Me.stmNum = stmNum
        chkType = stmNum.ToString("00") + "wb"
        indexType = VFW32.AVIIF_KEYFRAME
    End Sub
    ''' <summary>
    ''' Does not load the body. FileData records the reader, the current position and the length.
    ''' The stream then skips the body plus any pad byte: length 1001 seeks 1002 bytes. idxType
    ''' stays 0 until isThisIndex matches.
    ''' </summary>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal chType As String, ByVal length As Integer)
        Me.New()
        data = New FileData(reader, reader.BaseStream.Position, length)
        reader.BaseStream.Seek(length + (length And 1), IO.SeekOrigin.Current)
        chkType = chType
        ' The first two characters of the id give the stream number: "01wb" gives 1.
        stmNum = CInt(chType.Substring(0, 2))
    End Sub
#End Region

#Region "Class Methods"
    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return chkType
    End Function


    ''' <summary>
    ''' Writes the 8-byte header, then the body through data.saveToFile, then one zero byte when the
    ''' body size is odd. The size field excludes that pad byte.
    ''' </summary>
    Public Overridable Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer(7) As Byte
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        DataConverter.writeUInt32(buffer, 4, (data.getSize))
        writer.Write(buffer, 0, 8)
        data.saveToFile(writer)
        ' The numeric result of the And converts to Boolean, true for any odd size.
        If data.getSize And 1 Then
            buffer(0) = 0
            writer.Write(buffer, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Header plus body, without the pad byte.
    ''' </summary>
    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Return data.getSize() + 8
    End Function
    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return True
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function
    Public Overrides Function ToString() As String
        Return "Audio frame" + vbCrLf + _
        "Size = " + (getSize - 8).ToString + vbCrLf + _
        "Stream Numer = " + stmNum.ToString
    End Function
    Public Function getStreamNumber() As Integer Implements IAVIStreamFrame.getStreamNumber
        Return stmNum
    End Function
#End Region

    Public Function isThisIndex(ByVal ix01 As IX01Data, ByVal baseOffset As Long) As Boolean Implements IAVIStreamFrame.isThisIndex
        ' A match requires equal length and an absolute file offset (index offset plus baseOffset)
        ' equal to where the body starts. The cast requires data to be a FileData, as the reader
        ' constructor sets it; any other IStreamData makes CType throw. And evaluates both sides.
        If ix01.getLength = data.getSize And ix01.offset + baseOffset = CType(data, FileData).offset Then
            ' The index entry's keyframe bit replaces whatever idxType held before.
            If ix01.isKeyFrame() Then
                idxType = VFW32.AVIIF_KEYFRAME
            Else
                idxType = 0
            End If
            Return True
        Else
            Return False
        End If

    End Function
#Region "Class Functions and subs"

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Dim str As String = DataConverter.byte2String(buffer, offset, 4)
        ' The length guard keeps Substring from failing on short strings. IsNumeric on the first
        ' two characters accepts ids such as "02wb".
        If str.Length > 2 Then
            Return str.Substring(2) = "wb" And IsNumeric(str.Substring(0, 2))
        Else
            Return False
        End If
    End Function

    Public Sub close() Implements IRIFFFormat.close
        ' Suppresses finalization of the body holder as well as of this object.
        GC.SuppressFinalize(data)
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class


''' <summary>
''' Pallete change 
''' </summary>
Public Class RIFF00pc
    Implements IRIFFFormat, IAVIStreamFrame, IIndexable
#Region "Class Variables"
    ''' <summary>
    ''' The way this chunk should appear in the idx1 chunk!
    ''' </summary>
    Public idxType As Integer
    Public Property indexType() As Integer Implements IIndexable.idxtype
        Get
            Return idxType
        End Get
        Set(ByVal Value As Integer)
            idxType = Value
        End Set
    End Property
    Protected chkType As String 'hmm.. hard-coded types! yep...
    'could be varied, but now deemed un necessary =00wb. Lost of time 
    'implementing that...
    Protected data As IStreamData
    ''' <summary>
    ''' The number of the stream this frame belongs to..
    ''' </summary>
    Protected stmNum As Integer
#End Region

#Region "Constructors"

    ''' <summary>
    ''' As in RIFF00wb, stmNum is still 0 here, so chkType starts as "00pc" until the reader
    ''' constructor replaces it.
    ''' </summary>
    Protected Sub New()
        chkType = getStreamNumber.ToString("00") + "pc"
    End Sub

    ''' <summary>
    ''' The only public constructor reads from a stream. The body stays in the file as a FileData,
    ''' the stream skips the body and its pad byte, and idxType stays 0 until isThisIndex matches.
    ''' </summary>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal chType As String, ByVal length As Integer)
        Me.New()
        data = New FileData(reader, reader.BaseStream.Position, length)
        reader.BaseStream.Seek(length + (length And 1), IO.SeekOrigin.Current)
        chkType = chType
        stmNum = CInt(chType.Substring(0, 2))
    End Sub
#End Region

#Region "Class Methods"
    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return chkType
    End Function


    Public Overridable Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer(7) As Byte
        DataConverter.string2Byte(getRIFFType, buffer, 0)
        ' The size field is the body size without the pad byte, which is written separately when
        ' the size is odd.
        DataConverter.writeUInt32(buffer, 4, data.getSize)
        writer.Write(buffer, 0, 8)
        data.saveToFile(writer)
        If data.getSize And 1 Then
            buffer(0) = 0
            writer.Write(buffer, 0, 1)
        End If
    End Sub

    Public Function getSize() As Long Implements IRIFFFormat.getSize
        ' CInt narrows to Int32 before the result widens back to Long, so a value above
        ' Int32.MaxValue throws OverflowException.
        Return CInt(data.getSize + 8)
    End Function

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return False
    End Function

    Public Overrides Function ToString() As String
        ' Subtracts the 8 header bytes so that the shown size is the body size.
        Return "Paletter Changes" + vbCrLf + _
        "Size = " + (getSize - 8).ToString + vbCrLf + _
        "Stream Number = " + stmNum.ToString
    End Function

    Public Function getStreamNumber() As Integer Implements IAVIStreamFrame.getStreamNumber
        Return stmNum
    End Function

    Public Function isThisIndex(ByVal ix01 As IX01Data, ByVal baseOffset As Long) As Boolean Implements IAVIStreamFrame.isThisIndex
        ' Same matching rule as RIFF00wb: equal length and an equal absolute offset, with data
        ' required to be a FileData.
        If ix01.getLength = data.getSize And ix01.offset + baseOffset = CType(data, FileData).offset Then
            If ix01.isKeyFrame() Then
                idxType = VFW32.AVIIF_KEYFRAME
            Else
                idxType = 0
            End If
            Return True
        Else
            Return False
        End If
    End Function
#End Region
#Region "Class Functions and subs"

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Dim str As String = DataConverter.byte2String(buffer, offset, 4)
        If str.Length > 2 Then
            ' Same test as RIFF00wb.isThisChunk, but for the "pc" suffix, as in "00pc".
            Return str.Substring(2) = "pc" And IsNumeric(str.Substring(0, 2))
        Else
            Return False
        End If
    End Function

    Public Sub close() Implements IRIFFFormat.close
        ' Unlike RIFF00wb.close, this does not suppress finalization of data.
        GC.SuppressFinalize(Me)
    End Sub

#End Region
End Class
