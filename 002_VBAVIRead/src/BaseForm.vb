' Main MDI window that opens media, audio and package files in child viewers and also serves as
' the progress display and cancel flag for long operations. A dialog pick or a drag ends in
' testFile, which wraps the file in a FileData and lets testStream choose a viewer from the first
' bytes. Parsers and viewers get this form as their IProgressionViewer. They call resetPercentage,
' then changePercentage, then close, and poll isCancelled. updImage paints the bar into
' pbPercent's bitmap. Escape, the Stop menu or closing the window set the cancel flag.
Option Explicit On 

Imports System.Drawing.Image
Imports System.Windows.Forms.MdiLayout
Imports System.IO
Imports System.Windows.Forms.DialogResult
Imports System.Drawing.Imaging
Imports System.ComponentModel

Public Class BaseForm
    Implements IProgressionViewer
    ''' <summary>
    ''' Set by DragEnter when the dragged data offers "FileName"; DragLeave acts on dropSource only
    ''' while this is True and then clears it.
    ''' </summary>
    Dim blnDragDrop As Boolean = False
    Dim dropSource As DragEventArgs
    ''' <summary>
    ''' Background of the progress bitmap, shared by every instance.
    ''' </summary>
    Private Shared ReadOnly bgColor As Color = Color.White
    Private Shared ReadOnly bgBrush As Brush = New SolidBrush(bgColor)
    Private cancelled As Boolean
    ''' <summary>
    ''' Form width when pbPercent's bitmap was last built; any other width makes updImage build a
    ''' new bitmap. Load sets it to 0, so the first updImage always creates one.
    ''' </summary>
    Dim lastWidth As Integer
    ''' <summary>
    ''' lastBase is the operation's total, with -1 (after resetPercentage) or 0 meaning the total is
    ''' not known yet; lastValue is the highest progress value accepted so far.
    ''' </summary>
    Private lastBase, lastValue As Long
    ''' <summary>
    ''' Total that the bitmap was last painted for, so an unknown-total bar is repainted only when
    ''' the total changes.
    ''' </summary>
    Private lastViewBase As Long
    ''' <summary>
    ''' Filled width in pixels at the last paint; resetPercentage sets -1 so the first known-total
    ''' paint, even at 0 pixels, passes the "length &gt; lastLength" test.
    ''' </summary>
    Private lastLength As Integer
    Private theBrush As Brush
    Private fontBrush As Brush = Brushes.Black
    Private theFont As Font = New Font(FontFamily.GenericMonospace, 12, FontStyle.Regular)
    Private percentText As String
    Private viewPercent As Boolean
    ''' <summary>
    ''' Whether the bar was showing at the last full repaint; lets updImage hide pbPercent once
    ''' after close.
    ''' </summary>
    Private lastViewState As Boolean
    ''' <summary>
    ''' Ticks of the last Application.DoEvents call in updImage, or of resetPercentage.
    ''' </summary>
    Private stTime As Long
    ''' <summary>
    ''' True only while mnuOpenOld_Click runs its dialog, making testStream open AVI files in
    ''' AVIControl instead of AVIControlNew.
    ''' </summary>
    Private oldType As Boolean
    ''' <summary>
    ''' Package and image handlers that testStream tries in this order, after the formats it checks
    ''' itself and before the last-resort SaisyuuPack; each also adds its filter to the Open dialog.
    ''' </summary>
    Private Shared ReadOnly handlers() As IFileHandler = {New MRGFile, New MBFile, New NSAFile, New Pack2File, New SKAFile, New PAC1File, New SM4LFile, New ARC2File, New BMPFile, New BNDFile, New FJSYSFile, New FPKFile, New GTBGPKFile, New KCAPFile, New LACFile, New _1AWFFile}

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    Private Sub BaseForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lastWidth = 0
        ' close() puts the form into its idle state: normal menu, hidden bar, cancel flag cleared.
        ' Its updImage also creates the first bitmap, which later paints draw into without
        ' checking for Nothing.
        close()
        Text = Text & " " & AVIRead.versionText
        oldType = False
    End Sub

    Private Sub BaseForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' While an operation is running, closing needs confirmation. Answering No keeps the form
        ' open, and Yes sets the flag the running operation polls through isCancelled.
        If viewPercent Then
            If MessageBox.Show("Do you want to cancel current operation", "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                e.Cancel = True
                Exit Sub
            Else
                cancelled = True
            End If
        End If
        ' Children are closed from the last entry of the snapshot array back to the first.
        Dim frmChildren() As Form = MdiChildren
        Dim i As Integer = frmChildren.Length
        Do While i > 0
            i = i - 1
            frmChildren(i).Close()
        Loop
    End Sub

    Private Sub BaseForm_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragDrop
        ' Only shows the dropped string; files are opened from DragLeave.
        MessageBox.Show(CStr(e.Data.GetData(GetType(String))))
    End Sub

    Private Sub BaseForm_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles MyBase.DragEnter
        If e.Data.GetDataPresent("FileName") Then
            blnDragDrop = True
            dropSource = e
        Else
        End If
    End Sub

    Private Sub BaseForm_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.DragLeave
        ' The drop is handled when the drag leaves while the cursor is still inside the form's
        ' bounds, using the args saved by DragEnter. Each name in the "FileNameW" data goes
        ' through testFile in turn.
        If mouseInForm() And blnDragDrop And Me.Enabled Then
            Dim arrData() As String = dropSource.Data.GetData("FileNameW")
            Dim value As String
            For Each value In arrData
                testFile(value)
            Next
        Else

        End If
        blnDragDrop = False
    End Sub

    Private Function mouseInForm() As Boolean
        ' Compares the screen cursor position with the form's outer rectangle; right and bottom
        ' edges are exclusive.
        mouseInForm = (Left <= MousePosition.X) And (Left + Width > MousePosition.X) And (Top <= MousePosition.Y) And (Top + Height > MousePosition.Y)
    End Function

    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim frmAbout As New AboutForm
        frmAbout.ShowDialog()
    End Sub

    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        MyBase.Close()
    End Sub

    Private Sub mnuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpen.Click
        Dim key As Microsoft.Win32.RegistryKey = Nothing
        Dim pval As Object
        Dim opath As String
        ' Built-in formats come first in the filter list, then one filter per entry of handlers,
        ' in array order.
        Dim mdfile As New MyFileDialog(False)
        mdfile.Multiselect = True
        mdfile.addFilter("Movie File", "*.AVI")
        mdfile.addFilter("WAV File", "*.WAV")
        mdfile.addFilter("MP3 Audio", "*.MP3")
        mdfile.addFilter("MP2 Audio", "*.MP2")
        mdfile.addFilter("AC3 File", "*.AC3")
        mdfile.addFilter("DTS File", "*.DTS")
        mdfile.addFilter("CRI ADX File", "*.ADX")
        mdfile.addFilter("AFS File", "*.AFS")
        For Each hnd As IFileHandler In handlers
            hnd.addFilter(mdfile)
        Next
        ' The last open path is read from the registry; any failure is swallowed and the dialog
        ' starts without a preset name.
        Try
            key = MyRegistry.getProgramKey("AVIRead")
            If key IsNot Nothing Then
                pval = key.GetValue("OpenPath")
                If pval IsNot Nothing Then
                    opath = pval.ToString
                    mdfile.FileName = opath
                End If
            End If
        Catch ex As Exception
        End Try
        If mdfile.showDialog(Me) = OK Then
            ' If the program key could not be opened, key is Nothing and SetValue throws inside
            ' this Try, so the path is simply not saved.
            Try
                key.SetValue("OpenPath", mdfile.FileName)
            Catch ex As Exception
            End Try
            Dim filename As String
            For Each filename In mdfile.filenames
                testFile(filename)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Sniffs the first &amp;H200 bytes and opens the first viewer whose check accepts them, so the
    ''' order of the checks decides between formats that could both match. Returns True when no
    ''' viewer keeps the data: none was opened, because of an unknown format or a parse error, or
    ''' the AVI, WAV or LIME viewer opened the file again by name.
    ''' </summary>
    Public Function testStream(ByVal fname As String, ByVal data As IStreamData) As Boolean
        Try
            Dim buf() As Byte = data.getRealData(0, &H200)
            ' AVI, WAV and LIME viewers are built from the file name rather than from data, which
            ' is why these branches return True and let testFile close its reader.
            If AVIControl.support(buf) Then
                If oldType Then
                    Dim frm As New AVIControl(fname, Nothing)
                    ' Only a form that did not set toClose becomes an MDI child; Show is still
                    ' called either way.
                    If Not frm.toClose Then frm.MdiParent = Me
                    frm.Show()
                Else
                    Dim frm As New AVIControlNew(fname, Nothing)
                    If Not frm.toClose Then frm.MdiParent = Me
                    frm.Show()
                End If
                Return True
            ElseIf WAVControl.support(buf) Then
                Dim frm As New WAVControl(fname)
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
                Return True
            ElseIf LimeFile.isThisSupported(buf, 0) Then
                ' The first video stream and the first audio stream of the LIME file are combined
                ' into one AVIFile. It is always shown in AVIControl, whatever oldType is.
                Dim accd As New LimeFile(fname, Me)
                Dim aux(0) As AudioStream
                aux(0) = accd.getAudioStream(0)
                Dim frm As New AVIControl(fname, New AVIFile(Me, accd.getVideoStream(0), aux, 0))
                ' Called once the parser has done its reading, before the viewer is shown.
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
                Return True
            ElseIf DTSFile.isThisSupported(buf, 0) Then
                ' From here on, viewers receive the parsed data object, so these branches fall
                ' through to the final Return False and the reader stays open.
                Dim frm As New WAVControl(fname, New DTSFile(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf AC3File.isThisSupported(buf, 0) Then
                Dim frm As New WAVControl(fname, New AC3File(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf MP3File.isThisSupported(buf, 0) Then
                Dim frm As New WAVControl(fname, New MP3File(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf MP2File.isThisSupported(buf, 0) Then
                Dim frm As New WAVControl(fname, New MP2File(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf ADXFile.isThisSupported(buf, 0) Then
                Dim frm As New WAVControl(fname, New ADXFile(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf PSSAFile.isThisSupported(buf, 0) Then
                Dim frm As New WAVControl(fname, New PSSAFile(data, Me).getAudioStream(0))
                AVIRead.percent.close()
                If Not frm.toClose Then frm.MdiParent = Me
                frm.Show()
            ElseIf AFSFile.isThisSupported(buf, 0) Then
                Dim frm As New PackageControl(fname, New AFSFile(data, Me), Me)
                AVIRead.percent.close()
                frm.MdiParent = Me
                frm.Show()
            ElseIf M2VFile.isThisSupported(buf, 0) Then
                Dim frm As New M2VHdr(New M2VFile(data, Me))
                AVIRead.percent.close()
                frm.MdiParent = Me
                frm.Show()
            ElseIf HABFile.isThisSupported(buf, 0) Then
                Dim frm As New PackageControl(fname, New HABFile(data, Me), Me)
                AVIRead.percent.close()
                frm.MdiParent = Me
                frm.Show()
            ElseIf SRBFile.isThisSupported(buf, 0) Then
                Dim frm As New MultiAud(fname, New SRBFile(data, Me), Me)
                AVIRead.percent.close()
                frm.MdiParent = Me
                frm.Show()
            Else
                ' A handler returns Nothing for data that is not its format.
                For Each hnd As IFileHandler In handlers
                    Dim fl As IFile = hnd.handleData(fname, data, Me)
                    If fl IsNot Nothing Then
                        AVIRead.percent.close()
                        ' Any non-image result is cast to IPackageFile. A handler returning
                        ' another kind of IFile would throw here and be reported by the Catch
                        ' below as a parse error.
                        If fl.getFileType = FileType.Image Then
                            showImage(CType(fl, ImageFile).getImage)
                        Else
                            Dim frm As New PackageControl(fname, CType(fl, IPackageFile), Me)
                            frm.MdiParent = Me
                            frm.Show()
                        End If
                        Return False
                    End If
                Next
                ' Last resort once every handler has declined: an itemCount of 0 means the data
                ' was not recognised as this package either.
                Dim chk As New SaisyuuPack(data, Me)
                If chk.itemCount() <> 0 Then
                    Dim frm As New PackageControl(fname, chk, Me)
                    AVIRead.percent.close()
                    frm.MdiParent = Me
                    frm.Show()
                Else
                    MessageBox.Show("File format not supported (" & fname & ")")
                    Return True
                End If
            End If
        Catch ex As Exception
            ' Any exception from sniffing, parsing or building a viewer closes the progress
            ' display and returns True, so testFile releases the file.
            AVIRead.percent.close()
            MessageBox.Show("Error in parsing the data")
            Return True
        End Try
        Return False
    End Function


    Public Sub testFile(ByVal filename As String)
        ' The normalised full name is used both to open the file and as the viewer title passed to
        ' testStream.
        Dim base As String = FileUtil.getFullFileName(filename)
        Try
            Dim reader As BinaryReader
            ' The StreamReader is used only for its underlying stream. FileData covers the whole
            ' file from offset 0 to its length.
            Dim obj As New StreamReader(base)
            reader = New BinaryReader(obj.BaseStream)
            Dim data As New FileData(reader, 0, reader.BaseStream.Length)
            ' The reader is closed when no viewer keeps the data; otherwise it stays open behind
            ' the FileData passed on.
            If testStream(base, data) Then
                reader.Close()
            End If
        Catch ex As IOException
            MessageBox.Show("Error in reading " & base)
        End Try
    End Sub

    Private Sub mnuScript_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuScript.Click
        Dim frm As New ScriptEditor()
        frm.MdiParent = Me
        frm.Show()
    End Sub


    Private Sub mnuTileH_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileH.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileHorizontal)
    End Sub

    Private Sub mnuTileV_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTileV.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.TileVertical)
    End Sub

    Private Sub mnuCascade_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuCascade.Click
        Me.LayoutMdi(System.Windows.Forms.MdiLayout.Cascade)
    End Sub

    Private Function isCancelled() As Boolean Implements IProgressionViewer.isCancelled
        isCancelled = cancelled
    End Function

    Private Sub changePercentage(ByVal value As Long) Implements IProgressionViewer.changePercentage
        ' Values that do not increase are dropped. So is any value while no total has been set
        ' (lastBase <= 0, including the -1 left by resetPercentage), so the bar never moves
        ' backwards.
        If value <= lastValue Or lastBase <= 0 Then Exit Sub
        lastValue = value
        updImage()
    End Sub

    Public Sub resetPercentage(ByVal title As String, ByVal theColor As Color) Implements IProgressionViewer.resetPercentage
        lastValue = 0
        ' A total of -1 means unknown: updText omits the percentage and changePercentage ignores
        ' values until a total arrives through the two-argument overload.
        lastBase = -1
        lastLength = -1
        viewPercent = True
        ' Swaps in the operation menu, which holds the Stop item, for as long as the bar is shown.
        Menu = mnuOperation
        pbPercent.Visible = True
        percentText = title
        theBrush = New SolidBrush(theColor)
        stTime = DateTime.Now.Ticks
        updImage()
    End Sub

    Public Sub changePercentage(ByVal value As Long, ByVal base As Long) Implements IProgressionViewer.changePercentage
        ' A total of 0 or less is ignored together with its value, so a later call cannot divide
        ' by zero in getWidth or updText.
        If base <= 0 Then Exit Sub
        lastBase = base
        changePercentage(value)
    End Sub

    Public Sub close() Implements IProgressionViewer.close
        viewPercent = False
        Menu = mnuAVIRead
        pbPercent.Visible = False
        cancelled = False
        updImage()
        If ActiveMdiChild IsNot Nothing Then
            ActiveMdiChild.Activate()
        End If
    End Sub

    Public Sub updImage()
        ' Nothing is drawn while minimized. SizeChanged calls this again when the window comes
        ' back, and the changed width forces a full repaint.
        If WindowState = FormWindowState.Minimized Then Exit Sub
        If lastWidth <> Width Then
            lastWidth = Width
            Dim oldImage As Image = pbPercent.Image
            ' The old bitmap is disposed only after the new one is in place, so pbPercent never
            ' holds a disposed image.
            pbPercent.Image = New Bitmap(pbPercent.Width, pbPercent.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
            If oldImage IsNot Nothing Then oldImage.Dispose()
            If viewPercent Then
                If lastBase <= 0 Then
                    Dim aux As Graphics = Graphics.FromImage(pbPercent.Image)
                    aux.FillRectangle(bgBrush, 0, 0, pbPercent.Width, pbPercent.Height)
                    aux.Dispose()
                    updText()
                    pbPercent.Refresh()
                    lastViewBase = lastBase
                    lastLength = 0
                Else
                    Dim length As Integer = getWidth(lastValue)
                    Dim aux As Graphics = Graphics.FromImage(pbPercent.Image)
                    aux.FillRectangle(theBrush, 0, 0, length, pbPercent.Height)
                    aux.FillRectangle(bgBrush, length + 1, 0, pbPercent.Width - length, pbPercent.Height)
                    aux.Dispose()
                    updText()
                    pbPercent.Refresh()
                    lastViewBase = lastBase
                    lastLength = length
                End If
            Else
                lastViewBase = 0
            End If
            lastViewState = viewPercent
        ElseIf viewPercent Then
            If lastBase <= 0 Then
                If lastViewBase <> lastBase Then
                    Dim aux As Graphics = Graphics.FromImage(pbPercent.Image)
                    aux.FillRectangle(bgBrush, 0, 0, pbPercent.Width, pbPercent.Height)
                    aux.Dispose()
                    lastViewBase = lastBase
                    updText()
                    pbPercent.Refresh()
                End If
            Else
                Dim length As Integer = getWidth(lastValue)
                If length > lastLength Then
                    Dim aux As Graphics = Graphics.FromImage(pbPercent.Image)
                    aux.FillRectangle(theBrush, 0, 0, length, pbPercent.Height)
                    aux.FillRectangle(bgBrush, length + 1, 0, pbPercent.Width - length, pbPercent.Height)
                    aux.Dispose()
                    lastLength = length
                    lastViewBase = lastBase
                    updText()
                    pbPercent.Refresh()
                    ' At most once per second, pending window messages are processed so Escape,
                    ' the Stop menu and the close button can set the cancel flag during a long
                    ' loop.
                    If DateTime.Now.Ticks - stTime > TimeSpan.TicksPerSecond Then
                        Application.DoEvents()
                        stTime = DateTime.Now.Ticks
                    End If
                End If
            End If
        Else
            ' After close, the bar is hidden only once; later calls do nothing until the next
            ' resetPercentage.
            If lastViewState = True Then
                pbPercent.Visible = False
                lastViewBase = 0
                lastLength = 0
                lastViewState = False
            End If
        End If
    End Sub

    Private Sub updText()
        Dim au As String = percentText
        ' The percentage is rounded by CInt: a value of 250 with a total of 1000 gives "title
        ' 25%". With the -1 total left by resetPercentage, only the title is drawn.
        If lastBase >= 0 Then au = au & " " & CInt(lastValue / lastBase * 100).ToString & "%"
        Dim aux As Graphics = Graphics.FromImage(pbPercent.Image)
        aux.DrawString(au, theFont, fontBrush, 0, 0)
        aux.Dispose()
    End Sub

    Private Function getWidth(ByVal value As Long) As Integer
        ' Values beyond the total are clamped to the full width. Otherwise the width scales
        ' proportionally: a value of 250 with a total of 1000 on a 400-pixel bar fills 100 pixels.
        If value > lastBase Then Return pbPercent.Width
        getWidth = value / lastBase * pbPercent.Width
    End Function

    Public Sub BaseForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' KeyDown and KeyPress both treat Escape as a cancel request, and only while an operation
        ' is showing progress.
        If e.KeyCode = Keys.Escape Then
            If viewPercent Then cancelled = True
        End If
    End Sub

    Private Sub BaseForm_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If WindowState = FormWindowState.Minimized Then Exit Sub
        updImage()
    End Sub

    Private Sub BaseForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles MyBase.KeyPress
        Dim key As Integer = Asc(e.KeyChar)
        If key = 27 Then
            If viewPercent Then cancelled = True
        End If
    End Sub

    Private Function isShowing() As Boolean Implements IProgressionViewer.isShowing
        isShowing = viewPercent
    End Function

    Private Sub mnuJobStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuJobStop.Click
        cancelled = True
    End Sub

    Private Sub mnuOpenOld_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenOld.Click
        ' The flag holds only during the modal dialog and the synchronous testFile calls inside
        ' mnuOpen_Click, then reverts to the new AVI viewer.
        oldType = True
        mnuOpen_Click(sender, e)
        oldType = False
    End Sub

    Public Sub showImage(ByVal img As Image)
        Dim frm As New PictureViewer(img)
        frm.MdiParent = Me
        frm.Show()
    End Sub


    Private Sub mnuPSSADPCM_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPSSADPCM.Click
        Dim frmPSS As New PSSADPCMImport
        frmPSS.ShowDialog(Me)
        ' A player is opened only when the import dialog left a stream in astm; "PSS ADPCM" serves
        ' as its title.
        If frmPSS.astm IsNot Nothing Then
            Dim frm As New WAVControl("PSS ADPCM", frmPSS.astm)
            frm.MdiParent = Me
            frm.Show()
        End If
    End Sub

    Public Sub newAudioForm(ByVal aud As AudioStream)
        ' Public so other code can open an audio stream as a child player, titled with the
        ' stream's own name.
        Dim frm As New WAVControl(aud.getName, aud)
        frm.MdiParent = Me
        frm.Show()
    End Sub

End Class
