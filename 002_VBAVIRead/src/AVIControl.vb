' Loads an AVI file, or takes one already loaded, and draws a chart of per-frame video chunk sizes
' in pbMain. The chart has a size scale on the left, a frame-number scale along the bottom, and
' keyframe bars in their own colour. The scroll bar's Value picks the first frame drawn and
' barWidth sets the zoom. updScale derives the scroll range and page size from the picture width,
' then updimage redraws from those values, so the two are always called in that order. Edit
' commands run AVIFile operations with the progress viewer while the form is disabled, then
' rescale and redraw. The init flag keeps drawing off until theFile exists; toClose marks a failed
' or cancelled load so the form closes itself.
Imports System.IO
Public Class AVIControl

    ''' <summary>
    ''' Pixel width of the left margin that holds the size labels; bars and frame labels start at
    ''' this x.
    ''' </summary>
    Private Const scaleWidth As Integer = 80
    ''' <summary>
    ''' Height of the bottom band for frame-number labels; the bar area is pbMain.Height minus this.
    ''' </summary>
    Private Const fnScaleH As Integer = 40
    ''' <summary>
    ''' Minimum pixel gap between horizontal grid lines; used when choosing the size step.
    ''' </summary>
    Private Const MIN_BAR_INTERVAL As Integer = 20

    Private fileName As String

    Public Sub New(ByVal fname As String, ByVal fileObj As AVIFile)

        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        fileName = fname

        frameHandle = CInt(Rnd() * Integer.MaxValue)

        ' Must run before anything else touches frmList, readerList or barWidth: Closing, Closed,
        ' the audio dialog and updScale all use them.
        initialize()

        ' Without a supplied AVIFile, the file is parsed here under the progress viewer. On cancel
        ' or error, toClose is set and the sub exits before init becomes True, so no resize
        ' handler draws and Load closes the form.
        If fileObj Is Nothing Then
            Dim progressive As IProgressionViewer = percent
            progressive.resetPercentage("Loading (Esc to cancel)... ", Color.Violet)
            toDisable()
            Try
                theFile = New AVIFile(fileName, progressive)
                If progressive.isCancelled Then
                    toClose = True
                    progressive.close()
                    Exit Sub
                End If
                progressive.close()
            Catch theException As Exception
                progressive.close()
                MessageBox.Show(theException.Message)
                toClose = True
                Exit Sub
            End Try
            ' Re-enabling happens only on success; the failure paths leave the form disabled, and
            ' Load deals with that.
            toEnable()
        Else
            theFile = fileObj
        End If

        ' Set last so that resize events raised during construction do not reach updScale or
        ' updimage before theFile is assigned.
        init = True
    End Sub

    ''' <summary>
    ''' Checks a header buffer, starting at offset 0, by delegating to AVIFile.
    ''' </summary>
    Friend Shared Function support(ByVal buffer As Byte()) As Boolean
        Return AVIFile.isThisSupported(buffer, 0)
    End Function

    Private theFile As AVIFile

    ''' <summary>
    ''' Releases the file and then every BinaryReader adopted from the audio dialog, closing and
    ''' removing index 0 until the list is empty.
    ''' </summary>
    Private Sub AVIControl_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If theFile IsNot Nothing Then
            theFile.close()
        End If
        While readerList.Count <> 0
            CType(readerList(0), BinaryReader).Close()
            readerList.RemoveAt(0)
        End While
    End Sub

    ''' <summary>
    ''' Blocks input and removes the menu while a long operation runs with the progress viewer up;
    ''' toEnable restores both.
    ''' </summary>
    Private Sub toDisable()
        Enabled = False
        Menu = Nothing
    End Sub

    Private Sub toEnable()
        Enabled = True
        Menu = mnuMain
    End Sub

    Private Sub initialize()
        frmList = New ArrayList
        readerList = New ArrayList
        barWidth = 1
    End Sub

    Private fileSize As Integer
    Private readerList As ArrayList
    Private barWidth As Integer
    Private Sub AVIControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If toClose Then
            ' The failed load left the form disabled (toDisable), and a disabled form is not closed.
            Enabled = True
            Close()
            Exit Sub
        End If
        ' The title keeps only the text after the last backslash; for example, "D:\v\a.avi"
        ' becomes "AVIControl - a.avi".
        If fileName.IndexOf("\") = -1 Then
            Text = "AVIControl - " & fileName
        Else
            Text = "AVIControl - " & fileName.Substring(fileName.LastIndexOf("\") + 1)
        End If
        ' init is already True here, so this direct call performs the first layout, scroll setup
        ' and drawing.
        AVIControl_SizeChanged(Me, Nothing)
    End Sub

    Private init As Boolean = False

    Private ReadOnly bgColor As Color = Color.Black
    ''' <summary>
    ''' Bar colour for non-key frames; kBarColor below is used for keyframes.
    ''' </summary>
    Private ReadOnly bBarColor As Color = Color.LightBlue
    Private ReadOnly kBarColor As Color = Color.LightYellow
    Private ReadOnly scaleColor As Color = Color.Red
    Private ReadOnly fontColor As Color = Color.White
    Private ReadOnly gridColor As Color = Color.FromArgb(48, 48, 48)
    Private ReadOnly scaleFont As New System.Drawing.Font("MS UI Gothic", 12)

    Private Sub AVIControl_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        ' Nothing is laid out or drawn while minimized or before construction has finished.
        If init And WindowState <> FormWindowState.Minimized Then

            If Width < MinimumSize.Width Then
                Width = MinimumSize.Width
            End If
            If Height < MinimumSize.Height Then
                Height = MinimumSize.Height
            End If

            ' The picture box fills the area above the scroll bar and matches its width; a fresh
            ' bitmap of that size replaces the old image on every resize.
            pbMain.Height = hsbPosition.Top
            pbMain.Width = hsbPosition.Width

            pbMain.Image = New Bitmap(pbMain.Width, pbMain.Height)

            ' updScale must run first because updimage reads the LargeChange and Value that it
            ' sets.
            updScale()
            updimage()
        End If

    End Sub

    ''' <summary>
    ''' Draws the whole chart into pbMain's bitmap in four steps: find the largest frame on the
    ''' page, draw the size scale, draw the frame-number scale, then draw the bars.
    ''' </summary>
    Private Sub updimage()
        If Not init Then Exit Sub
        Dim firstScaleV As Integer, i As Integer, scale As Integer
        Dim barHeight As Integer
        Dim frameSize As Integer
        Dim selected As Integer
        Dim onPaper As Integer
        Dim maxFrameSize As Long = 0

        Dim g As Graphics = Graphics.FromImage(pbMain.Image)

        Dim frmOnDisp As ArrayList = theFile.getVideoStream(0).VideoFrames
        Dim frmObj As IRIFFFormat
        Dim v00d As RIFF00dc

        i = hsbPosition.Value
        onPaper = hsbPosition.LargeChange

        ' First pass: skip Value video frames by counting i down, then take the largest getSize -
        ' 8 over the next LargeChange video frames. Entries that are not video frames are neither
        ' counted nor measured.
        For j As Integer = 0 To frmOnDisp.Count - 1

            frmObj = CType(frmOnDisp(j), IRIFFFormat)
            If frmObj.isVideoFrame Then
                v00d = CType(frmObj, RIFF00dc)
                If i = 0 Then
                    maxFrameSize = Math.Max(v00d.getSize - 8, maxFrameSize)
                    onPaper -= 1
                    If onPaper = 0 Then
                        Exit For
                    End If
                Else
                    i -= 1
                End If
            End If

        Next
        ' Avoids division by zero later when the page has no frames or only empty ones.
        If maxFrameSize = 0 Then
            maxFrameSize = 1
        End If

        Dim scalePen As New Pen(scaleColor)
        Dim fontBrush As New SolidBrush(fontColor)
        Dim gridPen As New Pen(gridColor)

        g.FillRectangle(New SolidBrush(bgColor), 0, 0, pbMain.Width, pbMain.Height)
        g.DrawLine(scalePen, scaleWidth - 1, 0, scaleWidth - 1, pbMain.Height - 1 - fnScaleH)
        g.DrawLine(scalePen, scaleWidth - 1, pbMain.Height - fnScaleH - 1, pbMain.Width - 1, pbMain.Height - fnScaleH - 1)

        ' Size step: a power of ten derived from the size per 20 pixels, then reduced to a fifth
        ' or a half if ticks stay more than MIN_BAR_INTERVAL apart. For example, with a 400-pixel
        ' chart and a maximum of 30000: 30000/400*20 = 1500, so the ceiling of the log is 4,
        ' giving 10000. A fifth of that spans 27 pixels, so the step becomes 2000.
        firstScaleV = CInt(10 ^ Math.Ceiling(Math.Log10(maxFrameSize / (pbMain.Height - fnScaleH) * 20)))
        If CInt(firstScaleV / 5 / maxFrameSize * (pbMain.Height - fnScaleH)) > MIN_BAR_INTERVAL Then
            firstScaleV = CInt(firstScaleV / 5)
        ElseIf firstScaleV / 2 / maxFrameSize * (pbMain.Height - fnScaleH) > MIN_BAR_INTERVAL Then
            firstScaleV = CInt(firstScaleV / 2)
        ElseIf firstScaleV = 0 Then
            firstScaleV = 1
        End If

        ' Start at the largest multiple of the step not above the maximum; in the example, 30000,
        ' then ticks at 28000 and so on down to 2000. Zero gets no tick.
        scale = CInt(Math.Floor(maxFrameSize / firstScaleV) * firstScaleV)

        While scale > 0
            ' The y coordinate counts up from the bottom of the bar area in proportion to
            ' scale/maxFrameSize. The label is drawn 6 pixels higher so the text sits roughly
            ' centred on the line.
            barHeight = pbMain.Height - CInt(scale / maxFrameSize * (pbMain.Height - fnScaleH)) - 1 - fnScaleH
            g.DrawLine(scalePen, scaleWidth - 3, barHeight, scaleWidth - 1, barHeight)

            g.DrawLine(gridPen, scaleWidth + 1, barHeight, pbMain.Width - 1, barHeight)

            g.DrawString(scale.ToString, scaleFont, fontBrush, 0, barHeight - 6)

            scale -= firstScaleV
        End While

        ' Frame-label step: the last frame number on the page is sized at 9 pixels per digit plus
        ' 9 pixels of padding, converted to frames with barWidth, then rounded up to
        ' 5/10/20/50/100/200. For example, Value 1000 and LargeChange 700 give "1700": (36+9)/1 =
        ' 45, so the step is 50. With barWidth 3 the result is 15, so the step is 20.
        selected = hsbPosition.Value + hsbPosition.LargeChange
        Dim scaleV As Integer = CInt(Math.Ceiling((selected.ToString.Length * 9 + 9) / barWidth))
        Dim firstScaleH As Integer
        If scaleV < 5 Then
            firstScaleH = 5
        ElseIf scaleV < 10 Then
            firstScaleH = 10
        ElseIf scaleV < 20 Then
            firstScaleH = 20
        ElseIf scaleV < 50 Then
            firstScaleH = 50
        ElseIf scaleV < 100 Then
            firstScaleH = 100
        Else
            firstScaleH = 200
        End If

        scale = hsbPosition.Value

        Dim strsc As String = scale.ToString
        ' The left edge is always labelled with Value itself, centred on x = scaleWidth using the
        ' same 9-pixels-per-character estimate.
        g.DrawString(strsc, scaleFont, fontBrush, scaleWidth - CInt(CDbl(strsc.Length) * 9 / 2), pbMain.Height - fnScaleH + 3)

        ' Round the first label position down to a multiple of the step, e.g. Value 123 with step
        ' 50 gives 100. The loop below adds a step before each tick it draws, so 150 comes first.
        If scale Mod firstScaleH <> 0 Then
            scale -= scale Mod firstScaleH
        End If

        ' Labels continue until they pass the last frame on the page, so the final label can fall
        ' up to one step beyond it. The x position is scaleWidth + (frame - Value) * barWidth,
        ' with a 3-pixel tick below the axis.
        While scale < hsbPosition.Value + hsbPosition.LargeChange
            scale += firstScaleH
            strsc = scale.ToString
            g.DrawLine(scalePen, scaleWidth + (scale - hsbPosition.Value) * barWidth, pbMain.Height - fnScaleH, scaleWidth + (scale - hsbPosition.Value) * barWidth, pbMain.Height - fnScaleH + 3)
            g.DrawString(strsc, scaleFont, fontBrush, scaleWidth + (scale - hsbPosition.Value) * barWidth - CInt(CDbl(strsc.Length) * 9 / 2), pbMain.Height - fnScaleH + 3)
        End While

        'bar描画
        Dim bBrush As New SolidBrush(bBarColor)
        Dim kBrush As New SolidBrush(kBarColor)

        ' Second pass: skip Value video frames again, then draw one bar per frame at column
        ' onPaper. onPaper continues from where the first pass left it, which is 0 when that pass
        ' filled a whole page.
        i = hsbPosition.Value
        For j As Integer = 0 To frmOnDisp.Count - 1

            frmObj = CType(frmOnDisp(j), IRIFFFormat)
            If frmObj.isVideoFrame Then
                v00d = CType(frmObj, RIFF00dc)
                If i = 0 Then
                    ' Bar height is the payload size as a share of maxFrameSize, scaled to the bar
                    ' area; the bar rests on the axis line.
                    frameSize = CInt((v00d.getSize - 8) / maxFrameSize * (pbMain.Height - fnScaleH))
                    If v00d.idxType = VFW32.AVIIF_KEYFRAME Then
                        g.FillRectangle(kBrush, scaleWidth + onPaper * barWidth, pbMain.Height - frameSize - 1 - fnScaleH, barWidth, frameSize)
                    Else
                        g.FillRectangle(bBrush, scaleWidth + onPaper * barWidth, pbMain.Height - frameSize - 1 - fnScaleH, barWidth, frameSize)
                    End If
                    ' Drawing stops once the column index passes LargeChange; either exit ends
                    ' with Refresh so the new bitmap is shown.
                    If onPaper > hsbPosition.LargeChange Then

                        Refresh()
                        Exit Sub
                    End If
                    onPaper += 1
                Else
                    i -= 1
                End If
            End If
        Next j
        Refresh()
    End Sub

    ''' <summary>
    ''' Sets the scroll bar from the chart width: one step per frame, and a page equal to the number
    ''' of bars that fit right of the scale margin.
    ''' </summary>
    Private Sub updScale()
        If Not init Then Exit Sub

        Dim maxFrm As Double

        ' For example, a 880-pixel picture with barWidth 2 holds (880 - 80) / 2 = 400 bars.
        maxFrm = (pbMain.Width - scaleWidth) / barWidth

        hsbPosition.Minimum = 0
        hsbPosition.Maximum = theFile.getTotalVideoFrame - 1
        hsbPosition.SmallChange = 1
        If hsbPosition.Value < 0 Then hsbPosition.Value = 0
        ' When every frame fits on one page, scrolling is switched off and the page covers the
        ' whole range.
        If maxFrm > hsbPosition.Maximum Then
            hsbPosition.LargeChange = hsbPosition.Maximum
            hsbPosition.Enabled = False
        Else
            hsbPosition.LargeChange = CInt(Math.Floor(maxFrm))
            hsbPosition.Enabled = True
        End If
        ' Keeps the page from running past the end. For example, with 1000 frames Maximum is 999;
        ' with a 400-frame page, Value is capped at 599.
        If hsbPosition.Value > hsbPosition.Maximum - hsbPosition.LargeChange Then
            hsbPosition.Value = hsbPosition.Maximum - hsbPosition.LargeChange
        End If
    End Sub
    ''' <summary>
    ''' Scrolling only changes Value, so a redraw is enough; the scale does not need recomputing.
    ''' </summary>
    Private Sub hsbPosition_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbPosition.Scroll

        updimage()
        Refresh()
    End Sub


    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Close()
    End Sub

    ''' <summary>
    ''' Ticks the single zoom item that matches the current bar width in pixels.
    ''' </summary>
    Private Sub mnuZoom_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuZoom.Popup
        mnuZoom1.Checked = barWidth = 1
        mnuZoom2.Checked = barWidth = 2
        mnuZoom3.Checked = barWidth = 3
        mnuZoom4.Checked = barWidth = 4
        mnuZoom5.Checked = barWidth = 5
        mnuZoom6.Checked = barWidth = 6
        mnuZoom7.Checked = barWidth = 7
        mnuZoom8.Checked = barWidth = 8
    End Sub

    ''' <summary>
    ''' Each zoom item sets the bar width in pixels. updScale must come before updimage because the
    ''' page size depends on the bar width.
    ''' </summary>
    Private Sub mnuZoom1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom1.Click
        barWidth = 1
        updScale()
        updimage()
        Refresh()
    End Sub

    Private Sub mnuZoom2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom2.Click
        barWidth = 2
        updScale()
        updimage()
        Refresh()
    End Sub
    Private Sub mnuZoom3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom3.Click
        barWidth = 3
        updScale()
        updimage()
        Refresh()
    End Sub
    Private Sub mnuZoom4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom4.Click
        barWidth = 4
        updScale()
        updimage()
        Refresh()
    End Sub
    Private Sub mnuZoom5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom5.Click
        barWidth = 5
        updScale()
        updimage()
        Refresh()
    End Sub
    Private Sub mnuZoom6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom6.Click
        barWidth = 6
        updScale()
        updimage()
        Refresh()
    End Sub
    Private Sub mnuZoom7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom7.Click
        barWidth = 7
        updScale()
        updimage()
        Refresh()
    End Sub

    Private Sub mnuZoom8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom8.Click
        barWidth = 8
        updScale()
        updimage()
        Refresh()
    End Sub


    Dim frameHandle As Integer
    ''' <summary>
    ''' Opens a viewer on the file's avih chunk as a sibling window under the same MDI parent.
    ''' </summary>
    Private Sub mnuAVIh_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAVIh.Click
        Dim avihView As New Viewavih(CType(theFile.findChunk("avih"), RIFFavih))

        avihView.MdiParent = MdiParent

        avihView.Show()

    End Sub

    Dim frmList As ArrayList

    ''' <summary>
    ''' Saving follows the shared pattern: reset the progress viewer, disable, run, close the
    ''' viewer, enable. Errors are only reported, and the form is re-enabled on both paths.
    ''' </summary>
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        Dim temp As New MyFileDialog(True)

        temp.addFilter("Movie File", "*.AVI")
        temp.CheckPathExists = True
        temp.OverwritePrompt = True
        temp.FileName = fileName
        If temp.showDialog(Me) = DialogResult.OK Then
            Dim progressive As IProgressionViewer = percent
            toDisable()
            progressive.resetPercentage("Saving...", Color.Khaki)
            Try
                theFile.saveAs(progressive, temp.FileName)
                progressive.close()
            Catch theException As Exception
                progressive.close()
                MessageBox.Show(theException.Message)
            End Try
            toEnable()
            Focus()
        End If
    End Sub

    Private Sub mnuInsDropCR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsDropCR.Click
        Dim dropF As New frmInsDropCR
        ' Runs only when the dialog is confirmed with a positive count. The range passed spans
        ' from frame 0 to the total frame count. The frame count changes, so the scale and the
        ' chart are rebuilt.
        If dropF.ShowDialog(Me) = DialogResult.OK And dropF.output > 0 Then
            Dim progressive As IProgressionViewer = percent
            progressive.resetPercentage("Adding", Color.Blue)
            toDisable()
            theFile.insertDrop(progressive, 0, theFile.getTotalVideoFrame(), dropF.output)
            progressive.close()
            toEnable()
            Focus()
            updScale()
            updimage()
        End If
    End Sub


    ''' <summary>
    ''' Converts str to bytes with DataConverter.string2Byte and compares only the overlapping
    ''' prefix. A buffer shorter than str that matches its start, including an empty buffer, counts
    ''' as equal.
    ''' </summary>
    Private Function byteEquals(ByVal buffer As Byte(), ByVal str As String) As Boolean
        Dim check As Byte() = New Byte(str.Length - 1) {}
        DataConverter.string2Byte(str, check, 0)
        byteEquals = True
        For i As Integer = 0 To Math.Min(buffer.Length, check.Length) - 1
            byteEquals = byteEquals And buffer(i) = check(i)
        Next
    End Function

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim aboutForm As New AboutForm()
        aboutForm.ShowDialog()
    End Sub

    Private Sub mnuChgFrameRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChgFrameRate.Click
        Dim strh As RIFFstrh = Nothing

        ' Searches the hdrl list's children for a LIST of subtype strl whose strh stream type is
        ' vids; the first match wins. Without one, an error message is shown and nothing changes.
        Dim hdrList As ArrayList = CType(theFile.findChunk("hdrl"), RIFFLIST).dataList, strl As RIFFLIST
        For i As Integer = 0 To hdrList.Count - 1
            If CType(hdrList(i), IRIFFFormat).getRIFFType = "LIST" Then
                strl = CType(hdrList(i), RIFFLIST)
                If byteEquals(strl.getSubType, "strl") Then
                    If byteEquals(CType(strl.findChunk("strh"), RIFFstrh).strType, "vids") Then
                        strh = CType(strl.findChunk("strh"), RIFFstrh)
                        Exit For
                    End If

                End If
            End If
        Next
        If strh Is Nothing Then
            MessageBox.Show("Error occurred: strh not found")
            Exit Sub
        End If
        ' The dialog starts from the stream's current rate and scale; on OK, its numerator and
        ' denominator text are converted with CInt and applied to the file.
        Dim tmp As New frmChgFrameRate(strh.dwRate, strh.dwScale)
        If tmp.ShowDialog = DialogResult.OK Then
            theFile.changeVideoFrameRate(CInt(tmp.txtNumerator.Text), CInt(tmp.txtDenominator.Text))
        End If
    End Sub


    Private Sub mnuRemoveDrop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveDrop.Click
        ' avih supplies the total frame count that frmRemoveDrop is given; drop frames are removed
        ' over the chosen start and end positions.
        Dim avihChunk As RIFFavih = CType(theFile.findChunk("avih"), RIFFavih)
        If avihChunk Is Nothing Then
            MessageBox.Show("Error occurred: avih not found")
            Exit Sub
        End If
        Dim dropFR As New frmRemoveDrop(avihChunk.dwTotalFrames)
        If dropFR.ShowDialog(Me) = DialogResult.OK Then
            Dim progressive As IProgressionViewer = percent
            progressive.resetPercentage("Removing Drop Frames...", Color.Thistle)
            toDisable()
            theFile.removeDrop(progressive, dropFR.startPos, dropFR.endPos)
            progressive.close()
            toEnable()
            Focus()
            updScale()
            updimage()
        End If
    End Sub

    ''' <summary>
    ''' The main-menu zoom items delegate to the context zoom handlers, so both menus share one code
    ''' path.
    ''' </summary>
    Private Sub mnuMMZoom1x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom1x.Click
        mnuZoom1_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom2x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom2x.Click
        mnuZoom2_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom3x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom3x.Click
        mnuZoom3_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom4x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom4x.Click
        mnuZoom4_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom5x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom5x.Click
        mnuZoom5_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom6x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom6x.Click
        mnuZoom6_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom7x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom7x.Click
        mnuZoom7_Click(sender, e)
    End Sub

    Private Sub mnuMMZoom8x_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMMZoom8x.Click
        mnuZoom8_Click(sender, e)
    End Sub

    Private Sub mnuMainZoom_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMainZoom.Popup
        mnuMMZoom1x.Checked = barWidth = 1
        mnuMMZoom2x.Checked = barWidth = 2
        mnuMMZoom3x.Checked = barWidth = 3
        mnuMMZoom4x.Checked = barWidth = 4
        mnuMMZoom5x.Checked = barWidth = 5
        mnuMMZoom6x.Checked = barWidth = 6
        mnuMMZoom7x.Checked = barWidth = 7
        mnuMMZoom8x.Checked = barWidth = 8
    End Sub

    ''' <summary>
    ''' Parses tab-separated script lines into AVIScript entries, skipping blank lines and lines
    ''' starting with "//". Any malformed line aborts the whole read with a message and returns
    ''' Nothing; an IOException does the same.
    ''' </summary>
    Private Function readScriptFile(ByVal fileName As String) As ArrayList
        Dim tmp As New ArrayList, tAVIdp As AVIScript

        Dim tstr As String, tstr2 As String

        Dim reader As StreamReader
        Try
            reader = New StreamReader(fileName)
            While reader.Peek <> -1
                tstr = reader.ReadLine

                If Not tstr.Equals("") And Not tstr.StartsWith("//") Then
                    Try
                        tAVIdp = New AVIScript
                        ' The first field is a frame number with a one-character suffix that is
                        ' always dropped. A "b" suffix selects the odd index (n*2+1); any other
                        ' suffix selects the even index (n*2).
                        tstr2 = tstr.Substring(0, tstr.IndexOf(ChrW(9)))
                        If tstr2.EndsWith("b") Then
                            tAVIdp.sourceFrame = CInt(tstr2.Substring(0, tstr2.Length - 1)) * 2 + 1
                        Else
                            tAVIdp.sourceFrame = CInt(tstr2.Substring(0, tstr2.Length - 1)) * 2
                        End If
                        tstr = tstr.Substring(tstr.IndexOf(ChrW(9)) + 1)

                        tAVIdp.sequence = tstr.Substring(0, tstr.IndexOf(ChrW(9)))
                        tstr = tstr.Substring(tstr.IndexOf(ChrW(9)) + 1)

                        ' The third field is the output frame, read up to a further tab if one
                        ' exists.
                        If tstr.IndexOf(ChrW(9)) <> -1 Then
                            tAVIdp.outputFrame = CInt(tstr.Substring(0, tstr.IndexOf(ChrW(9))))
                        Else
                            tAVIdp.outputFrame = CInt(tstr)
                        End If
                        ' The source index moves forward to the first "1" in the sequence, one
                        ' less when a space precedes that "1". For example, "10a<TAB>0011<TAB>25"
                        ' gives source 20+2 = 22 and output 25, while "10b<TAB> 1<TAB>5" gives
                        ' 21+1-1 = 21.
                        If tAVIdp.sequence.IndexOf(" ") = -1 Then
                            tAVIdp.sourceFrame += tAVIdp.sequence.IndexOf("1")
                        ElseIf tAVIdp.sequence.IndexOf(" ") > tAVIdp.sequence.IndexOf("1") Then
                            tAVIdp.sourceFrame += tAVIdp.sequence.IndexOf("1")
                        Else
                            tAVIdp.sourceFrame += tAVIdp.sequence.IndexOf("1") - 1
                        End If

                        tmp.Add(tAVIdp)
                    Catch theException As Exception
                        MessageBox.Show("Error in script file format")
                        reader.Close()
                        readScriptFile = Nothing
                        Exit Function
                    End Try
                End If
            End While
            reader.Close()
        Catch theException As IOException
            MessageBox.Show("Error in reading script file")
            readScriptFile = Nothing
            Exit Function
        End Try

        readScriptFile = tmp
    End Function

    Private Sub mnuDropScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDropScript.Click
        Dim dropFR As New frmInsDropSc
        If dropFR.ShowDialog(Me) = DialogResult.OK Then
            Dim progressive As IProgressionViewer = percent
            progressive.resetPercentage("Inserting drop frame ", Color.Gold)
            toDisable()
            ' The script file is tried as ASCFile first, then as TPRFile after any exception. If
            ' both fail, the first error's message is shown.
            Try
                theFile.insertDrop120(progressive, dropFR.cboDelay.SelectedIndex, New ASCFile(dropFR.txtFN.Text))
            Catch theException As Exception
                Try
                    theFile.insertDrop120(progressive, dropFR.cboDelay.SelectedIndex, New TPRFile(dropFR.txtFN.Text))

                Catch theException2 As Exception
                    MessageBox.Show(theException.Message)
                End Try
            End Try
            toEnable()
            progressive.close()
            Focus()
            updScale()
            updimage()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the handler above, but calls insertDrop60.
    ''' </summary>
    Private Sub mnuDropScript60_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDropScript60.Click
        Dim dropFR As New frmInsDropSc
        If dropFR.ShowDialog(Me) = DialogResult.OK Then
            Dim progressive As IProgressionViewer = percent
            progressive.resetPercentage("Inserting drop frame ", Color.Gold)
            toDisable()
            Try
                theFile.insertDrop60(progressive, dropFR.cboDelay.SelectedIndex, New ASCFile(dropFR.txtFN.Text))
            Catch theException As Exception
                Try
                    theFile.insertDrop60(progressive, dropFR.cboDelay.SelectedIndex, New TPRFile(dropFR.txtFN.Text))

                Catch theException2 As Exception
                    MessageBox.Show(theException.Message)
                End Try
            End Try
            toEnable()
            progressive.close()
            Focus()
            updScale()
            updimage()
        End If
    End Sub

    ''' <summary>
    ''' Shows the file's chunk tree as a modal dialog.
    ''' </summary>
    Private Sub mnuChunkTree_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChunkTree.Click
        Dim tmp As New frmChunkTree(theFile)
        tmp.ShowDialog()
    End Sub

    Private Sub mnuInfoChunk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInfoChunk.Click
        Dim tmp As New frmInfoChunk(theFile.getInfoChunk)
        ' The edited info list is written back only when the dialog is confirmed.
        If tmp.ShowDialog(Me) = DialogResult.OK Then
            theFile.changeInfoChunk(tmp.infoList)
        End If
    End Sub

    Private Sub mnuHelpContent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmHelp.start()
    End Sub


    Private Sub mnuAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAudio.Click
        Dim tmp As New frmAudioStreams
        For i As Integer = 0 To theFile.getAudioStreamCount - 1
            tmp.addStream(theFile.getAudioStream(i))
        Next
        ' The parent form stays disabled while the modal audio dialog is open, and it is
        ' re-enabled whether or not OK was chosen.
        Me.ParentForm.Enabled = False
        If tmp.ShowDialog(Me) = DialogResult.OK Then
            ' Readers opened by the dialog are adopted into readerList, so Closed closes them.
            For i As Integer = 0 To tmp.readerList.Count - 1
                readerList.Add(tmp.readerList(i))
            Next
            Dim newList(tmp.streamList.Count - 1) As AudioStream
            For i As Integer = 0 To tmp.streamList.Count - 1
                newList(i) = CType(tmp.streamList(i), AudioStream)
            Next
            ' The info chunk is captured before the rebuild and reapplied to the new file. theFile
            ' is replaced only if the progress viewer was not cancelled.
            Dim info As RIFFLIST = theFile.getInfoChunk
            toDisable()
            Dim newFile As New AVIFile(percent, theFile.getVideoStream(0), newList, 0)
            If Not percent.isCancelled Then
                theFile = newFile
                theFile.changeInfoChunk(info)
            End If
            percent.close()
            toEnable()
        End If
        Me.ParentForm.Enabled = True

        ' Windows opened from the dialog are adopted even on cancel: they are added to frmList and
        ' moved under this form's MDI parent.
        For i As Integer = 0 To tmp.frmList.Count - 1
            frmList.Add(tmp.frmList(i))
            CType(tmp.frmList(i), Form).MdiParent = MdiParent
        Next i


    End Sub

    Private Sub AVIControl_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Drops windows that are no longer visible. The decrement after RemoveAt cancels the
        ' increment, so the element shifted into slot i is checked next.
        Dim i As Integer = 0
        While i < frmList.Count
            If Not CType(frmList(i), Form).Visible Then
                frmList.RemoveAt(i)
                i -= 1
            End If
            i += 1
        End While
        If frmList.Count > 0 Then
            If MessageBox.Show("Some windows based on this window are not closed. Do you want to force them to close now?", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                ' Closes the adopted windows one by one. If a window is still visible after Close,
                ' closing this form is cancelled and the rest are left open.
                While frmList.Count > 0
                    CType(frmList(0), Form).Close()
                    If Not CType(frmList(0), Form).Visible Then
                        frmList.RemoveAt(0)
                    Else
                        MessageBox.Show("Some windows cannot be closed now.")
                        e.Cancel = True
                        Exit While
                    End If
                End While
            Else
                e.Cancel = True
            End If
        End If
    End Sub


    ''' <summary>
    ''' Set when the load fails or is cancelled; Load and VisibleChanged then close the form.
    ''' </summary>
    Public toClose As Boolean = False
    Private Sub AVIControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Covers a form that is shown even though its load was cancelled or failed.
        If toClose Then
            Close()
            Exit Sub
        End If
    End Sub

    Private Sub AVIControl_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged

    End Sub

    Private Sub AVIControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Forwards key presses to the MDI parent's handler; the parent must be a BaseForm for this
        ' cast to succeed.
        CType(MdiParent, BaseForm).BaseForm_KeyDown(sender, e)
    End Sub

    Private Sub AVIControl_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Keeps the menu hidden while the progress viewer is up, so no command can start during a
        ' running operation.
        If percent.isShowing Then
            Menu = Nothing
        Else
            Menu = mnuMain
        End If
    End Sub

    Private Sub mnuSaveScript120_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveScript120.Click
        Dim sfd As New MyFileDialog(True)
        ' The dialog opens in the AVI file's folder; video stream 0 writes its script through the
        ' StreamWriter.
        sfd.InitialDirectory = Path.GetDirectoryName(fileName)
        sfd.CheckPathExists = True
        sfd.CheckFileExists = False
        sfd.OverwritePrompt = True
        sfd.CreatePrompt = False
        If sfd.showDialog(Me) = DialogResult.OK Then
            Dim writer As New StreamWriter(sfd.FileName)
            theFile.getVideoStream(0).exportScriptFile120(writer)
            writer.Close()
        End If
    End Sub

    Private Sub mnuExportVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportVideo.Click
        Dim sfd As New MyFileDialog(True)
        If sfd.showDialog(Me) = DialogResult.OK Then
            ' Writes the data of every frame in video stream 0 back to back into one file, with no
            ' separators.
            Dim vWriter As New BinaryWriter((New StreamWriter(sfd.FileName)).BaseStream)
            Dim vStream As VideoStream = theFile.getVideoStream(0)
            For i As Integer = 0 To vStream.VideoFrames.Count - 1
                CType(vStream.VideoFrames(i), IVideoFrame).getFrameData.saveToFile(vWriter)
            Next
            vWriter.Close()
        End If
    End Sub

    Private Sub mnuExportFL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportFL.Click
        Dim sfd As New MyFileDialog(True)

        Dim tWriter As BinaryWriter
        Dim frameList As Byte()
        Dim i As Integer
        Dim vPacket As IVideoFrame
        Dim vStream As VideoStream = theFile.getVideoStream(0)

        ' One byte per video frame, written as text with no separators: "D" for zero-size frames,
        ' "I" for keyframes, "P" for the rest. The loop runs backwards, but indexing keeps the
        ' output in frame order.
        frameList = New Byte(vStream.VideoFrames.Count - 1) {}

        sfd.addFilter("Text File", "*.txt")
        If sfd.showDialog(Me) = DialogResult.OK Then

            i = vStream.VideoFrames.Count
            While i > 0
                i -= 1
                vPacket = CType(vStream.VideoFrames(i), IVideoFrame)
                If vPacket.getFrameDataSize = 0 Then
                    frameList(i) = AscW("D"c)
                ElseIf vPacket.isKeyFrame Then
                    frameList(i) = AscW("I"c)
                Else
                    frameList(i) = AscW("P"c)
                End If
            End While

            Try
                tWriter = New BinaryWriter((New StreamWriter(sfd.FileName)).BaseStream)
                tWriter.Write(frameList, 0, frameList.Length)
                tWriter.Close()
            Catch theException As Exception
                MessageBox.Show("Error in writing the file")
            End Try
        End If
    End Sub

    Private Sub mnuRecons_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRecons.Click
        ' Remuxes the file under the progress viewer, then closes the viewer; the chart is not
        ' redrawn.
        theFile.reMux(percent)
        percent.close()
    End Sub
End Class
