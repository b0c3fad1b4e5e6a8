''' <summary>
''' Dialog with four scroll bars for timing and level settings, each shown in a label. The
''' constructor stores the WAVEFORMATEX and calls updScales, which sizes each bar from the sample
''' rate or bit depth and then calls the Scroll handlers directly to fill the labels. Time bars
''' count samples, and level bars span the 32-bit Integer range, shown as a percentage of
''' Integer.MaxValue.
''' </summary>
Public Class frmDRSetting

    Public Sub New(ByVal format As WAVEFORMATEX)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        Me.format = format
        ' format must be set before this, since every range and label is computed from it.
        updScales()
    End Sub

    Private format As WAVEFORMATEX

    Private Sub updScales()
        ' One step is one millisecond of samples; at 44100 Hz, 44.1 becomes 44 when stored in the
        ' Integer property.
        hsbSTime.LargeChange = format.nSamplesPerSec * 0.001
        hsbSTime.Minimum = format.nSamplesPerSec * 0.1
        ' A scroll bar only reaches Maximum - LargeChange + 1, so adding LargeChange - 1 makes 2 s
        ' (88200 samples at 44100 Hz) the top reachable value.
        hsbSTime.Maximum = format.nSamplesPerSec * 2 + hsbSTime.LargeChange - 1
        hsbSTime.Value = format.nSamplesPerSec / 2
        ' Called directly because setting Value in code raises no Scroll event.
        hsbSTime_Scroll(Me, Nothing)

        hsbDelay.LargeChange = format.nSamplesPerSec * 0.001
        hsbDelay.Minimum = 0
        hsbDelay.Maximum = CInt(format.nSamplesPerSec * 0.5) + hsbSTime.LargeChange - 1
        hsbDelay.Value = 0
        hsbDelay_Scroll(Me, Nothing)

        hsbThreshold.LargeChange = 2147484
        ' The smallest level step of a wBitsPerSamples sample on a 32-bit scale, e.g. 65536 for
        ' 16-bit audio.
        hsbThreshold.Minimum = 2 ^ (32 - format.wBitsPerSamples)
        hsbThreshold.Maximum = Integer.MaxValue
        hsbThreshold.Value = hsbThreshold.Minimum

        hsbThresholdVolume.LargeChange = (Integer.MaxValue - hsbThreshold.Value - hsbThreshold.LargeChange) * 0.001
        hsbThresholdVolume.Minimum = hsbThreshold.Value + hsbThreshold.LargeChange - hsbThresholdVolume.LargeChange + 1
        hsbThresholdVolume.Maximum = Integer.MaxValue
        hsbThresholdVolume.Value = hsbThresholdVolume.Minimum

        hsbThreshold_Scroll(Me, Nothing)
    End Sub

    Private Sub hsbSTime_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbSTime.Scroll
        lblSTimeValue.Text = FormatNumber(CDbl(hsbSTime.Value) / CDbl(format.nSamplesPerSec), 3) & "s"
    End Sub

    Private Sub hsbDelay_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbDelay.Scroll
        lblDelayValue.Text = FormatNumber(CDbl(hsbDelay.Value) / CDbl(format.nSamplesPerSec), 3) & "s"
    End Sub

    Private Sub hsbThreshold_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbThreshold.Scroll
        ' Value - 1 + LargeChange is the top of the current step, so the highest reachable value
        ' shows 100%.
        lblThresholdValue.Text = FormatNumber((hsbThreshold.Value - 1 + hsbThreshold.LargeChange) / Integer.MaxValue * 100, 2) & "%"
        hsbThresholdVolume.Enabled = True

        Dim tmp As Integer = hsbThresholdVolume.LargeChange
        ' Volume steps are 0.1% of the span left above the threshold.
        hsbThresholdVolume.LargeChange = (Integer.MaxValue - hsbThreshold.Value - hsbThreshold.LargeChange + 1) * 0.001
        hsbThresholdVolume.Minimum = hsbThreshold.Value - 1 - hsbThresholdVolume.LargeChange + hsbThreshold.LargeChange

        ' At the threshold's top the span is zero, so the bar is disabled.
        If hsbThresholdVolume.LargeChange = 0 Then
            hsbThresholdVolume.Enabled = False
        Else
            ' Shifting by old minus new LargeChange keeps Value + LargeChange, and so the volume
            ' label, unchanged.
            hsbThresholdVolume.Value = hsbThresholdVolume.Value + (tmp - hsbThresholdVolume.LargeChange)
        End If

        hsbThresholdVolume_Scroll(Me, Nothing)
    End Sub

    Private Sub hsbThresholdVolume_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbThresholdVolume.Scroll
        lblThresholdVolumeValue.Text = FormatNumber((hsbThresholdVolume.Value - 1 + hsbThresholdVolume.LargeChange) / Integer.MaxValue * 100, 2) & "%"
    End Sub


End Class
