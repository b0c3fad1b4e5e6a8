''' <summary>
''' The main window's Script Editor: an .ASC script (or a .TPR, read through TPRFile and shown as
''' .ASC lines) in an editable text box, saved as .ASC and checked with ASCFile.scriptErrorCheck.
''' </summary>
Public Class ScriptEditor
    Inherits System.Windows.Forms.Form

    Friend WithEvents txtScript As TextBox
    Friend WithEvents pnlButtons As Panel
    Friend WithEvents btnOpen As Button
    Friend WithEvents btnSave As Button
    Friend WithEvents btnCheck As Button

    Public Sub New()
        MyBase.New()
        txtScript = New TextBox
        pnlButtons = New Panel
        btnOpen = New Button
        btnSave = New Button
        btnCheck = New Button

        txtScript.Multiline = True
        txtScript.AcceptsTab = True
        txtScript.ScrollBars = ScrollBars.Both
        txtScript.WordWrap = False
        txtScript.Font = New Font(FontFamily.GenericMonospace, 9)
        txtScript.Dock = DockStyle.Fill

        btnOpen.Text = "&Open..."
        btnOpen.Location = New Point(4, 4)
        btnSave.Text = "&Save..."
        btnSave.Location = New Point(84, 4)
        btnCheck.Text = "&Check"
        btnCheck.Location = New Point(164, 4)
        pnlButtons.Height = 32
        pnlButtons.Dock = DockStyle.Top
        pnlButtons.Controls.AddRange(New Control() {btnOpen, btnSave, btnCheck})

        Controls.Add(txtScript)
        Controls.Add(pnlButtons)
        ClientSize = New Size(400, 300)
        Text = "Script Editor"
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        Dim d As New MyFileDialog(False)
        d.CheckFileExists = True
        d.addFilter("AVI Script File", "*.ASC")
        d.addFilter("TMPGEnc Project File", "*.TPR")
        If d.showDialog(Me) = DialogResult.OK Then openScript(d.FileName)
    End Sub

    ''' <summary>
    ''' An .ASC file is shown as it is, so a script with errors can be mended here; a .TPR is
    ''' shown as the .ASC lines of its entries.
    ''' </summary>
    Friend Sub openScript(ByVal fileName As String)
        Try
            If Path.GetExtension(fileName).ToUpper = ".TPR" Then
                Dim tpr As New TPRFile(fileName)
                Dim lines As New System.Text.StringBuilder
                Dim i As Integer
                For i = 0 To tpr.getScriptCount - 1
                    lines.Append(scriptLine(tpr.getScript(i)) & ControlChars.CrLf)
                Next
                txtScript.Text = lines.ToString
            Else
                Dim reader As New StreamReader(fileName)
                txtScript.Text = reader.ReadToEnd
                reader.Close()
            End If
            Text = "Script Editor - " & Path.GetFileName(fileName)
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The .ASC line of an entry, as ASCFile reads it back: the source frame is moved back from
    ''' the first "1" to the start of the sequence.
    ''' </summary>
    Private Function scriptLine(ByVal script As AVIScript) As String
        Dim frame As Integer = script.sourceFrame - script.sequence.IndexOf("1")
        If script.sequence.IndexOf(" ") <> -1 And script.sequence.IndexOf(" ") < script.sequence.IndexOf("1") Then frame += 1
        Return (frame \ 2).ToString & If(frame Mod 2 = 1, "b", "a") & ControlChars.Tab & script.sequence & ControlChars.Tab & script.outputFrame.ToString
    End Function

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        Dim d As New MyFileDialog(True)
        d.OverwritePrompt = True
        d.addFilter("AVI Script File", "*.ASC")
        If d.showDialog(Me) = DialogResult.OK Then saveScript(d.FileName)
    End Sub

    Friend Sub saveScript(ByVal fileName As String)
        Try
            Dim writer As New StreamWriter(fileName)
            writer.Write(txtScript.Text)
            writer.Close()
            Text = "Script Editor - " & Path.GetFileName(fileName)
        Catch ex As IOException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCheck.Click
        Try
            Dim asc As New ASCFile(New StringReader(txtScript.Text))
            asc.scriptErrorCheck(percent)
            MessageBox.Show("No error found in the script")
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
