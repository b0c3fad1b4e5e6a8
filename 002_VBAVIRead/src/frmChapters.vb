' Edits a video's chapter list: the list is read from a ChapterHandler on load, changed in place
' by the buttons, then sorted and handed back to the handler once the form has closed. The list
' box mirrors chapList index for index, and currCh/currIndex track the chapter whose values sit in
' the two text boxes, so handlers that move the selection first call updateData to copy those
' boxes into it. Several chapter text layouts can be imported and turned into frame numbers with
' the rate/scale pair, and the list can be exported as timed CHAPTERnn lines. Names alone can be
' saved to and restored from the current user's registry.
Imports Microsoft.Win32

Partial Friend Class frmChapters

    Dim ch As ChapterHandler
	''' <summary>
	''' Working list of Chapter objects; Items of lbChapter must stay in the same order so one index
	''' addresses both.
	''' </summary>
	Dim chapList As System.Collections.ArrayList
	''' <summary>
	''' Chapter being edited in the text boxes, or Nothing with currIndex -1 when no edit is
	''' pending.
	''' </summary>
	Dim currCh As Chapter
	Dim currIndex As Integer
	''' <summary>
	''' dwRate divided by dwScale is the frame rate (frames per second) used by every frame/time
	''' conversion here.
	''' </summary>
	Dim dwRate As Integer
	Dim dwScale As Integer
	Dim fileName As String
	Public Sub New(ByVal chapHand As ChapterHandler, ByVal dwRate As Integer, ByVal dwScale As Integer, ByVal fileName As String)
		MyBase.New()
		
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		
		ch = chapHand
		Me.dwRate = dwRate
		Me.dwScale = dwScale
		Me.fileName = fileName
		
	End Sub
	
	Private Sub updateList()
		Dim i As Integer
		
		currCh = Nothing
		currIndex = - 1
		
		i = 0
		lbChapter.Items.Clear()
		While i < chapList.Count
			lbChapter.Items.Add(chapList(i))
			i = i + 1
		End While
	End Sub
	
	Private Sub frmChapters_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		chapList = ch.getChapters
		
		updateList()
	End Sub
	
	Private Sub frmChapters_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Closed
		' Closing has already run updateData, so the last edit is in the list before it is sorted
		' with ArrayList.Sort and returned.
		chapList.Sort()
		
		ch.updateChapters(chapList)
	End Sub
	
	Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
		Me.Close()
	End Sub
	
	''' <summary>
	''' The new chapter is appended to both lists so their indexes stay aligned.
	''' </summary>
	Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click
		Dim newch As Chapter
		newch = New Chapter
		newch.frameNo = 0
		newch.name = ""
		chapList.Add(newch)
		lbChapter.Items.Add(newch)
	End Sub
	
	Private Sub btnMoveTo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveTo.Click
		If currCh Is Nothing = False Then
			' Uses the stored frame number, so a value typed but not yet committed is not used.
			ch.updatePosition(currCh.frameNo)
		End If
	End Sub
	
	''' <summary>
	''' Commits the text boxes into currCh and returns True only when the frame text is negative or
	''' not an integer; callers treat True as "stay put". Returns False when nothing is selected.
	''' </summary>
	Private Function updateData() As Boolean
		If currCh Is Nothing Then
			Return False
		End If
		Try
			If CInt(txtFrameNo.Text) < 0 Then
				MessageBox.Show("Please enter valid frame number")
				Return True
			End If
			If currCh.frameNo <> CInt(txtFrameNo.Text) Or currCh.name <> txtName.Text Then
				currCh.frameNo = CInt(txtFrameNo.Text)
				currCh.name = txtName.Text
			End If
		Catch ex As Exception
			MessageBox.Show("Please enter valid frame number")
			Return True
		End Try
		Return False
	End Function
	
	Private Sub lbChapter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lbChapter.SelectedIndexChanged
		If updateData() Then
			Exit Sub
		End If
		Dim oldch As Chapter
		Dim oldIndex As Integer
		oldch = currCh
		oldIndex = currIndex
		' Selection changes only after the old chapter was committed above; an invalid entry exits
		' early and leaves currCh unchanged.
		currCh = CType(lbChapter.SelectedItem, Chapter)
		currIndex = lbChapter.SelectedIndex
		If currCh Is Nothing = False Then
			txtFrameNo.Text = currCh.frameNo.ToString
			txtName.Text = currCh.name
            txtName.SelectAll()
			txtFrameNo.ReadOnly = False
			txtName.ReadOnly = False
		End If
		If (oldch Is Nothing = False) And (currIndex <> oldIndex) Then
			' Reassigning the same object makes the list box redraw the old entry with its edited
			' values.
			lbChapter.Items(oldIndex) = oldch
		End If
	End Sub
	
	Private Sub frmChapters_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' An invalid frame number cancels the close, keeping the form open for correction.
        e.Cancel = updateData()
	End Sub
	
	Private Sub btnRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemove.Click
		If currCh Is Nothing Then
			Exit Sub
		End If
		' Clearing currCh first means the SelectedIndexChanged raised by the removal does not copy
		' the text boxes into another chapter.
		currCh = Nothing
		currIndex = - 1
		chapList.RemoveAt(lbChapter.SelectedIndex)
		lbChapter.Items.RemoveAt(lbChapter.SelectedIndex)
		txtFrameNo.ReadOnly = True
		txtName.ReadOnly = True
	End Sub
	
	Private Sub btnRefresh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
		Dim i As Integer
		If updateData() Then
			Exit Sub
		End If
		' Throws away local edits and reloads the handler's current list.
		chapList = ch.getChapters
		currCh = Nothing
		currIndex = - 1
		
		i = 0
		lbChapter.Items.Clear()
		While i < chapList.Count
			lbChapter.Items.Add(chapList(i))
			i = i + 1
		End While
		txtName.ReadOnly = True
		txtFrameNo.ReadOnly = True
	End Sub
	
	
	Private Sub txtName_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtName.KeyPress
        ' Enter moves to the next chapter, whose selection change commits the name just typed.
        If e.KeyChar <> Chr(Keys.Enter) Then
            Exit Sub
        End If
        If lbChapter.SelectedIndex < lbChapter.Items.Count - 1 Then
            lbChapter.SelectedIndex += 1
        End If
    End Sub
	
	Private Function parseFrameNum(ByVal num As Integer) As Integer
		' Rescales a frame count taken at 30000/1001 frames per second to this video's rate; e.g.
		' 300 with rate 25, scale 1: 300*1001/30000 = 10.01 s, times 25 = 250.25, giving 250.
		parseFrameNum = CInt(num * 1001 / 30000 * dwRate / dwScale)
	End Function
	
	''' <summary>
	''' Accepts "h:m:s" or "h:m:s:digits", where the trailing digits are a decimal fraction of a
	''' second; e.g. "00:01:02:500" is 62.5 s, and at rate 25, scale 1 gives 1562.5, which CInt
	''' rounds to even, 1562.
	''' </summary>
	Private Function parseFrameTime(ByVal tim As String) As Integer
		Dim firstStr As String
		Dim fraction As Double
		Dim hour As Double
		Dim min As Double
		Dim sec As Double

		firstStr = tim
		hour = CDbl(firstStr.Substring(0, firstStr.IndexOf(":")))
		firstStr = firstStr.Substring(firstStr.IndexOf(":") + 1)
		min = CDbl(firstStr.Substring(0, firstStr.IndexOf(":")))
		firstStr = firstStr.Substring(firstStr.IndexOf(":") + 1)
		If firstStr.IndexOf(":") <> -1 Then
			sec = CDbl(firstStr.Substring(0, firstStr.IndexOf(":")))
			firstStr = firstStr.Substring(firstStr.IndexOf(":") + 1)
			fraction = CDbl(firstStr) / (10 ^ firstStr.Length)
		Else
			sec = CDbl(firstStr)
			fraction = 0
		End If
		
		min = min + (hour * 60)
		sec = sec + fraction + (min * 60)
		Return CInt(sec * dwRate / CDbl(dwScale))
	End Function
	
	Private Sub btnImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImport.Click
		Dim fd As MyFileDialog
		fd = New MyFileDialog(False, "dallalix", "AVIRead", "ImportChapter")
		fd.addFilter("Chapter File", "*.txt")
		fd.addFilter("DVDMaestro Chapter File", "*.chp")
		fd.addFilter("BSPlayer Chapter File", "*.chf")
		fd.othName = fileName
		If fd.showDialog(Me) <> Windows.Forms.DialogResult.OK Then
			Exit Sub
		End If
		
		Dim stm As MyStreamReader = Nothing
		Try
			Dim ret As System.Collections.ArrayList
			ret = New System.Collections.ArrayList
			Dim str As String
			Dim retch As Chapter
			Dim tc As String()
			Dim m As Integer
			stm = New MyStreamReader(fd.FileName)
			str = stm.readLine
			' The first line picks the layout; an unrecognised one leaves ret empty so the list is
			' unchanged. In most branches the header line is itself read as the first entry.
			If str = "[CHAPTERS]" Then
				While Not str Is Nothing
					If str.IndexOf("=") <> -1 Then
						retch = New Chapter
						
						str = str.Substring(str.IndexOf("=") + 1)
						' Lines look like "key=frame name"; the frame is counted at 30000/1001 fps
						' and rescaled.
						retch.frameNo = parseFrameNum(CInt(str.Substring(0, str.IndexOf(" "))))
						retch.name = str.Substring(str.IndexOf(" ") + 1)
						
						ret.Add(retch)
					End If
					
					str = stm.readLine
				End While
			ElseIf str = "chapter=0:" Then 
				While Not str Is Nothing
					If str.IndexOf("=") <> -1 Then
						str = str.Substring(str.IndexOf("=") + 1)
						If str.IndexOf(":") <> -1 Then
							str = str.Substring(0, str.IndexOf(":"))
						End If
						retch = New Chapter
						retch.frameNo = parseFrameNum(CInt(str))
						' Files without names take the name of the existing chapter at the same
						' position, if there is one.
						If ret.Count < chapList.Count Then
							retch.name = CType(chapList(ret.Count), Chapter).name
						End If
						
						ret.Add(retch)
					End If
					str = stm.readLine
				End While
			ElseIf str = "00:00:00:000" Then 
				While Not str Is Nothing
					If str <> "" Then
						retch = New Chapter
						retch.frameNo = parseFrameTime(str)
						If ret.Count < chapList.Count Then
							retch.name = CType(chapList(ret.Count), Chapter).name
						End If
						
						ret.Add(retch)
					End If
					str = stm.readLine
				End While
			ElseIf str = "$Spruce_IFrame_List" Then 
				' The header line is skipped here; each following non-empty line is a time.
				str = stm.readLine
				While Not str Is Nothing
					If str <> "" Then
						retch = New Chapter
						retch.frameNo = parseFrameTime(str)
						If ret.Count < chapList.Count Then
							retch.name = CType(chapList(ret.Count), Chapter).name
						End If
						
						ret.Add(retch)
					End If
					str = stm.readLine
				End While
			ElseIf str = "CHAPTER01=00:00:00.000" Then 
				While Not str Is Nothing
					If str.IndexOf("=") <> -1 Then
						str = str.Substring(str.IndexOf("=") + 1)
						retch = New Chapter
						retch.frameNo = parseFrameTime(str)
						str = stm.readLine
						' A following NAME= line supplies the name; otherwise that line is
						' consumed and the positional name is used. This matches what btnExport
						' writes when the first chapter is at zero.
						If Not str Is Nothing AndAlso str.IndexOf("NAME=") <> -1 Then
							retch.name = str.Substring(str.IndexOf("=") + 1)
						Else
							If ret.Count < chapList.Count Then
								retch.name = CType(chapList(ret.Count), Chapter).name
							End If
						End If
						ret.Add(retch)
					End If
					str = stm.readLine
				End While
			ElseIf str = "00:00:00;00" Then 
				While Not str Is Nothing
					If str <> "" Then
						retch = New Chapter
						' Drop-frame "h:m:s;f": frames 0 and 1 of each minute but every tenth are skipped.
						tc = str.Split(":"c, ";"c)
						m = CInt(tc(0)) * 60 + CInt(tc(1))
						' E.g. "00:10:00;00": m = 10, 600*30 = 18000, minus 2*(10-1) = 18, so
						' 17982 frames before rescaling.
						retch.frameNo = parseFrameNum((m * 60 + CInt(tc(2))) * 30 + CInt(tc(3)) - 2 * (m - m \ 10))
						If ret.Count < chapList.Count Then
							retch.name = CType(chapList(ret.Count), Chapter).name
						End If
						ret.Add(retch)
					End If
					str = stm.readLine
				End While
			End If
			stm.close()
			' The current list is replaced only if at least one chapter was read; any exception
			' keeps the old list.
			If ret.Count > 0 Then
				chapList = ret
				updateList()
			End If
		Catch ex As Exception
			If stm Is Nothing = False Then
				stm.close()
			End If
			MessageBox.Show("Error in reading the file")
		End Try
	End Sub
	
	''' <summary>
	''' Formats seconds as hh:mm:ss.fff; e.g. 3725.5 gives min 62, hour 1, sec 5.5, min 2, so
	''' "01:02:05.500".
	''' </summary>
	Private Function timeDisp(ByVal sec As Double) As String
		Dim min As Integer
		Dim hour As Integer
		min = CInt(Math.Floor(sec / 60))
		hour = min \ 60
		sec -= min * 60
		min -= hour * 60
		Return hour.ToString("00") & ":" & min.ToString("00") & ":" & sec.ToString("00.000")
	End Function
	
	Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
		Dim fd As New MyFileDialog(True, "dallalix", "AVIRead", "ExportChapter")
		Dim stm As System.IO.StreamWriter = Nothing
		Dim i As Integer
		Dim ch As Chapter
		fd.addFilter("Chapter File", "*.txt")
		fd.othName = fileName
		If fd.showDialog(Me) <> DialogResult.OK Then
			Exit Sub
		End If
		Try
			stm = New System.IO.StreamWriter(fd.FileName, False, System.Text.Encoding.Unicode)
			
			i = 0
			While i < chapList.Count
				ch = CType(chapList(i), Chapter)
                ' frameNo * dwScale / dwRate converts the frame number to seconds.
                stm.WriteLine("CHAPTER" & (i + 1).ToString("00") & "=" & timeDisp(CDbl(ch.frameNo) / CDbl(dwRate) * dwScale))
				stm.WriteLine("CHAPTER" & (i + 1).ToString("00") & "NAME=" & ch.name)
				i = i + 1
			End While
			
			stm.Close()
		Catch ex As Exception
			If stm Is Nothing = False Then
				stm.Close()
				stm = Nothing
			End If
			MessageBox.Show("Error in writing the file")
		End Try
	End Sub
	
	Private Sub btnAlign_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAlign.Click
		Dim i As Integer
		Dim startFrame As Integer
		Dim ch As Chapter
		i = chapList.Count
		If i = 0 Then
			Exit Sub
		End If
		startFrame = CType(chapList(0), Chapter).frameNo
		' Shifts every chapter so the first one lands on frame 0; nothing to do when it already
		' does.
		If startFrame = 0 Then
			Exit Sub
		End If
		
		' currCh is cleared before deselecting so the selection change commits nothing and redraws
		' nothing.
		currCh = Nothing
		currIndex = 0
		lbChapter.SelectedIndex = - 1
		        
		While i > 0
			i = i - 1
			ch = CType(chapList(i), Chapter)
			ch.frameNo = ch.frameNo - startFrame
			' Reassigning refreshes the displayed text after frameNo changed.
			lbChapter.Items(i) = chapList(i)
		End While
	End Sub
	
	
	Private Sub btnSaveName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveName.Click
		Dim i As Integer
		Dim n As Integer
		Dim reg As RegistryKey
		Dim sa As String()
		If updateData() Then
			MessageBox.Show("Error in saving the names")
			Exit Sub
		End If
		n = lbChapter.Items.Count
		' Stored as "count|name1|...|nameN", so sa has n+1 slots.
		ReDim sa(n)
		sa(0) = n.ToString
		i = n
		While i > 0
			i = i - 1
			sa(i + 1) = CType(chapList(i), Chapter).name
		End While

        reg = Registry.CurrentUser.CreateSubKey("Software\dallalix\AVIRead")
		
		reg.SetValue("SavedChapter", String.Join("|", sa))
		reg.Close()
	End Sub

    Private Sub btnLoadNames_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnLoadNames.Click
        Dim i As Integer
        Dim n As Integer
        Dim s As String
        Dim reg As RegistryKey
        Dim sa() As String
        reg = Registry.CurrentUser.CreateSubKey("Software\dallalix\AVIRead")

        ' A missing value yields an empty string, whose count fails CInt and ends the method.
        s = CStr(reg.GetValue("SavedChapter", ""))
        reg.Close()
        sa = s.Split("|"c)
        If sa.Length = 0 Then
            Exit Sub
        End If
        Try
            n = CInt(sa(0))
        Catch ex As Exception
            Exit Sub
        End Try
        ' Names are applied by position only when the saved count equals the current chapter
        ' count.
        If n <> chapList.Count Then
            Exit Sub
        End If
        currIndex = 0
        currCh = Nothing

        lbChapter.SelectedIndex = -1
        i = n
        While i > 0
            i = i - 1
            CType(chapList(i), Chapter).name = sa(i + 1)
            lbChapter.Items(i) = chapList(i)
        End While
    End Sub
End Class
