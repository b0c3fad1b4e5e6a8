''' <summary>
''' Drop-frame scripts: Insert Drop Frames using script file (120fps, 60fps) and Export Script File
''' (120fps) as the AVI viewers run them on their file, the Script Editor and the MKV timecode
''' export.
''' </summary>
Public Class ScriptTests
    ''' <summary>
    ''' Two tab-separated script lines; spaces in place of tabs make ASCFile reject the file.
    ''' </summary>
    Private ReadOnly twoLines() As String = {"0a" & vbTab & "10" & vbTab & "0", "5a" & vbTab & "10010" & vbTab & "5"}

    Private Function script(ByVal name As String, ByVal ParamArray lines() As String) As String
        Return TestFiles.write(name, Text.Encoding.ASCII.GetBytes(String.Join(vbCrLf, lines) & vbCrLf))
    End Function

    Private Function tenFrames(ByVal name As String) As String
        ' Ten 192-byte frames, built by TestFiles.makeAVI.
        Return TestFiles.write(name, TestFiles.makeAVI(Enumerable.Repeat(192, 10).ToArray(), {0}))
    End Function

    ''' <summary>The frames as File > Export Frame List writes them, D for a drop, and the rate.</summary>
    Private Function layout(ByVal v As VideoStream) As String
        ' One character per frame slot, D where a frame has no data, followed by the stream's
        ' dwRate/dwScale.
        Return String.Concat(v.VideoFrames.Cast(Of IVideoFrame).Select(Function(f) If(f.getFrameDataSize = 0, "D", "F"))) & " " & v.stmHeader.dwRate & "/" & v.stmHeader.dwScale
    End Function

    <Fact>
    Public Sub InsertDrop120()
        Dim avi As New AVIFileNew(tenFrames("i120.avi"), TestFiles.window())
        avi.insertDrop120(TestFiles.window(), 0, New ASCFile(script("i120.asc", twoLines)))
        Dim old As New AVIFile(tenFrames("i120old.avi"), TestFiles.window())
        old.insertDrop120(TestFiles.window(), 0, New ASCFile(script("i120old.asc", twoLines)))
        ' AVIFileNew and AVIFile must agree: ten F, the first four followed by 3 drops and the
        ' last six by 4, giving 16 + 30 = 46 slots at 120000/1001.
        For Each v As VideoStream In {avi.getVideoStream(0), old.getVideoStream(0)}
            Assert.Equal("FDDDFDDDFDDDFDDDFDDDDFDDDDFDDDDFDDDDFDDDDFDDDD 120000/1001", layout(v))
        Next
    End Sub

    <Fact>
    Public Sub InsertDrop60()
        Dim avi As New AVIFileNew(tenFrames("i60.avi"), TestFiles.window())
        avi.insertDrop60(TestFiles.window(), 0, New ASCFile(script("i60.asc", twoLines)))
        Dim old As New AVIFile(tenFrames("i60old.avi"), TestFiles.window())
        old.insertDrop60(TestFiles.window(), 0, New ASCFile(script("i60old.asc", twoLines)))
        For Each v As VideoStream In {avi.getVideoStream(0), old.getVideoStream(0)}
            ' At 60000/1001, the first five frames take 2 slots and the rest take 3, 2, 3, 2, 3:
            ' 10 + 13 = 23 slots.
            Assert.Equal("FDFDFDFDFDFDDFDFDDFDFDD 60000/1001", layout(v))
        Next
        ' The old viewer's file applies the last (here the only) line too.
        old = New AVIFile(tenFrames("i60one.avi"), TestFiles.window())
        old.insertDrop60(TestFiles.window(), 0, New ASCFile(script("i60one.asc", twoLines(0))))
        ' With only the first line, all ten frames take 2 slots, giving 20 entries.
        Assert.Equal(20, old.getVideoStream(0).VideoFrames.Count)
    End Sub

    <Fact>
    Public Sub ExportedScriptGivesTheSameLayout()
        Dim f As String = tenFrames("expscript.avi")
        Dim avi As New AVIFileNew(f, TestFiles.window())
        avi.insertDrop120(TestFiles.window(), 1, New ASCFile(script("exp.asc", twoLines)))
        ' The empty file only fixes the output path; StreamWriter overwrites it.
        Dim exported As String = TestFiles.write("exported.asc", New Byte() {})
        Dim writer As New StreamWriter(exported)
        avi.getVideoStream(0).exportScriptFile120(writer)
        ' Closed before reading so that the buffered text reaches the file.
        writer.Close()
        ' The exported script is applied to a fresh read of the same file, and the two layouts
        ' must match.
        Dim again As New AVIFileNew(f, TestFiles.window())
        again.insertDrop120(TestFiles.window(), 0, New ASCFile(exported))
        Assert.Equal(layout(avi.getVideoStream(0)), layout(again.getVideoStream(0)))
    End Sub

    <Fact>
    Public Sub ScriptEditorOpensChecksAndSaves()
        Dim main As BaseForm = TestFiles.window()
        ' The private menu handler is called through reflection, and the new editor is taken as
        ' the last ScriptEditor child.
        GetType(BaseForm).GetMethod("mnuScript_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(main, {Nothing, EventArgs.Empty})
        Dim editor As ScriptEditor = main.MdiChildren.OfType(Of ScriptEditor).Last()
        ' Clicks Check and returns the first message text shown.
        Dim check = Function() TestFiles.answerDialogs(Sub() GetType(ScriptEditor).GetMethod("btnCheck_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(editor, {Nothing, EventArgs.Empty}))(0)
        ' A second line with 0 in its middle field is refused; the two valid lines pass.
        editor.openScript(script("edit.asc", twoLines(0), "5a" & vbTab & "0" & vbTab & "5"))
        Assert.Contains("Error in script content", check())
        editor.txtScript.Text = String.Join(vbCrLf, twoLines)
        Assert.Contains("No error", check())
        Dim saved As String = TestFiles.write("saved.asc", New Byte() {})
        editor.saveScript(saved)
        ' saveScript writes the text exactly as shown.
        Assert.Equal(editor.txtScript.Text, File.ReadAllText(saved))
        ' A TMPGEnc project of 10 frames, all output: one line, "1" from frame 0.
        Dim tpr As New MemoryStream()
        Dim w As New BinaryWriter(tpr)
        ' After the section name come a &HA byte and three Integers, then ten records of an
        ' Integer frame number and a Short 0.
        w.Write(Text.Encoding.ASCII.GetBytes("Video.DeinterlaceEx.List")) : w.Write(CByte(&HA)) : w.Write(68) : w.Write(6) : w.Write(0)
        For i As Integer = 0 To 9
            w.Write(i) : w.Write(CShort(0))
        Next
        editor.openScript(TestFiles.write("edit.tpr", tpr.ToArray()))
        ' The ten frames collapse into one line: 0a, 1, 0.
        Assert.Equal("0a" & vbTab & "1" & vbTab & "0" & vbCrLf, editor.txtScript.Text)
        editor.Close()
    End Sub

    <Fact>
    Public Sub MKVTimecodeExport()
        Dim frm As New frmExpMKVTC(New ASCFile(script("mkv.asc", twoLines)))
        frm.txtOutput.Text = TestFiles.write("tc.txt", New Byte() {})
        ' Ten frames give one output line each after the format line.
        frm.txtFrames.Text = "10"
        GetType(frmExpMKVTC).GetMethod("btnSave_Click", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(frm, {Nothing, EventArgs.Empty})
        Dim lines() As String = File.ReadAllLines(frm.txtOutput.Text)
        ' Frames on the 120000/1001 slots 0, 4, ..., 16, then 21, 26, ... (1001 / 120 ms a slot)
        Assert.Equal({"# timecode format v2", "0.000", "33.367"}, lines.Take(3))
        ' lines(k + 1) is frame k. Frame 1 on slot 4 gives 4 × 1001 / 120 = 33.367, frame 5 on
        ' slot 21 gives 175.175, and frame 9 on slot 41 gives 342.008.
        Assert.Equal({"175.175", "342.008"}, {lines(6), lines(10)})
    End Sub

    <Fact>
    Public Sub ScriptErrorsAreRefused()
        Dim f As String = tenFrames("err.avi")
        Dim avi As New AVIFileNew(f, TestFiles.window())
        ' The bad cases are a 0 middle field, a letter in it, spaces in it, a line starting lower
        ' (2a after 5a), a script with only a comment, and a last field of 20.
        Dim bad()() As String = {
            New String() {twoLines(0), "5a" & vbTab & "0" & vbTab & "5"},
            New String() {twoLines(0), "5a" & vbTab & "10x10" & vbTab & "5"},
            New String() {twoLines(0), "5a" & vbTab & "1 0 1" & vbTab & "5"},
            New String() {"5a" & vbTab & "10" & vbTab & "5", "2a" & vbTab & "10" & vbTab & "6"},
            New String() {"// no entry"},
            New String() {twoLines(0), "5a" & vbTab & "10" & vbTab & "20"}}
        For Each lines As String() In bad
            ' Each bad script must throw with a content error.
            Dim ex = Assert.ThrowsAny(Of Exception)(Sub() avi.insertDrop120(TestFiles.window(), 0, New ASCFile(script("err.asc", lines))))
            Assert.StartsWith("Error in script content", ex.Message)
        Next
        ' The failed inserts leave the stream as ten plain frames at 10/1.
        Assert.Equal("FFFFFFFFFF 10/1", layout(avi.getVideoStream(0)))
        ' Spaces instead of tabs fail in the ASCFile constructor with a format error, before any
        ' insert.
        Assert.Equal("Error in script file format", Assert.ThrowsAny(Of Exception)(Function() New ASCFile(script("err.asc", "0a 10 0"))).Message)
    End Sub
End Class
