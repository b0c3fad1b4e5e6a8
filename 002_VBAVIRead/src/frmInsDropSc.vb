Public Class frmInsDropSc
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

    Private Sub txtFN_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtFN.TextChanged
        'call subroutine to do validation
        chkValid()
    End Sub

    ''' <summary>
    ''' Ok closes the dialog only while its DialogResult is OK, so this decides whether Ok is
    ''' accepted; an empty or missing path gives None.
    ''' </summary>
    Private Sub chkValid()
        'set DialogResult Property
        If IO.File.Exists(txtFN.Text) Then btnOk.DialogResult = DialogResult.OK Else btnOk.DialogResult = DialogResult.None
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        'imitate validation
        If btnOk.DialogResult = DialogResult.None Then
            MessageBox.Show("File not found")
            Exit Sub
        End If
        'save to registry
        ' Registry errors are ignored so they never stop the dialog closing with OK.
        Try
            Dim r As Microsoft.Win32.RegistryKey = MyRegistry.getProgramKey("AVIRead")
            If Not r Is Nothing Then
                ' Load reads this index back to preselect the delay.
                r.SetValue("LastFrameDelay", Me.cboDelay.SelectedIndex)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub btnBrowse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowse.Click
        'local variables
        Dim d As New MyFileDialog(False)
        'initialize
        d.CheckFileExists = True
        d.Multiselect = False
        d.addFilter("AVI Script File", "*.ASC")
        d.addFilter("TMPGEnc Project File", "*.TPR")
        'get last script path from registry
        Dim r As Microsoft.Win32.RegistryKey = MyRegistry.getProgramKey("AVIRead")
        If Not r Is Nothing Then
            Try
                Dim v As Object = r.GetValue("ScriptPath")
                If Not v Is Nothing Then d.FileName = v.ToString
            Catch ex As Exception
            End Try
        End If
        'Show dialog box
        If d.showDialog(Me) = DialogResult.OK Then
            'save to registry
            Try
                ' Any failure here, including no program key, is ignored and the chosen file is
                ' still used.
                r.SetValue("ScriptPath", d.FileName)
            Catch ex As Exception
            End Try
            'put filename to textbox
            txtFN.Text = d.FileName
            'call subroutine to do validation
            chkValid()
        End If

    End Sub

    Private Sub frmInsDropSc_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'local variables
        Dim LastFrameDelay As Integer = 1
        'read from registry
        Try
            Dim r As Microsoft.Win32.RegistryKey = MyRegistry.getProgramKey("AVIRead")
            If Not r Is Nothing Then
                Dim v As Object = r.GetValue("LastFrameDelay")
                If Not v Is Nothing Then
                    ' A non-numeric stored value throws here and the default index 1 is kept.
                    LastFrameDelay = CInt(v)
                    ' An index outside the three items falls back to 1.
                    If LastFrameDelay >= cboDelay.Items.Count Or LastFrameDelay < 0 Then LastFrameDelay = 1
                End If
            End If
        Catch ex As Exception

        End Try
        'set combobox selected index
        cboDelay.SelectedIndex = LastFrameDelay
    End Sub
End Class
