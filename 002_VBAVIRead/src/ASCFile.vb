''' <summary>
''' An .ASC drop-frame script: one AVIScript a line, TAB separated: the source frame with a letter
''' ("b" marks the odd half frame), the sequence, the output frame, and further fields that are
''' ignored. Empty lines and lines starting with // or ' are skipped.
''' </summary>
Public Class ASCFile
    Private scriptList As ArrayList

    ''' <summary>
    ''' An empty script, for TPRFile to fill with insert.
    ''' </summary>
    Protected Sub New()
        scriptList = New ArrayList
    End Sub

    ''' <summary>
    ''' Throws when the file cannot be read or one of its lines cannot be parsed, so the caller may
    ''' try the file as a TPRFile.
    ''' </summary>
    Public Sub New(ByVal fileName As String)
        Me.New()
        Dim reader As StreamReader
        Try
            reader = New StreamReader(fileName)
        Catch ex As IOException
            Throw New Exception("Error in reading script file")
        End Try
        Try
            readScript(reader)
        Finally
            reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the script from text, as the Script Editor holds it.
    ''' </summary>
    Friend Sub New(ByVal reader As TextReader)
        Me.New()
        readScript(reader)
    End Sub

    Private Sub readScript(ByVal reader As TextReader)
        Dim line As String, field As String, script As AVIScript
        line = reader.ReadLine()
        While Not line Is Nothing
            If Not line.Equals("") And Not line.StartsWith("//") And Not line.StartsWith("'") Then
                Try
                    script = New AVIScript
                    field = line.Substring(0, line.IndexOf(ControlChars.Tab))
                    If field.EndsWith("b") Then
                        script.sourceFrame = CInt(field.Substring(0, field.Length - 1)) * 2 + 1
                    Else
                        script.sourceFrame = CInt(field.Substring(0, field.Length - 1)) * 2
                    End If
                    line = line.Substring(line.IndexOf(ControlChars.Tab) + 1)
                    script.sequence = line.Substring(0, line.IndexOf(ControlChars.Tab))
                    line = line.Substring(line.IndexOf(ControlChars.Tab) + 1)
                    If line.IndexOf(ControlChars.Tab) <> -1 Then
                        script.outputFrame = CInt(line.Substring(0, line.IndexOf(ControlChars.Tab)))
                    Else
                        script.outputFrame = CInt(line)
                    End If
                    ' The source frame moves to the first "1"; a space before it is no position.
                    If script.sequence.IndexOf(" ") = -1 Or script.sequence.IndexOf(" ") > script.sequence.IndexOf("1") Then
                        script.sourceFrame += script.sequence.IndexOf("1")
                    Else
                        script.sourceFrame += script.sequence.IndexOf("1") - 1
                    End If
                    scriptList.Add(script)
                Catch ex As Exception
                    Throw New Exception("Error in script file format")
                End Try
            End If
            line = reader.ReadLine()
        End While
    End Sub

    ''' <summary>
    ''' Throws on a script the insert routines cannot apply: no entry, a sequence with no '1', with
    ''' characters other than '0', '1' and one space, or frames that do not increase.
    ''' </summary>
    Public Sub scriptErrorCheck(ByVal percent As IProgressionViewer)
        Dim i, j As Integer, script As AVIScript, previous As AVIScript = Nothing
        If scriptList.Count = 0 Then Throw New Exception("Error in script content, no script")
        For i = 0 To scriptList.Count - 1
            percent.changePercentage(i, scriptList.Count)
            script = getScript(i)
            Dim wrong As Boolean = AVIScript.oneCount(script.sequence) = 0 Or script.sequence.IndexOf(" ") <> script.sequence.LastIndexOf(" ")
            For j = 0 To script.sequence.Length - 1
                If "01 ".IndexOf(script.sequence.Chars(j)) = -1 Then wrong = True
            Next
            If Not previous Is Nothing Then
                If script.sourceFrame <= previous.sourceFrame Or script.outputFrame <= previous.outputFrame Then wrong = True
            End If
            If wrong Then Throw New Exception("Error in script content, Source frame = " & (script.sourceFrame / 2).ToString("0.0"))
            previous = script
        Next
    End Sub

    Public Function getLastOutputFrame() As Integer
        Return getScript(scriptList.Count - 1).outputFrame
    End Function

    Public Function getLastSourceFrame() As Integer
        Return getScript(scriptList.Count - 1).sourceFrame
    End Function

    ''' <summary>
    ''' The entries (AVIScript) in file order; the list itself, not a copy.
    ''' </summary>
    Public Function getScriptList() As ArrayList
        Return scriptList
    End Function

    Public Function getScriptCount() As Integer
        Return scriptList.Count
    End Function

    Public Function getScript(ByVal index As Integer) As AVIScript
        Return CType(scriptList(index), AVIScript)
    End Function

    Public Sub insert(ByVal index As Integer, ByVal script As AVIScript)
        scriptList.Insert(index, script)
    End Sub

    ''' <summary>
    ''' Writes a Matroska timecode v2 file: the time in milliseconds of each of numFrames frames,
    ''' placed at 120000/1001 fps by the script as insertDrop120 places them.
    ''' </summary>
    Public Sub SaveMKVTimecode(ByVal fileName As String, ByVal numFrames As Integer, ByVal percent As IProgressionViewer)
        Dim i As Integer
        Dim video As New VideoStream(New RIFFstrh, New RIFFstrfvids(New BITMAPINFOHEADER))
        Dim frameData As New FileData(New BinaryReader(New MemoryStream(New Byte(0) {})), 0, 1)
        For i = 0 To numFrames - 1
            video.VideoFrames.Add(New AVIDCFrame(frameData, True))
        Next
        Dim avi As New AVIFileNew(percent, video, New AudioStream() {}, 0)
        avi.insertDrop120(percent, 0, Me)

        Dim writer As New StreamWriter(fileName)
        writer.WriteLine("# timecode format v2")
        For i = 0 To video.VideoFrames.Count - 1
            If CType(video.VideoFrames(i), IVideoFrame).getFrameDataSize <> 0 Then
                writer.WriteLine((i * 1001 / 120).ToString("0.000", Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        writer.Close()
    End Sub
End Class
