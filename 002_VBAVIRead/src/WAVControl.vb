''' <summary>
''' Displays an audio stream as a waveform and lets the user stack processing filters onto it from
''' the menus. The stream comes either from a WAV file parsed in the constructor, with progress
''' shown on the shared AVIRead.percent viewer, or directly from a caller. init stays False until a
''' stream is set, so drawing triggered by resizing waits until then. Each later resize (unless
''' minimized) rebuilds the picture box bitmap, resets the scrollbar to the stream's audio size and
''' the view width, then redraws, while scrolling only redraws. Most filter items reset the viewer,
''' disable the form, add a filter to theStream, then close the viewer and re-enable the form.
''' </summary>
Public Class WAVControl

    ''' <summary>
    ''' The stream that is drawn and filtered. It is set once by a constructor and cleared when the
    ''' form closes.
    ''' </summary>
    Dim theStream As AudioStream
    Dim openedFile As ArrayList
    ''' <summary>
    ''' Guards SizeChanged and updScale. SizeChanged already fires during InitializeComponent,
    ''' before theStream exists, so nothing may be drawn until this is True.
    ''' </summary>
    Dim init As Boolean = False
    ''' <summary>
    ''' Set when loading fails or is cancelled. Loading runs inside the constructor, so the form
    ''' instead closes itself in VisibleChanged.
    ''' </summary>
    Public toClose As Boolean = False
    Public ReadOnly bgColor As Color = Color.Black
    Public ReadOnly wavColor As Color = Color.LightGreen
    Public ReadOnly fontColor As Color = Color.White
    Public ReadOnly scaleColor As Color = Color.Red
    ''' <summary>
    ''' Height in pixels of the strip below the red scale line. It is left out of the space split
    ''' among channel lanes.
    ''' </summary>
    Public ReadOnly scaleheight As Integer = 20


    Public Sub New(ByVal fileName As String)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        openedFile = New ArrayList()
        'Add any initialization after the InitializeComponent() call
        loadWaveFile(fileName)
    End Sub
    ''' <summary>
    ''' Wraps a stream the caller already has, skipping file parsing. init is set before the forced
    ''' resize so that the first bitmap and scrollbar range are built at once.
    ''' </summary>
    Public Sub New(ByVal title As String, ByVal stm As AudioStream)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        openedFile = New ArrayList()

        'Add any initialization after the InitializeComponent() call
        theStream = stm
        Me.Text = "AudioControl - " & title
        init = True
        WAVControl_SizeChanged(Me, Nothing)
    End Sub

#Region "File Menu"
    Private Sub mnuClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClose.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Paired with toEnable around every long operation. The menu is detached so that no second
    ''' filter can be started while the shared progress viewer is busy.
    ''' </summary>
    Private Sub toDisable()
        Me.Enabled = False
        'hides the menu of the child window
        Me.Menu = Nothing
    End Sub
    Private Sub toEnable()
        Me.Enabled = True
        'shows the menu of the child window
        Me.Menu = Me.MainMenu1
    End Sub
#End Region

#Region "Audio Control"
    ''' <summary>
    ''' Closes every MyFile still listed, always taking the front item so the loop ends when the
    ''' list is empty, then drops the stream reference.
    ''' </summary>
    Private Sub AudioControl_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        While openedFile.Count > 0
            CType(openedFile.Item(0), MyFile).close()
            openedFile.RemoveAt(0)
        End While
        theStream = Nothing
    End Sub

    ''' <summary>
    ''' The viewer is closed before isCancelled is read, and both the cancel and exception paths
    ''' return with the form still disabled and toClose set. Only a successful load re-enables the
    ''' form, takes audio stream 0 and sets init. The title keeps only the text after the last
    ''' backslash.
    ''' </summary>
    Private Sub loadWaveFile(ByVal fName As String)
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Loading (Esc to cancel)... ", Color.Violet)
        toDisable()

        Dim wave As WAVFile
        Try
            wave = New WAVFile(fName, percent)
            percent.close()
            If percent.isCancelled Then
                toClose = True
                Exit Sub
            Else
                theStream = wave.getAudioStream(0)
            End If
        Catch exc As Exception
            percent.close()
            MessageBox.Show(exc.Message)
            toClose = True
            Exit Sub
        End Try
        toEnable()

        If wave.getFileName.IndexOf("\") = -1 Then
            Me.Text = "WAVControl - " & fName
        Else
            Me.Text = "WAVControl - " & fName.Substring(fName.LastIndexOf("\") + 1)
        End If

        init = True
        WAVControl_SizeChanged(Me, Nothing)
        Exit Sub
    End Sub

    ''' <summary>
    ''' Shared so a caller can test a header buffer, read from offset 0, before building the form.
    ''' </summary>
    Public Shared Function support(ByVal buffer As Byte()) As Boolean
        Return WAVFile.isThisSupported(buffer, 0)
    End Function

    ''' <summary>
    ''' The size is clamped to MinimumSize first. updScale must run before updImage because updImage
    ''' reads hsbPosition.LargeChange to decide how much data to fetch.
    ''' </summary>
    Private Sub WAVControl_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        If init And (Not Me.WindowState = FormWindowState.Minimized) Then
            If Me.Width < Me.MinimumSize.Width Then Me.Width = Me.MinimumSize.Width
            If Me.Height < Me.MinimumSize.Height Then Me.Height = Me.MinimumSize.Height
            Dim canvas As New Bitmap(pbMain.Width, pbMain.Height)
            pbMain.Image = canvas
            updScale()
            updImage()
        End If
    End Sub
    ''' <summary>
    ''' Maximum is the full audio size and LargeChange is the picture box width, so one page of
    ''' scrolling moves exactly one view width.
    ''' </summary>
    Private Sub updScale()
        If init Then
            hsbPosition.Minimum = 0
            hsbPosition.Maximum = CInt(theStream.getAudioSize)
            hsbPosition.LargeChange = pbMain.Width
        End If
    End Sub
    ''' <summary>
    ''' Each channel gets an equal lane above the scale strip, and each 4-byte value in the returned
    ''' data becomes one pixel column. The data window runs from the scrollbar value for LargeChange
    ''' units.
    ''' </summary>
    Private Sub updImage()
        Dim g As Graphics = Graphics.FromImage(pbMain.Image)
        Dim audio As AudioStream = theStream, data As Byte(), format As WAVEFORMATEX = theStream.getFormat, iPerChannel As Integer, offset As Integer, centerY As Integer
        Dim linePen As New Pen(wavColor), channel As Integer = 0, i As Integer

        'clear the background
        g.FillRectangle(New SolidBrush(Me.bgColor), 0, 0, pbMain.Width, pbMain.Height)
        g.DrawLine(New Pen(scaleColor), 0, pbMain.Height - scaleheight, pbMain.Width, pbMain.Height - scaleheight)

        If Not audio.isDecodable Then
            g.DrawString("Cannot decode the waveform", New Font("MS Gothic", 12, FontStyle.Regular), New SolidBrush(Me.fontColor), 0, 0)
            Exit Sub
        End If

        While channel < format.nChannels
            data = audio.getData(channel, hsbPosition.Value, hsbPosition.Value + hsbPosition.LargeChange)
            ' Example: with a height of 220 and 2 channels, (220 - 20) / 2 gives lanes of 100
            ' pixels. Channel 1 then has offset 100 and centerY 150.
            iPerChannel = (pbMain.Height - scaleheight) / format.nChannels
            offset = iPerChannel * channel
            centerY = (iPerChannel) / 2 + offset
            i = 0
            While i * 4 < data.Length
                ' The Int32 value divided by 2^32 falls in [-0.5, 0.5), so a line spans at most
                ' half a lane from the centre. For example, 2^30 in a 100-pixel lane gives 25
                ' pixels, drawn downward because screen Y grows down.
                g.DrawLine(linePen, i, centerY, i, centerY + CInt(DataConverter.readInt32(data, i * 4) / 2 ^ 32 * iPerChannel))
                i += 1
            End While
            channel += 1
        End While
    End Sub
#End Region

#Region "Audio Control & AVI Read Conrol"
    Private Sub hsbPosition_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbPosition.Scroll
        updImage()
        Me.Refresh()
    End Sub

    Private Sub mnuSaveAs_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveAs.Click
        Dim save As New frmSaveAudio(theStream)
        save.ShowDialog()
    End Sub

    Private Sub mnuFormat_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFormat.Click
        MessageBox.Show(theStream.getFormat.ToString)
    End Sub
    Private Sub mnuFilterList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFilterList.Click
        Dim filterList As ArrayList = theStream.getFilterList
        Dim msg As New frmFilterList(filterList)
        msg.ShowDialog()
    End Sub

    ''' <summary>
    ''' A format tag of 1 is PCM in WAVEFORMATEX. The reader is offered for PCM at any depth except
    ''' 32 bits, while the writers and effects are offered only when the format is 32-bit PCM.
    ''' </summary>
    Private Sub mnuFilter_PopUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuFilter.Popup
        'set if an option is enabled
        mnuLPCMRead.Enabled = (theStream.getFormat.wFormatTag = 1) And Not (theStream.getFormat.wBitsPerSamples = 32)
        Dim is32bitLPCM As Boolean = (theStream.getFormat.wFormatTag = 1) And (theStream.getFormat.wBitsPerSamples = 32)
        mnuLPCM24Write.Enabled = is32bitLPCM
        mnuLPCM20Write.Enabled = is32bitLPCM
        mnuLPCM16Write.Enabled = is32bitLPCM
        mnuLPCM8Write.Enabled = is32bitLPCM
        mnuDRFilter.Enabled = is32bitLPCM
        mnuDRCFilter.Enabled = is32bitLPCM
        mnuNormalize.Enabled = is32bitLPCM
        mnuDiffiential.Enabled = is32bitLPCM
        mnuIntegral.Enabled = is32bitLPCM
    End Sub
    ''' <summary>
    ''' The filter constructors receive the viewer, the current format and the filtered data size.
    ''' After the filter is added, the viewer is closed and the form re-enabled whether or not the
    ''' filter threw.
    ''' </summary>
    Private Sub mnuLPCMRead_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLPCMRead.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCMAudioReaderFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Same sequence as the reader, with the 24-bit writer filter.
    ''' </summary>
    Private Sub mnuLPCM24Write_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLPCM24Write.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCM24bitWriterFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuLPCM16Write_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLPCM16Write.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCM16bitWriterFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuLPCM20Write_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLPCM20Write.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCM20bitWriterFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuLPCM8Write_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLPCM8Write.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCM8bitWriterFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    ''' <summary>
    ''' Cancelling the settings dialog returns before the viewer or form state is touched. Value - 1
    ''' + LargeChange maps a scrollbar's reachable range to its full range. For example, with
    ''' Minimum 0, Maximum 100 and LargeChange 10, Value can reach 91, which becomes 100.
    ''' </summary>
    Private Sub mnuDRFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDRFilter.Click
        Dim drSetting As New frmDRSetting(theStream.getFormat)
        If drSetting.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New DynamicRangeFilter(percent, theStream.getFormat, theStream.getFilteredDataSize, drSetting.hsbSTime.Value, drSetting.hsbDelay.Value, drSetting.hsbThreshold.Value - 1 + drSetting.hsbThreshold.LargeChange, drSetting.hsbThresholdVolume.Value - 1 + drSetting.hsbThresholdVolume.LargeChange)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuDRCFilter_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDRCFilter.Click
        Dim drSetting As New frmDRSetting(theStream.getFormat)
        If drSetting.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New DynamicRangeControlFilter(percent, theStream.getFormat, theStream.getFilteredDataSize, drSetting.hsbSTime.Value, drSetting.hsbDelay.Value, drSetting.hsbThreshold.Value - 1 + drSetting.hsbThreshold.LargeChange, drSetting.hsbThresholdVolume.Value - 1 + drSetting.hsbThresholdVolume.LargeChange)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuNormalize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNormalize.Click
        Dim lvlSetting As New frmLevel()
        If lvlSetting.ShowDialog(Me) <> DialogResult.OK Then Exit Sub

        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            ' The adjusted level divided by Maximum gives a fraction of full scale, so the top
            ' position yields Integer.MaxValue.
            Dim filter As IAudioFilter = New NormalizationFilter(percent, theStream, CInt((lvlSetting.hsbLevel.Value - 1 + lvlSetting.hsbLevel.LargeChange) / lvlSetting.hsbLevel.Maximum * Integer.MaxValue))
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuDiffiential_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDiffiential.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New DiffienciationFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub
    Private Sub mnuIntegral_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIntegral.Click
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New IntegrationFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Runs when the form first becomes visible, which is the first moment a load started in the
    ''' constructor can close it.
    ''' </summary>
    Private Sub WAVControl_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If toClose Then
            ' The failed load left the form disabled (toDisable), and a disabled form is not closed.
            Me.Enabled = True
            Me.Close()
        End If
    End Sub

    Private Sub WAVControl_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.EnabledChanged

    End Sub

    Private Sub mnuACMDecoder_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim percent As IProgressionViewer = AVIRead.percent
        percent.resetPercentage("Inserting filters...", Color.Lavender)
        toDisable()
        Try
            Dim filter As IAudioFilter = New LPCM20bitWriterFilter(percent, theStream.getFormat, theStream.getFilteredDataSize)
            theStream.addFilter(filter)
        Catch exc As Exception
            MessageBox.Show(exc.Message)
        End Try
        percent.close()
        toEnable()
        Me.BringToFront()
    End Sub

    ''' <summary>
    ''' Keeps the menu hidden on this window while any operation is using the shared progress
    ''' viewer, matching what toDisable does.
    ''' </summary>
    Private Sub WAVControl_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If AVIRead.percent.isShowing Then
            Me.Menu = Nothing
        Else
            Me.Menu = MainMenu1
        End If
    End Sub

    ''' <summary>
    ''' Draws on first load, in case no earlier resize occurred after init was set.
    ''' </summary>
    Private Sub WAVControl_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WAVControl_SizeChanged(sender, e)
    End Sub

    Private Sub mnuTrim_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuTrim.Click
        Dim trimSetting As New frmTrimSetting(theStream)
        If trimSetting.ShowDialog(Me) = DialogResult.OK Then
            ' A trim filter is added only if at least one of the start or end amounts is nonzero,
            ' since zero for both removes nothing. The form is brought forward after any confirmed
            ' dialog.
            If trimSetting.sTime + trimSetting.eTime > 0 Then
                Dim percent As IProgressionViewer = AVIRead.percent
                percent.resetPercentage("Inserting filters...", Color.Lavender)
                toDisable()
                Try
                    Dim filter As IAudioFilter = New TrimFilter(percent, theStream, trimSetting.sTime, trimSetting.eTime)
                    theStream.addFilter(filter)
                Catch exc As Exception
                    MessageBox.Show(exc.Message)
                End Try
                percent.close()
                toEnable()
            End If
            Me.BringToFront()
        End If
    End Sub
#End Region
End Class
