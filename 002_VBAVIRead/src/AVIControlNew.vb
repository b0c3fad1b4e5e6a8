''' <summary>
''' An MDI child form that opens one AVI file and shows its first video stream in one of two views:
''' a bar chart of per-frame data sizes, or decoded frames, picked by two radio-style menu items
''' whose choice is stored under the program's registry key. The constructor either loads the file
''' behind a cancellable progress viewer or adopts a given AVIFileNew object, then builds a
''' ColorSpace and a VFW decoder and finally sets init. After that, every resize, scroll or zoom
''' runs updScale, which sizes the scroll bar, before updimage, which redraws the picture box.
''' Editing menus change the file through AVIFileNew and then rerun that pair. Readers and child
''' windows taken from the audio dialog are kept in readerList and frmList so Closing and Closed can
''' shut them.
''' </summary>
Public Class AVIControlNew
    Dim fileSize As Integer
    Dim theFile As AVIFileNew
    ''' <summary>
    ''' BinaryReaders taken over from the audio stream dialog; the Closed handler closes and empties
    ''' them.
    ''' </summary>
    Dim readerList As ArrayList
    ''' <summary>
    ''' Width in pixels of one frame's bar in the Frame Sizes view, from 1 to 8 as set by the zoom
    ''' menus; it decides how many frames fit across the chart.
    ''' </summary>
    Dim barWidth As Integer
    ''' <summary>
    ''' Stays False until the constructor finishes, so resize events raised while the designer code
    ''' runs draw nothing.
    ''' </summary>
    Dim init As Boolean = False
    ''' <summary>
    ''' Left margin in pixels kept for the vertical scale labels; the first bar starts at x = 80.
    ''' </summary>
    Const scaleWidth As Integer = 80
    ''' <summary>
    ''' Height of the bottom strip that holds frame-number labels; the bar area is pbMain.Height -
    ''' 40 pixels tall.
    ''' </summary>
    Const fnScaleH As Integer = 40
    ''' <summary>
    ''' Minimum pixel gap between horizontal grid lines; it also serves as one of the fixed label
    ''' steps for the frame axis.
    ''' </summary>
    Const MIN_BAR_INTERVAL As Integer = 20
    Dim fileName As String
    ReadOnly bgColor As System.Drawing.Color = System.Drawing.Color.Black
    ReadOnly bBarColor As System.Drawing.Color = System.Drawing.Color.LightBlue
    ReadOnly kBarColor As System.Drawing.Color = System.Drawing.Color.LightYellow
    ReadOnly scaleColor As System.Drawing.Color = System.Drawing.Color.Red
    ReadOnly fontColor As System.Drawing.Color = System.Drawing.Color.White
    ReadOnly gridColor As System.Drawing.Color = System.Drawing.Color.FromArgb(48, 48, 48)
    ReadOnly scaleFont As New System.Drawing.Font("MS UI Gothic", 12)
    Private frameHandle As Integer
    Private frmList As ArrayList
    Private vDecoder As IVideoDecoder
    ''' <summary>
    ''' Raw frame buffer that the decoder fills and mypix2rgb reads, sized in the constructor from
    ''' the stream's bitmap header.
    ''' </summary>
    Private imgData() As Byte

    Friend Shared Function support(ByVal buffer() As Byte) As Boolean
        ' Checks the header bytes from offset 0 with AVIFile's own test.
        Return AVIFile.isThisSupported(buffer, 0)
    End Function

    Public Sub New(ByVal fname As String, ByVal fileObj As AVIFileNew)
        MyBase.New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Dim percent As IProgressionViewer

        ' InitializeComponent() 呼び出しの後で初期化処理を追加します。
        fileName = fname
        frameHandle = (Rnd() * System.Int32.MaxValue)
        ' Has to run before any early Return below, because Closing and Closed walk frmList and
        ' readerList even when the load failed.
        initialize()

        ' A Nothing fileObj means the file is read from disk here; otherwise the caller's
        ' already-parsed object is used as it is.
        If fileObj Is Nothing Then
            percent = AVIRead.percent
            percent.resetPercentage("Loading (Esc to cancel)... ", Color.Violet)
            ' The form and its menu stay off while loading, so no handler can reach a half-built
            ' theFile.
            toDisable()
            Try
                theFile = New AVIFileNew(fileName, percent)
                ' On cancel or error only toClose is set; Load and VisibleChanged do the actual
                ' closing once the form exists.
                If percent.isCancelled Then
                    toClose = True
                    percent.close()
                    Return
                Else
                    percent.close()
                End If
            Catch ex As Exception
                percent.close()
                MessageBox.Show(ex.Message)
                toClose = True
                Return
            End Try
            toEnable()

            cs = New ColorSpace
            ' The decoder always works on video stream 0 and writes pixels in the format that cs
            ' converts.
            vDecoder = New VFWDecompressor(theFile.getVideoStream(0), cs)

            ' Restores the last chosen view: 0 picks Frame Sizes and 1 picks Decode. A missing or
            ' other value leaves neither item checked, so AfterSizeChanged draws nothing. Because
            ' init is still False, these calls only set menus and scroll bar values.
            Dim ob As Object = MyRegistry.getProgramKey("AVIRead").GetValue("AVIViewType")
            If Not ob Is Nothing Then
                Select Case CInt(ob)
                    Case 0
                        mnuFrameSize_Click(mnuFrameSize, Nothing)
                    Case 1
                        mnuDecode_Click(mnuDecode, Nothing)
                End Select
            End If
        Else
            ' On this path the stored view type is not applied, so the window starts with no view
            ' until one is picked from the menu.
            theFile = fileObj
            cs = New ColorSpace
            vDecoder = New VFWDecompressor(theFile.getVideoStream(0), cs)
        End If

        Dim bmpinfo As BITMAPINFOHEADER = theFile.getVideoStream(0).bmpInfoHdr

        ' The size comes from the stream's header dimensions times 10; for a 320x240 stream that
        ' is 768000 bytes.
        ReDim imgData(bmpinfo.biWidth * bmpinfo.biHeight * 10 - 1)
        ' Set last, so drawing only starts once theFile, cs, vDecoder and imgData all exist.
        init = True
    End Sub

    ''' <summary>
    ''' Releases, in order, the file, any audio readers and the color space object.
    ''' </summary>
    Private Sub AVIControl_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        If Not theFile Is Nothing Then
            theFile.close()
            theFile.Dispose()
            theFile = Nothing
        End If

        ' Each pass removes the head, so the loop ends when every reader has been closed.
        Do Until readerList.Count = 0
            CType(readerList.Item(0), System.IO.BinaryReader).Close()
            readerList.RemoveAt(0)
        Loop

        If Not cs Is Nothing Then
            cs.close()
            cs = Nothing
        End If
    End Sub

    Private Sub toDisable()
        ' Setting Menu to Nothing hides the menu bar, which blocks menu commands while a long
        ' operation runs.
        Enabled = False
        Menu = Nothing
    End Sub

    Private Sub toEnable()
        Enabled = True
        ' Paired with toDisable after each long operation; the menu bar comes back.
        Menu = mnuMain
    End Sub

    Private Sub initialize()
        frmList = New ArrayList
        readerList = New ArrayList
        barWidth = 1
    End Sub

    Dim videoImg As System.Drawing.Bitmap
    Dim videoRect As System.Drawing.Rectangle
    Dim cs As ColorSpace
    Public toClose As Boolean = False

    ''' <summary>
    ''' On a failed or cancelled load, the form closes as soon as it is shown.
    ''' </summary>
    Private Sub AVIControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If toClose Then
            ' The failed load left the form disabled (toDisable), and a disabled form is not closed.
            Enabled = True
            Close()
        Else
            ' The title shows only the part after the last backslash, or the whole name when it
            ' has none.
            If fileName.IndexOf("\") = -1 Then
                Me.Text = "AVIControl - " & fileName
            Else
                Me.Text = "AVIControl - " & fileName.Substring(fileName.LastIndexOf("\") + 1)
            End If

            ' Forces the first layout and drawing now that init is True.
            AVIControl_SizeChanged(Me, Nothing)
        End If
    End Sub

    Private Sub AVIControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        AfterSizeChanged()
    End Sub

    ''' <summary>
    ''' Keeps the form at least MinimumSize, fits the picture box above the scroll bar, then redraws
    ''' the current view. Nothing happens while minimized or before the constructor has finished.
    ''' </summary>
    Private Sub AfterSizeChanged()
        If init And WindowState <> FormWindowState.Minimized Then
            If (Width < MinimumSize.Width) Then Width = MinimumSize.Width
            If (Height < MinimumSize.Height) Then Height = MinimumSize.Height

            pbMain.Height = hsbPosition.Top
            pbMain.Width = hsbPosition.Width

            ' Frame Sizes needs a new bitmap matching the picture box on every resize. updScale
            ' must run before updimage, because updimage reads LargeChange to know how many frames
            ' to draw.
            If mnuFrameSize.Checked Then
                pbMain.Image = New System.Drawing.Bitmap(pbMain.Width, pbMain.Height)
                updScale()
                updimage()
            ElseIf mnuDecode.Checked Then
                ' The Decode bitmap is created once at the stream's own size and filled with the
                ' decoder's next frame; later resizes only refresh the scale and the image.
                If videoImg Is Nothing Then
                    Dim bmpInfo As BITMAPINFOHEADER = theFile.getVideoStream(0).bmpInfoHdr

                    videoImg = New System.Drawing.Bitmap(bmpInfo.biWidth, bmpInfo.biHeight, Imaging.PixelFormat.Format32bppArgb)
                    videoRect.X = 0
                    videoRect.Y = 0
                    videoRect.Width = bmpInfo.biWidth
                    videoRect.Height = bmpInfo.biHeight
                    vDecoder.getNextFrame(imgData)
                    ' Locking in 32bpp ARGB lets mypix2rgb write straight to Scan0. UnlockBits
                    ' must come before the bitmap is given to the picture box.
                    Dim bmpData As System.Drawing.Imaging.BitmapData = videoImg.LockBits(videoRect, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
                    cs.mypix2rgb(imgData, bmpData.Scan0, bmpInfo.biWidth, bmpInfo.biHeight)

                    videoImg.UnlockBits(bmpData)

                    pbMain.Image = videoImg
                End If
                updScale()
                updimage()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Redraws the active view. Frame Sizes draws axes, grid, labels and one bar per frame starting
    ''' at hsbPosition.Value. Decode seeks the decoder to that frame and copies it into videoImg.
    ''' </summary>
    Private Sub updimage()
        If init Then
            If mnuFrameSize.Checked Then
                Dim adjustedPos As Integer = hsbPosition.Value
                ' count starts at LargeChange and counts down once per frame measured; what
                ' remains becomes the starting bar column in the drawing loop below.
                Dim count As Integer = hsbPosition.LargeChange, maxSize As Long = 0

                Dim g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(pbMain.Image)
                Dim frames As ArrayList = theFile.getVideoStream(0).VideoFrames, frame As AVIDCFrame

                'Calculate MAX size
                For i As Integer = 0 To frames.Count - 1
                    frame = frames.Item(i)
                    If adjustedPos = 0 Then
                        maxSize = Math.Max(frame.getFrameDataSize, maxSize)
                        count -= 1
                        If count = 0 Then Exit For
                    Else
                        adjustedPos -= 1
                    End If
                Next i
                ' Keeps the divisions below away from zero when every frame in view is empty.
                If (maxSize = 0) Then maxSize = 1

                Dim scalePen As New System.Drawing.Pen(scaleColor)
                Dim fontBrush As System.Drawing.Brush = New System.Drawing.SolidBrush(fontColor)
                Dim gridPen As New System.Drawing.Pen(gridColor)

                g.FillRectangle(New SolidBrush(bgColor), 0, 0, pbMain.Width, pbMain.Height)

                g.DrawLine(scalePen, scaleWidth - 1, 0, scaleWidth - 1, pbMain.Height - 1 - fnScaleH)
                g.DrawLine(scalePen, scaleWidth - 1, pbMain.Height - fnScaleH - 1, pbMain.Width - 1, pbMain.Height - fnScaleH - 1)

                'Vertical Seperator settings
                Dim vSeperator As Integer = Math.Pow(10, Math.Ceiling(Math.Log10(maxSize / (pbMain.Height - fnScaleH) * MIN_BAR_INTERVAL)))
                ' Uses the finer step if it still gives more than 20 pixels per line. Continuing
                ' the example, 2000 gives 16 px, so it is rejected; 5000 gives 40 px, so
                ' vSeperator becomes 5000. When maxSize is tiny, the power of ten is a fraction
                ' that converts to 0, and the last branch sets it to 1.
                If CInt(vSeperator / 5 / maxSize * (pbMain.Height - fnScaleH)) > MIN_BAR_INTERVAL Then
                    vSeperator /= 5
                ElseIf vSeperator / 2 / maxSize * (pbMain.Height - fnScaleH) > MIN_BAR_INTERVAL Then
                    vSeperator /= 2
                ElseIf vSeperator = 0 Then
                    vSeperator = 1
                End If

                'Draw vertical bar
                Dim btmPos As Integer = Math.Floor(maxSize / vSeperator) * vSeperator
                While btmPos > 0
                    Dim yPos As Integer = pbMain.Height - CInt(btmPos / maxSize * (pbMain.Height - fnScaleH)) - 1 - fnScaleH
                    g.DrawLine(scalePen, scaleWidth - 3, yPos, scaleWidth - 1, yPos)
                    g.DrawLine(gridPen, scaleWidth + 1, yPos, pbMain.Width - 1, yPos)

                    'Draw Vertical scale
                    g.DrawString(btmPos.ToString, Me.scaleFont, fontBrush, 0, yPos - 6)

                    btmPos -= vSeperator
                End While

                'Horizontal Seperator settings
                Dim maxXPos As Integer = hsbPosition.Value + hsbPosition.LargeChange
                ' Estimates 9 pixels per digit of the largest frame number, plus 9, then divides
                ' by barWidth to get the fewest frames between labels. The result snaps up to 5,
                ' 10, 20, 50, 100 or 200. For example, 4 digits give 45 px; at barWidth 1 that is
                ' 45 frames, so the step is 50; at barWidth 4 it is 12, so the step is 20.
                Dim hSeperator As Integer = Math.Ceiling((maxXPos.ToString.Length * 9 + 9) / barWidth)
                If hSeperator < 5 Then
                    hSeperator = 5
                ElseIf hSeperator < 10 Then
                    hSeperator = 10
                ElseIf hSeperator < MIN_BAR_INTERVAL Then
                    hSeperator = MIN_BAR_INTERVAL
                ElseIf hSeperator < 50 Then
                    hSeperator = 50
                ElseIf hSeperator < 100 Then
                    hSeperator = 100
                Else
                    hSeperator = 200
                End If

                'Draw Horizontal bar
                btmPos = hsbPosition.Value
                ' The first label is the current scroll value, centered on the left axis.
                Dim strPosition As String = btmPos.ToString
                g.DrawString(strPosition, Me.scaleFont, fontBrush, scaleWidth - CInt(strPosition.Length * 9 / 2), pbMain.Height - fnScaleH + 3)
                ' Rounds up to a multiple of the step. The loop adds a step before drawing, so
                ' with Value 123 and a step of 50 the first tick drawn is at 200.
                If btmPos Mod hSeperator <> 0 Then btmPos += (hSeperator - btmPos Mod hSeperator)
                Do While btmPos < hsbPosition.Value + hsbPosition.LargeChange
                    btmPos += hSeperator
                    strPosition = btmPos.ToString
                    g.DrawLine(scalePen, scaleWidth + (btmPos - hsbPosition.Value) * barWidth, pbMain.Height - fnScaleH, scaleWidth + (btmPos - hsbPosition.Value) * barWidth, pbMain.Height - fnScaleH + 3)
                    g.DrawString(strPosition, Me.scaleFont, fontBrush, scaleWidth + (btmPos - hsbPosition.Value) * barWidth - CInt(strPosition.Length * 9 / 2), pbMain.Height - fnScaleH + 3)
                Loop

                ' Key frames are drawn in the key-bar color and other frames in the normal-bar
                ' color.
                Dim normBrush As Brush = New System.Drawing.SolidBrush(bBarColor), keyBrush As Brush = New System.Drawing.SolidBrush(kBarColor)

                adjustedPos = hsbPosition.Value
                For i As Integer = 0 To frames.Count - 1
                    frame = frames.Item(i)
                    If adjustedPos = 0 Then
                        ' Scales the frame's size to the bar-area height, so the largest frame in
                        ' view fills it.
                        Dim barHeight As Integer = frame.getFrameDataSize / maxSize * (pbMain.Height - fnScaleH)
                        If frame.isKeyFrame() Then
                            g.FillRectangle(keyBrush, scaleWidth + count * barWidth, pbMain.Height - barHeight - 1 - fnScaleH, Me.barWidth, barHeight)
                        Else
                            g.FillRectangle(normBrush, scaleWidth + count * barWidth, pbMain.Height - barHeight - 1 - fnScaleH, Me.barWidth, barHeight)
                        End If
                        ' Drawing stops once count passes LargeChange. Refresh is called here
                        ' because this early exit skips the one at the end of the method.
                        If count > hsbPosition.LargeChange Then
                            Me.Refresh()
                            Exit Sub
                        Else
                            count += 1
                        End If
                    Else
                        adjustedPos -= 1
                    End If
                Next i
            ElseIf mnuDecode.Checked Then
                ' The image and the status line are updated only when seekToFrame returns False;
                ' otherwise the last picture stays shown.
                If Not vDecoder.seekToFrame(hsbPosition.Value, imgData) Then
                    Dim bmpData As System.Drawing.Imaging.BitmapData = videoImg.LockBits(videoRect, Imaging.ImageLockMode.ReadWrite, Imaging.PixelFormat.Format32bppArgb)
                    cs.mypix2rgb(imgData, bmpData.Scan0, videoImg.Width, videoImg.Height)

                    videoImg.UnlockBits(bmpData)
                    pbMain.Image = videoImg
                    lblStatus.Text = "Frame number: " & hsbPosition.Value.ToString & ",        " & theFile.getFrameInfo(hsbPosition.Value)
                End If
            End If
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Sets the scroll bar range for the Frame Sizes view only; the Decode view sets its own range
    ''' in mnuDecode_Click.
    ''' </summary>
    Private Sub updScale()
        If init Then
            If mnuFrameSize.Checked Then
                ' Number of bars that fit right of the scale. A 480-pixel box at barWidth 2 gives
                ' (480-80)/2 = 200.
                Dim maxXPos As Double = (pbMain.Width - scaleWidth) / CDbl(barWidth)
                hsbPosition.Minimum = 0
                hsbPosition.Maximum = theFile.getTotalVideoFrame - 1
                hsbPosition.SmallChange = 1
                If hsbPosition.Value < 0 Then hsbPosition.Value = 0
                ' When every frame fits, the window spans the whole range and scrolling is turned
                ' off.
                If maxXPos > hsbPosition.Maximum Then
                    hsbPosition.LargeChange = hsbPosition.Maximum
                    hsbPosition.Enabled = False
                Else
                    hsbPosition.LargeChange = Math.Floor(maxXPos)
                    hsbPosition.Enabled = True
                End If
                ' Keeps the visible window from running past the last frame. With 1000 frames
                ' (Maximum 999) and LargeChange 200, Value is capped at 799.
                If hsbPosition.Value > hsbPosition.Maximum - hsbPosition.LargeChange Then
                    hsbPosition.Value = hsbPosition.Maximum - hsbPosition.LargeChange
                End If
            End If
        End If
    End Sub

    Private Sub hsbPosition_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbPosition.Scroll
        ' Redraws at the new scroll position.
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub

    Private Sub mnuZoom_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom.Popup
        ' Checks the zoom item that matches the current barWidth.
        mnuZoom1.Checked = (barWidth = 1)
        mnuZoom2.Checked = (barWidth = 2)
        mnuZoom3.Checked = (barWidth = 3)
        mnuZoom4.Checked = (barWidth = 4)
        mnuZoom5.Checked = (barWidth = 5)
        mnuZoom6.Checked = (barWidth = 6)
        mnuZoom7.Checked = (barWidth = 7)
        mnuZoom8.Checked = (barWidth = 8)
    End Sub

    Private Sub mnuZoom1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom1.Click
        barWidth = 1
        ' updScale must come before updimage here, because the number of frames that fit depends
        ' on barWidth.
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom2.Click
        barWidth = 2
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom3.Click
        barWidth = 3
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom4.Click
        barWidth = 4
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom5.Click
        barWidth = 5
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom6.Click
        barWidth = 6
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom7.Click
        barWidth = 7
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    Private Sub mnuZoom8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuZoom8.Click
        barWidth = 8
        updScale()
        updimage()
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Saves the whole file under a name chosen by the user. The current file name is the default,
    ''' and overwriting asks first.
    ''' </summary>
    Private Sub mnuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        Dim dlg As MyFileDialog
        dlg = New MyFileDialog(True)
        dlg.addFilter("Movie File", "*.AVI")
        dlg.CheckPathExists = True
        dlg.OverwritePrompt = True
        dlg.FileName = Me.fileName

        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim percent As IProgressionViewer = AVIRead.percent
            ' Menus stay off while saving; an error is shown and the form is turned back on either
            ' way.
            toDisable()

            percent.resetPercentage("Saving...", System.Drawing.Color.Khaki)
            Try
                theFile.saveAs(percent, dlg.FileName)
                percent.close()
            Catch ex As Exception
                percent.close()
                MessageBox.Show(ex.Message)
            End Try

            toEnable()
            Focus()
        End If
    End Sub

    Private Sub mnuInsDropCR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsDropCR.Click
        Dim frm As New frmInsDropCR
        ' Only an OK with a positive count from the dialog starts the insert. Both sides of the
        ' plain And are evaluated.
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK And frm.output > 0 Then
            Dim percent As IProgressionViewer = AVIRead.percent
            percent.resetPercentage("Adding", Color.Blue)
            toDisable()

            ' Applies the insertion over the full range, from frame 0 to the total frame count.
            theFile.insertDrop(percent, 0, theFile.getTotalVideoFrame, frm.output)

            percent.close()
            toEnable()
            Me.Focus()
            ' The frame count may have changed, so the scroll range is rebuilt before redrawing.
            updScale()
            updimage()
        End If
    End Sub

    ''' <summary>
    ''' Compares the string's bytes with the start of buffer over the shorter of the two lengths
    ''' only. A buffer starting with "RIFF" matches "RIFF", and an empty side always gives True.
    ''' </summary>
    Private Function byteEquals(ByVal buffer() As Byte, ByVal str As String) As Boolean
        Dim str_array(str.Length - 1) As Byte
        DataConverter.string2Byte(str, str_array, 0)

        Dim result As Boolean = True
        For i As Integer = 0 To Math.Min(buffer.Length, str_array.Length) - 1
            result = result And (buffer(i) = str_array(i))
        Next i

        Return result
    End Function

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim about As New AboutForm
        about.ShowDialog()
    End Sub

    Private Sub mnuChgFrameRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuChgFrameRate.Click
        ' Offers the stream header's rate and scale as the starting numerator and denominator.
        Dim sh As RIFFstrh = theFile.getVideoStream(0).stmHeader
        If sh Is Nothing Then
            MessageBox.Show("Error occurred: strh not found")
        Else
            Dim frmChgRate As New frmChgFrameRate(sh.dwRate, sh.dwScale)
            If frmChgRate.ShowDialog = Windows.Forms.DialogResult.OK Then
                ' The dialog's text boxes go through CInt before being passed as the new rate and
                ' scale.
                theFile.changeVideoFrameRate(CInt(frmChgRate.txtNumerator.Text), CInt(frmChgRate.txtDenominator.Text))
            End If
        End If
    End Sub

    Private Sub mnuRemoveDrop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveDrop.Click
        ' The dialog is bounded by the total frame count; the chosen start and end positions set
        ' the range to clean.
        Dim frm As New frmRemoveDrop(theFile.getTotalVideoFrame)
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim percent As IProgressionViewer = AVIRead.percent
            percent.resetPercentage("Removing Drop Frames...", Color.Thistle)
            toDisable()

            theFile.removeDrop(percent, frm.startPos, frm.endPos)

            percent.close()
            toEnable()
            Me.Focus()
            updScale()
            updimage()
        End If
    End Sub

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

    Private Sub mnuMainZoom_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuMainZoom.Popup
        mnuMMZoom1x.Checked = (barWidth = 1)
        mnuMMZoom2x.Checked = (barWidth = 2)
        mnuMMZoom3x.Checked = (barWidth = 3)
        mnuMMZoom4x.Checked = (barWidth = 4)
        mnuMMZoom5x.Checked = (barWidth = 5)
        mnuMMZoom6x.Checked = (barWidth = 6)
        mnuMMZoom7x.Checked = (barWidth = 7)
        mnuMMZoom8x.Checked = (barWidth = 8)
    End Sub

    ''' <summary>
    ''' Parses a tab-separated script into AVIScript entries. Blank lines and lines starting with an
    ''' apostrophe are skipped. Any malformed line returns Nothing for the whole file, and so does
    ''' an I/O error.
    ''' </summary>
    Private Function readScriptFile(ByVal fileName As String) As ArrayList
        Dim tmpList As New ArrayList, str As String
        Dim ret As AVIScript

        Try
            Dim fp As New System.IO.StreamReader(fileName)

            Do While fp.Peek <> -1
                str = fp.ReadLine()
                'Ignore blank lines and comments
                If Not str.Equals("") And Not str.StartsWith("'") Then
                    Try
                        ret = New AVIScript
                        Dim tmpStr As String = str.Substring(0, str.IndexOf(ControlChars.Tab))
                        ' The first field is a number followed by one character, which is always
                        ' cut off. A trailing "b" maps frame n to 2n+1 and anything else to 2n, so
                        ' "12a" gives 24 and "12b" gives 25.
                        If tmpStr.EndsWith("b") Then
                            ret.sourceFrame = CInt(tmpStr.Substring(0, tmpStr.Length - 1)) * 2 + 1
                        Else
                            ret.sourceFrame = CInt(tmpStr.Substring(0, tmpStr.Length - 1)) * 2
                        End If
                        str = str.Substring(str.IndexOf(ControlChars.Tab) + 1)
                        ret.sequence = str.Substring(0, str.IndexOf(ControlChars.Tab))
                        str = str.Substring(str.IndexOf(ControlChars.Tab) + 1)
                        ' The third field ends at the next tab if there is one, otherwise at the
                        ' end of the line.
                        If str.IndexOf(ControlChars.Tab) <> -1 Then
                            ret.outputFrame = CInt(str.Substring(0, str.IndexOf(ControlChars.Tab)))
                        Else
                            ret.outputFrame = CInt(str)
                        End If

                        ' Adds the position of the first "1" in the sequence, minus one when a
                        ' space comes before it. For "0 1" the space is at 1 and the "1" at 2, so
                        ' 24 becomes 25.
                        If ret.sequence.IndexOf(" ") = -1 Then
                            ret.sourceFrame += ret.sequence.IndexOf("1")
                        ElseIf ret.sequence.IndexOf(" ") > ret.sequence.IndexOf("1") Then
                            ret.sourceFrame += ret.sequence.IndexOf("1")
                        Else
                            ret.sourceFrame += ret.sequence.IndexOf("1") - 1
                        End If

                        tmpList.Add(ret)
                    Catch ex As Exception
                        MessageBox.Show("Error in script file format")
                        fp.Close()
                        Return Nothing
                    End Try
                End If
            Loop

            fp.Close()
        Catch ioex As System.IO.IOException
            MessageBox.Show("Error in reading script file")
            Return Nothing
        End Try

        Return tmpList
    End Function

    ''' <summary>
    ''' Reads the user's timing file, trying the ASC format first and the TPR format second, and
    ''' inserts drop frames with insertDrop120 at the delay chosen in the dialog.
    ''' </summary>
    Private Sub mnuDropScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDropScript.Click
        Dim frm As New frmInsDropSc
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim percent As IProgressionViewer = AVIRead.percent
            percent.resetPercentage("Inserting drop frame ", Color.Gold)
            toDisable()
            Try
                theFile.insertDrop120(percent, frm.cboDelay.SelectedIndex, New ASCFile(frm.txtFN.Text))
            Catch ex1 As Exception
                ' Only when both formats fail is an error shown, and it is the ASC parser's
                ' message.
                Try
                    theFile.insertDrop120(percent, frm.cboDelay.SelectedIndex, New TPRFile(frm.txtFN.Text))
                Catch ex2 As Exception
                    MessageBox.Show(ex1.Message)
                End Try
            End Try
            toEnable()
            percent.close()
            Me.Focus()
            updScale()
            updimage()
        End If
    End Sub

    ''' <summary>
    ''' Same flow as the script command above, but calls insertDrop60.
    ''' </summary>
    Private Sub mnuDropScript60_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDropScript60.Click
        Dim frm As New frmInsDropSc
        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim percent As IProgressionViewer = AVIRead.percent
            percent.resetPercentage("Inserting drop frame ", Color.Gold)
            toDisable()
            Try
                theFile.insertDrop60(percent, frm.cboDelay.SelectedIndex, New ASCFile(frm.txtFN.Text))
            Catch ex1 As Exception
                Try
                    theFile.insertDrop60(percent, frm.cboDelay.SelectedIndex, New TPRFile(frm.txtFN.Text))
                Catch ex2 As Exception
                    MessageBox.Show(ex1.Message)
                End Try
            End Try
            toEnable()
            percent.close()
            Me.Focus()
            updScale()
            updimage()
        End If
    End Sub

    Private Sub mnuInfoChunk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInfoChunk.Click
        Dim frm As New frmInfoChunk(theFile.getInfoChunk)

        If frm.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The edited info list is written back only when the dialog returns OK.
            theFile.changeInfoChunk(frm.infoList)
        End If
    End Sub

    Private Sub mnuHelpContent_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        frmHelp.start()
    End Sub

    ''' <summary>
    ''' Lets the user pick audio streams and then rebuilds the file as video stream 0 plus those
    ''' streams, keeping the current A/V delay and info chunk.
    ''' </summary>
    Private Sub mnuAudio_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAudio.Click
        Dim audFrm As New frmAudioStreams
        For i As Integer = 0 To theFile.getAudioStreamCount - 1
            audFrm.addStream(theFile.getAudioStream(i))
        Next i
        ' The MDI parent stays off while the modal dialog is open.
        ParentForm.Enabled = False

        If (audFrm.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
            Dim i As Integer = 0
            ' Readers opened by the dialog now belong to this form, so Closed closes them with the
            ' file.
            For i = 0 To audFrm.readerList.Count - 1
                readerList.Add(audFrm.readerList(i))
            Next i

            Dim audStrms(audFrm.streamList.Count - 1) As AudioStream
            For i = 0 To audFrm.streamList.Count - 1
                audStrms(i) = audFrm.streamList(i)
            Next i
            Dim infoChunk As RIFFLIST = theFile.getInfoChunk
            toDisable()
            ' The new file replaces theFile only if the progress viewer was not cancelled; the old
            ' info chunk is copied onto it.
            Dim tmpOutputFile As AVIFileNew = New AVIFileNew(AVIRead.percent, theFile.getVideoStream(0), audStrms, theFile.getAVDelay)
            If Not AVIRead.percent.isCancelled Then
                theFile = tmpOutputFile
                theFile.changeInfoChunk(infoChunk)
            End If
            AVIRead.percent.close()
            toEnable()
        End If
        ParentForm.Enabled = True

        ' Windows opened from the dialog join the same MDI parent and are tracked in frmList
        ' whether or not the dialog returned OK.
        For i As Integer = 0 To audFrm.frmList.Count - 1
            frmList.Add(audFrm.frmList(i))
            CType(audFrm.frmList(i), Form).MdiParent = Me.MdiParent
        Next i

    End Sub

    Private Sub AVIControl_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        Dim i As Integer
        e.Cancel = False

        ' Drops entries for windows no longer visible. The i -= 1 keeps the index on the element
        ' that slid into the removed slot.
        i = 0
        Do While i < frmList.Count
            If Not CType(frmList(i), Form).Visible Then
                frmList.RemoveAt(i)
                i -= 1
            End If
            i += 1
        Loop

        If frmList.Count > 0 Then
            ' The default button is No. Yes closes each tracked window in turn; if one stays
            ' visible, closing this form is cancelled.
            If MessageBox.Show("Some windows based on this window are not closed. Do you want to force them to close now?", "Question", MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = Windows.Forms.DialogResult.Yes Then
                Do While frmList.Count > 0
                    CType(frmList(0), Form).Close()
                    If CType(frmList(0), Form).Visible Then
                        MessageBox.Show("Some windows cannot be closed now.")
                        e.Cancel = True
                        Exit Do
                    Else
                        frmList.RemoveAt(0)
                    End If
                Loop
            Else
                e.Cancel = True
            End If
        End If
        ' The decoder is closed only when the close actually goes ahead.
        If Not e.Cancel And vDecoder IsNot Nothing Then
            vDecoder.close()
        End If
    End Sub

    Private Sub AVIControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        ' Covers a failed load where the form becomes visible before Load's own close.
        If toClose Then Close()
    End Sub

    Private Sub AVIControl_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged

    End Sub

    Private Sub AVIControl_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Keys are forwarded to the MDI parent's handler, with MdiParent cast to BaseForm.
        CType(MdiParent, BaseForm).BaseForm_KeyDown(sender, e)
    End Sub

    Private Sub AVIControl_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' The menu bar stays hidden while the shared progress viewer is showing, so commands can't
        ' start during a long operation.
        If AVIRead.percent.isShowing Then
            Menu = Nothing
        Else
            Menu = mnuMain
        End If
    End Sub

    ''' <summary>
    ''' Writes video stream 0's script through exportScriptFile120 to a file in the source file's
    ''' folder.
    ''' </summary>
    Private Sub mnuSaveScript120_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveScript120.Click
        Dim dlg As New MyFileDialog(True)
        dlg.InitialDirectory = System.IO.Path.GetDirectoryName(fileName)
        dlg.CheckPathExists = True
        dlg.CheckFileExists = False
        dlg.OverwritePrompt = True
        dlg.CreatePrompt = False

        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim SW As New System.IO.StreamWriter(dlg.FileName)

            theFile.getVideoStream(0).exportScriptFile120(SW)

            SW.Close()
        End If
    End Sub

    ''' <summary>
    ''' Writes the raw data of every video frame, in order, into one output file.
    ''' </summary>
    Private Sub mnuExportVideo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportVideo.Click
        Dim dlg As New MyFileDialog(True)
        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim i As Integer
            Dim output As New System.IO.BinaryWriter(New System.IO.StreamWriter(dlg.FileName).BaseStream)
            Dim vdstrm As VideoStream = theFile.getVideoStream(0)

            For i = 0 To vdstrm.VideoFrames.Count - 1
                CType(vdstrm.VideoFrames.Item(i), IVideoFrame).getFrameData.saveToFile(output)
            Next

            output.Close()
        End If
    End Sub

    Private Sub mnuAudDelay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAudDelay.Click
        Dim dlg As New frmAVDelay(theFile.getAVDelay)
        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            theFile.setAVDelay(dlg.getDelay)
        End If
    End Sub

    Private Sub mnuICInfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuICInfo.Click
        Dim vdstrm As VideoStream = theFile.getVideoStream(0)
        Dim ici As New ICINFO
        ' Asks Video for Windows about a video codec, using the stream header's fccType read as a
        ' 32-bit integer. The fields are shown only when the call returns True.
        If VFW32.ICInfo(VFW32.ICTYPE_VIDEO, DataConverter.readInt32(vdstrm.stmHeader.fccType, 0), ici.getStructure) Then
            Dim str As String = "fccType = " & ici.fccType & vbCrLf
            str &= "fccHandler = " & ici.fccHandler & vbCrLf
            str &= "dwFlags = " & DataConverter.hexOut(ici.dwFlag) & vbCrLf
            str &= "dwVersion = " & DataConverter.hexOut(ici.dwVersion) & vbCrLf
            str &= "dwVersionICM = " & DataConverter.hexOut(ici.dwVersionICM) & vbCrLf
            str &= "szName = " & ici.szName & vbCrLf
            str &= "szDescription = " & ici.szDescription & vbCrLf
            str &= "szDriver = " & ici.szDriver & vbCrLf

            MessageBox.Show(str, "ICInfo")
        End If
    End Sub

    Private Sub mnuViewImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuViewImage.Click
        ' A clone is handed over, so later decoding into videoImg does not change the shown copy.
        If Not videoImg Is Nothing Then CType(ParentForm, BaseForm).showImage(CType(videoImg.Clone(), Drawing.Image))
    End Sub

    ''' <summary>
    ''' Clears both view items so exactly one is checked after either click handler.
    ''' </summary>
    Private Sub clearMNURadio()
        mnuFrameSize.Checked = False
        mnuDecode.Checked = False
    End Sub

    Private Sub mnuFrameSize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFrameSize.Click
        clearMNURadio()
        ' Stores 0 so the next window opened from disk starts in this view.
        MyRegistry.getProgramKey("AVIRead").SetValue("AVIViewType", 0)
        mnuFrameSize.Checked = True
        pbMain.ContextMenu = mnuPicRight
        lblStatus.Visible = False
        AfterSizeChanged()
    End Sub

    Private Sub mnuDecode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDecode.Click
        clearMNURadio()
        MyRegistry.getProgramKey("AVIRead").SetValue("AVIViewType", 1)
        mnuDecode.Checked = True
        pbMain.ContextMenu = mnuDecoded
        lblStatus.Visible = True

        hsbPosition.Minimum = 0
        ' Maximum is the frame count + 98 with LargeChange 100, so the highest value the user can
        ' scroll to (Maximum - LargeChange + 1) is the last frame. With 500 frames, Maximum is 598
        ' and the reachable top is 499.
        hsbPosition.Maximum = theFile.getTotalVideoFrame + 100 - 2
        hsbPosition.SmallChange = 1
        hsbPosition.LargeChange = 100
        ' The Frame Sizes view disables the bar when every frame fits; every frame can be decoded.
        hsbPosition.Enabled = True
        ' Starts the scroll bar at the frame the decoder is currently on.
        hsbPosition.Value = vDecoder.getCurrentFrameNumber

        AfterSizeChanged()
    End Sub

    Private Sub mnuRemoveNVOP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRemoveNVOP.Click
        ' The message is shown when removeNVOP returns True.
        If theFile.removeNVOP() Then MessageBox.Show("No N-VOP found", "Error", MessageBoxButtons.OK)
    End Sub

    Private Sub mnuInsSingleDrop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInsSingleDrop.Click
        ' Inserts at the decoder's current frame. Only the scroll range is refreshed; the picture
        ' is not redrawn here.
        theFile.insertDrop(vDecoder.getCurrentFrameNumber)
        updScale()
    End Sub

    Private Sub mnuExportFL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExportFL.Click
        Dim dlg As New MyFileDialog(True)
        dlg.addFilter("Text File", "*.txt")
        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Dim outputList As ArrayList = theFile.getVideoStream(0).VideoFrames, frame As IVideoFrame
            Dim i As Integer
            ' One marker byte per frame: one value for frames with no data, one for key frames and
            ' one for the rest. They are filled from the last frame back to the first.
            Dim buffer(outputList.Count - 1) As Byte

            i = outputList.Count
            Do While i > 0
                i -= 1
                frame = CType(outputList(i), IVideoFrame)
                If frame.getFrameDataSize = 0 Then
                    buffer(i) = &H44
                ElseIf frame.isKeyFrame Then
                    buffer(i) = &H49
                Else
                    buffer(i) = &H50
                End If
            Loop

            Try
                ' Only the writing is inside the Try; the marker bytes are written raw, with no
                ' separators.
                Dim fp As New System.IO.BinaryWriter(New System.IO.StreamWriter(dlg.FileName).BaseStream)

                fp.Write(buffer, 0, buffer.Length)

                fp.Close()
            Catch ex As Exception
                MessageBox.Show("Error in writing the file")
            End Try
        End If
    End Sub

    Private Sub mnuForceKey_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuForceKey.Click
        Dim dlg As New MyFileDialog(False)
        dlg.addFilter("Text File", "*.txt")
        If dlg.showDialog(Me) = Windows.Forms.DialogResult.OK Then
            Try
#Disable Warning BC42016 ' 暗黙的な変換 'Long' から'Integer' 。
                ' Reads the whole chosen file into a buffer, with the length converted from Long
                ' to Integer.
                Dim fp As New System.IO.BinaryReader(New System.IO.StreamReader(dlg.FileName).BaseStream)
                Dim buffer(fp.BaseStream.Length - 1) As Byte
#Enable Warning BC42016 ' 暗黙的な変換 'Long' から'Integer' 。

                fp.Read(buffer, 0, buffer.Length)

                fp.Close()

                ' A nonzero result from forceKey counts as an error; otherwise the chart is
                ' redrawn to show the changed key frames.
                If theFile.forceKey(buffer) <> 0 Then
                    MessageBox.Show("Error in file content")
                Else
                    updimage()
                End If
            Catch ex As Exception
                MessageBox.Show("Exception occurs while reading the file")
            End Try
        End If
    End Sub

End Class
