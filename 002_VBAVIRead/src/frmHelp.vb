''' <summary>
''' Opens a help window in which picking a topic in the tree fills the text pane. The shared
''' instance and flag make start open at most one window through it, reusing the open one; the
''' Closing handler clears the flag so the next start builds a new window.
''' </summary>
Public Class frmHelp

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Private Shared frm As frmHelp
    Private Shared showing As Boolean = False
    ''' <summary>
    ''' If no window is showing, builds and shows a new one; otherwise brings the existing window
    ''' forward and focuses it instead of opening a second.
    ''' </summary>
    Public Shared Sub start()
        If Not showing Then
            frm = New frmHelp
            frm.Show()
            showing = True
        Else
            frm.BringToFront()
            frm.Focus()
        End If
    End Sub

    Private Sub frmHelp_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Clearing the flag here lets start create a fresh window next time; without it start
        ' would try to focus a form that has already closed.
        showing = False
    End Sub

    Private Sub frmHelp_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub tvHelp_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvHelp.AfterSelect
        ' The topic is chosen by the selected node's display text, so a renamed tree node no
        ' longer matches its case and falls to the Else branch.
        Dim node As String = e.Node.Text
        Select Case node
            Case "Getting Start"
                txtHelp.Text = ""
            Case "Controlling"
                txtHelp.Text = ""
            Case "Troubleshooting"
                txtHelp.Text = ""
            Case "Other"
                txtHelp.Text = ""
            Case "BaseForm"
                txtHelp.Text = ""
            Case "AVIControl"
                txtHelp.Text = ""
            Case "About"
                txtHelp.Text = ""
            Case "ChangeFrameRate"
                txtHelp.Text = ""
            Case "ChunkTree"
                txtHelp.Text = ""
            Case "Help"
                txtHelp.Text = ""
            Case "InfoChunk"
                txtHelp.Text = ""
            Case "InsertDropFrameInConstantRatio"
                txtHelp.Text = ""
            Case "InsertDropFrameUsingScriptFile"
                txtHelp.Text = ""
            Case "RemoveDropFrame"
                txtHelp.Text = ""
            Case "ViewAVIHeader"
                txtHelp.Text = ""
            Case Else
                ' Any node text not listed above shows this marker.
                txtHelp.Text = "Error"
        End Select
    End Sub
End Class
