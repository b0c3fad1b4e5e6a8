Imports System.Windows.Forms
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: input files written to a temporary folder, the main window made as AVIRead.main
''' makes it, and modal dialogs answered while a job runs.
''' </summary>
Public Module TestFiles
    Private dir As String
    Private mainWindow As BaseForm

    Public Function write(ByVal name As String, ByVal bytes() As Byte) As String
        If dir Is Nothing Then
            dir = Path.Combine(Path.GetTempPath(), "avirtests" & Guid.NewGuid().ToString("N"))
            Directory.CreateDirectory(dir)
        End If
        Dim f As String = Path.Combine(dir, name)
        File.WriteAllBytes(f, bytes)
        Return f
    End Function

    ''' <summary>The whole file as the program opens it (BaseForm.testFile).</summary>
    Public Function open(ByVal f As String) As FileData
        Dim reader As New BinaryReader(New FileStream(f, FileMode.Open, FileAccess.Read, FileShare.ReadWrite))
        Return New FileData(reader, 0, reader.BaseStream.Length)
    End Function

    Public Function window() As BaseForm
        If mainWindow Is Nothing OrElse mainWindow.IsDisposed Then
            mainWindow = New BaseForm()
            mainWindow.Show()
        End If
        AVIRead.percent = mainWindow
        Return mainWindow
    End Function

    ''' <summary>
    ''' Runs the action; each modal dialog it opens is answered with the given result (Cancel by
    ''' default) and its title and text are returned. A fill action, if given, sees each dialog
    ''' first (to set its fields or press its own button, see saveAs).
    ''' </summary>
    Public Function answerDialogs(ByVal action As Action, Optional ByVal answer As DialogResult = DialogResult.Cancel, Optional ByVal fill As Action(Of Form) = Nothing) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Timer()
        t.Interval = 100
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms
                                   If f.Modal AndAlso f.Visible Then
                                       Dim text As String = f.Text
                                       For Each c As Control In f.Controls
                                           text &= " " & c.Text
                                       Next
                                       Dim fld = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                       If fld IsNot Nothing Then text &= " " & CStr(fld.GetValue(f))
                                       seen.Add(text)
                                       If fill IsNot Nothing Then fill(f)
                                       If f.DialogResult = DialogResult.None Then f.DialogResult = answer
                                       Exit For
                                   End If
                               Next
                           End Sub
        t.Start()
        Try
            action()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function

    ''' <summary>
    ''' A fill action for answerDialogs that types the path into an open or save file dialog and
    ''' presses its Open/Save button.
    ''' </summary>
    Public Function saveTo(ByVal path As String) As Action(Of Form)
        Return Sub(d)
                   Dim box = d.Controls.OfType(Of ComboBox)().FirstOrDefault(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown)
                   If box IsNot Nothing Then box.Text = path : CType(d.AcceptButton, Button).PerformClick()
               End Sub
    End Function

    ''' <summary>A RIFF chunk (or, with a list type, a LIST/RIFF chunk) with its pad byte.</summary>
    Public Function chunk(ByVal id As String, ByVal data() As Byte, Optional ByVal listType As String = Nothing) As Byte()
        Dim ms As New MemoryStream()
        Dim w As New BinaryWriter(ms)
        w.Write(Text.Encoding.ASCII.GetBytes(id))
        If listType Is Nothing Then
            w.Write(data.Length) : w.Write(data)
        Else
            w.Write(data.Length + 4) : w.Write(Text.Encoding.ASCII.GetBytes(listType)) : w.Write(data)
        End If
        If data.Length Mod 2 = 1 Then w.Write(CByte(0))
        Return ms.ToArray()
    End Function

    Private Function ints(ByVal ParamArray values() As Integer) As Byte()
        Return values.SelectMany(Function(v) BitConverter.GetBytes(v)).ToArray()
    End Function

    ''' <summary>
    ''' An AVI of 8x8 24-bit frames at 10 fps: 00dc chunks of the given sizes (each byte of frame i
    ''' is i), key frames flagged in idx1; with audioBytes, an 8 kHz 8-bit mono PCM stream with one
    ''' 01wb chunk of that size after each frame; a LIST INFO with INAM "Test" and the given tags.
    ''' </summary>
    Public Function makeAVI(ByVal frameSizes() As Integer, ByVal keys() As Integer, Optional ByVal audioBytes As Integer = 0, Optional ByVal infoTags() As String = Nothing) As Byte()
        Dim ascii = Text.Encoding.ASCII
        Dim n As Integer = frameSizes.Length
        Dim avih = chunk("avih", ints(100000, 0, 0, &H10, n, 0, If(audioBytes > 0, 2, 1), 0, 8, 8, 0, 0, 0, 0))
        Dim vstrh = chunk("strh", ascii.GetBytes("vidsDIB ").Concat(ints(0, 0, 0, 1, 10, 0, n, 0, -1, 0, 0, &H80008)).ToArray())
        Dim vstrf = chunk("strf", ints(40, 8, 8, &H180001, 0, 192, 0, 0, 0, 0))
        Dim hdrl = avih.Concat(chunk("LIST", vstrh.Concat(vstrf).ToArray(), "strl"))
        If audioBytes > 0 Then
            Dim astrh = chunk("strh", ascii.GetBytes("auds").Concat(ints(0, 0, 0, 0, 1, 8000, 0, n * audioBytes, 0, -1, 1, 0, 0)).ToArray())
            Dim astrf = chunk("strf", ints(&H10001, 8000, 8000, &H80001).Concat(New Byte() {0, 0}).ToArray())
            hdrl = hdrl.Concat(chunk("LIST", astrh.Concat(astrf).ToArray(), "strl"))
        End If
        Dim info As IEnumerable(Of Byte) = chunk("INAM", ascii.GetBytes("Test" & vbNullChar))
        For Each tag As String In If(infoTags, New String() {})
            info = info.Concat(chunk(tag, ascii.GetBytes("2026" & vbNullChar)))
        Next
        Dim movi As New MemoryStream()
        Dim iw As New BinaryWriter(New MemoryStream())
        For i As Integer = 0 To n - 1
            iw.Write(ascii.GetBytes("00dc")) : iw.Write(If(keys.Contains(i), &H10, 0)) : iw.Write(CInt(movi.Length + 4)) : iw.Write(frameSizes(i))
            Dim c = chunk("00dc", Enumerable.Repeat(CByte(i), frameSizes(i)).ToArray())
            movi.Write(c, 0, c.Length)
            If audioBytes > 0 Then
                iw.Write(ascii.GetBytes("01wb")) : iw.Write(&H10) : iw.Write(CInt(movi.Length + 4)) : iw.Write(audioBytes)
                c = chunk("01wb", Enumerable.Repeat(CByte(128 + i), audioBytes).ToArray())
                movi.Write(c, 0, c.Length)
            End If
        Next
        Dim body = chunk("LIST", hdrl.ToArray(), "hdrl").Concat(chunk("LIST", info.ToArray(), "INFO")) _
            .Concat(chunk("LIST", movi.ToArray(), "movi")).Concat(chunk("idx1", CType(iw.BaseStream, MemoryStream).ToArray()))
        Return chunk("RIFF", body.ToArray(), "AVI ")
    End Function

    ''' <summary>Calls a window's own (private) handler, as its menu item or button does.</summary>
    Public Sub click(ByVal target As Object, ByVal handler As String)
        target.GetType().GetMethod(handler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Invoke(target, New Object() {Nothing, EventArgs.Empty})
    End Sub

    Public Function field(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).GetValue(target)
    End Function

    ''' <summary>Opens the file as BaseForm.testFile does; returns the new child window (or Nothing) and the dialogs' texts.</summary>
    Public Function openFile(ByVal f As String, Optional ByRef msgs As List(Of String) = Nothing) As Form
        Dim before As New List(Of Form)(window().MdiChildren)
        msgs = answerDialogs(Sub() window().testFile(f), DialogResult.OK)
        Return window().MdiChildren.FirstOrDefault(Function(c) Not before.Contains(c))
    End Function
End Module
