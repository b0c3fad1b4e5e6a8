''' <summary>
''' Class for Wave Audio File. Also the parent for sound chunk in AVI files.
''' </summary>
Partial Public Class WAVFile
    Inherits RIFFFile
    Implements IAudioFile
    ''' <summary>
    ''' Set only by the file name constructor. It stays Nothing for the reader and AudioStream
    ''' constructors, so getFileName returns Nothing for those.
    ''' </summary>
    Private fName As String
    ''' <summary>
    ''' Kept open after loading because saveAs copies the chunks from this reader. close() releases
    ''' it.
    ''' </summary>
    Private reader As System.IO.BinaryReader
    ''' <summary>
    ''' The File name constructor for the Wave audio class. Open the file
    ''' and Read the file chunk by chunk
    ''' </summary>
    ''' <param name="fileName">The file name of the wave audio file.</param>
    ''' <param name="percent">The IProgressionViewer object used for updating
    ''' the percentage of the progress of opeing the file.</param>
    Sub New(ByVal fileName As String, ByVal percent As IProgressionViewer)
        ' Only an IOException is turned into the generic message; any other exception passes
        ' through unchanged.
        Try
            Me.fName = fileName
            Me.readFile(New System.IO.BinaryReader(New System.IO.StreamReader(fileName).BaseStream), percent)
        Catch ioe As System.IO.IOException
            Throw (New System.Exception("Error in opening the file"))
        End Try
    End Sub
    ''' <summary>
    ''' The reader constructor for WAVFile. This constructor will be
    ''' only used by other class and will not be used by this class itself.
    ''' </summary>
    ''' <param name="reader">The BinaryReader object that represent the stream
    ''' of this WAVFile.</param>
    ''' <param name="percent">The IProgressionViewer object used for updating
    ''' the percentage of the progress of opeing the file.</param>
    Sub New(ByVal reader As System.IO.BinaryReader, ByVal percent As IProgressionViewer)
        ' fName is not set here, so the same-name check in saveAs never matches a file opened this
        ' way.
        Me.readFile(reader, percent)
    End Sub

    Private Sub readFile(ByVal reader As System.IO.BinaryReader, ByVal percent As IProgressionViewer)
        ' Holds the 12-byte RIFF header: "RIFF" at 0, the RIFF size at 4, and the form type at 8.
        Dim header(11) As Byte
        Me.reader = reader
        percent.resetPercentage("Loading (Esc to cancel)... ", System.Drawing.Color.Violet)
        Try
            percent.changePercentage(reader.BaseStream.Position, reader.BaseStream.Length)
            reader.Read(header, 0, 12)
            ' only detect WAV file
            If Not WAVFile.isThisSupported(header, 0) Then
                ' The reader is closed before throwing so a rejected file is not left open.
                reader.Close()
                Throw New System.Exception("Error in file format")
            End If
            ' Rewinds to offset 8, the form type. The RIFF size read from bytes 4 to 7 is passed
            ' in separately.
            reader.BaseStream.Seek(8, IO.SeekOrigin.Begin)
            Me.chunkList.Add(New RIFFWAV(percent, reader, DataConverter.readInt32(header, 4)))
            If percent.isCancelled Then Return ' User cancelled, discard everything and return
        Catch ioe As System.IO.IOException
            reader.Close()
            Throw New System.Exception("Error in reading the file")
        End Try
    End Sub

    ''' <summary>
    ''' Wraps a single audio stream for saving, as MultiAud.saveAll does for each track. No reader
    ''' and no file name are set.
    ''' </summary>
    Sub New(ByVal stm As AudioStream)
        Me.chunkList.Add(New RIFFWAV(stm))
    End Sub
    ''' <summary>
    ''' Save the Wave Audio File as another file using this method.
    ''' </summary>
    ''' <param name="percent">The IProgressionViewer object used to show
    ''' progress information to the user.</param>
    ''' <param name="fileName">The new file name</param>
    Public Overrides Sub saveAs(ByVal percent As IProgressionViewer, ByVal fileName As String)
        ' Exact string comparison. It guards against writing over the file still being read
        ' through Me.reader.
        If Me.fName = fileName Then Throw New System.Exception("Cannot write to original file in current version.")
        percent.resetPercentage("Saving...", System.Drawing.Color.Khaki)
        Dim writer As System.IO.BinaryWriter = Nothing
        Try
            Dim i As Int32
            ' StreamWriter creates the file or truncates an existing one.
            writer = New System.IO.BinaryWriter(New System.IO.StreamWriter(fileName).BaseStream)
            percent.changePercentage(0, getFileSize)
            i = 0
            ' Cancellation is checked between chunks, so a cancelled save leaves a partly written
            ' file.
            While i < Me.chunkList.Count And Not percent.isCancelled
                ' Me.reader is Nothing when this object was built from an AudioStream.
                DirectCast(Me.chunkList(i), RIFFWAV).saveChunk(percent, Me.reader, writer)
                i += 1
            End While
            writer.Close()
        Catch e As System.Exception
            If writer IsNot Nothing Then writer.Close()
            Throw New System.Exception("Error in writing destination file")
        End Try
    End Sub
    ''' <summary>
    ''' Close the file. And make sure no further read or write to this class will
    ''' work. All the future operation will be invalid.
    ''' </summary>
    ''' <remarks>It is very important to close the file once you have finished or
    ''' failed to open, the file this class represents in order not to have any
    ''' problem in writing a file with the same name.</remarks>
    Public Overrides Sub close()
        ' Once reader is Nothing, further calls do nothing.
        If Not reader Is Nothing Then
            reader.Close()
            reader = Nothing
        End If
    End Sub

    Public Overrides Function getFileSize() As Long
        ' Every constructor that completes adds exactly one RIFFWAV as chunkList(0). Its size
        ' covers the whole file.
        Return DirectCast(Me.chunkList(0), RIFFWAV).getSize
    End Function
    ''' <summary>
    ''' Get the opening filename of this file object.
    ''' </summary>
    ''' <returns>The file name of the file opend or <c>Nothing</c> in Visual Basic
    ''' if it is not referenced to any file yet.</returns>
    Public Overrides Function getFileName() As String
        Return Me.fName
    End Function

    Public Overloads Overrides Function findChunk(ByVal fccType As String) As IRIFFFormat
        Return DirectCast(Me.chunkList(0), RIFFWAV).findChunk(fccType)
    End Function
    ''' <summary>
    ''' Get the information RIFF chunk stored within the list Wave
    ''' </summary>
    ''' <returns>The RIFFList object represent the information RIFF chunk</returns>
    Public Function getInfoChunk() As RIFFLIST
        ' DirectCast of Nothing gives Nothing, so this returns Nothing when there is no INFO list.
        Return DirectCast(DirectCast(chunkList(0), RIFFLIST).findChunk("INFO"), RIFFLIST)
    End Function
    ''' <summary>
    ''' Modifying the information of the WAV File. Passing <paramref>infoChunk</paramref> to this method
    ''' will change the information in the current file object. If the infoChunk is null,
    ''' it means the information value will be deleted if there is any previously.
    ''' </summary>
    ''' <param name="infoChunk">The new information to modify with. Or null if it is to delete
    ''' the information</param>
    Public Sub changeInfoChunk(ByVal infoChunk As RIFFLIST)
        Dim info As RIFFLIST = DirectCast(DirectCast(chunkList(0), RIFFLIST).findChunk("INFO"), RIFFLIST)
        ' Three cases: replace an existing INFO list, add a new one, or remove it when infoChunk
        ' is Nothing.
        If Not infoChunk Is Nothing Then
            ' changing the information
            If Not info Is Nothing Then
                ' An empty replacement removes the existing INFO list rather than keeping an empty
                ' one.
                If infoChunk.dataList.Count > 0 Then
                    info.dataList = infoChunk.dataList
                Else
                    DirectCast(Me.chunkList(0), RIFFLIST).dataList.Remove(info)
                End If
            Else
                ' adding the information
                If infoChunk.dataList.Count > 0 Then
                    DirectCast(Me.chunkList(0), RIFFWAV).dataList.Add(infoChunk)
                End If
            End If
        Else
            If Not info Is Nothing Then
                DirectCast(Me.chunkList(0), RIFFLIST).dataList.Remove(info)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Get the number of audio stream in the wave file. In fact,
    ''' there is only one audio stream in a Wave audio file. In AVI
    ''' file, there are multiple audio streams
    ''' </summary>
    ''' <returns>The total number of audio stream in the file.</returns>
    Public Function getAudioStreamCount() As Integer Implements IAudioFile.getAudioStreamCount
        ' Always 1, and getAudioStream ignores its index.
        Return 1
    End Function

    Public Function getAudioStream(ByVal index As Integer) As AudioStream Implements IAudioFile.getAudioStream
        ' Throws NullReferenceException if the "fmt " or "data" chunk is missing, since the casts
        ' yield Nothing.
        Dim stm As New AudioStream(DirectCast(findChunk("fmt "), RIFFfmt).waveformat_extended_tag, DirectCast(findChunk("data"), RIFFdata).dataList, False)
        ' A zero average byte rate marks the stream as variable bit rate.
        stm.isVBR = (stm.getFormat.nAvgBytesPerSec = 0)
        Return stm
    End Function

    Public Function getAudioSize() As Long
        ' getSize includes the 8-byte chunk header. For example, a size of 176408 with nBlockAlign
        ' 4 gives (176408 - 8) / 4 = 44100 blocks. '/' divides as Double, and the result is
        ' rounded, not truncated, on conversion to Long.
        Return (DirectCast(findChunk("data"), RIFFdata).getSize - 8) / DirectCast(findChunk("fmt "), RIFFfmt).waveformat_extended_tag.nBlockAlign
    End Function
    ''' <summary>
    ''' Check if the file is a WAV suitable
    ''' </summary>
    ''' <param name="buffer">The first 12 byte file signature</param>
    ''' <param name="offset">The offset of the 12 byte file signature </param>
    ''' <returns><c>true</c> if the buffer of the given offset is a file
    ''' of Wave file. <c>false</c> otherwise.</returns>
    Public Shared Function isThisSupported(ByVal buffer() As Byte, ByVal offset As Int32) As Boolean
        ' And evaluates both sides, so the buffer needs offset + 12 bytes. The size field at
        ' offset + 4 is not checked.
        Return (DataConverter.byte2String(buffer, offset, 4) = "RIFF" And DataConverter.byte2String(buffer, offset + 8, 4) = "WAVE")
    End Function
End Class
