''' <summary>
''' Window that shows a RIFFFile's chunk structure as a tree. The file builds its nodes under a
''' fixed root, and selecting any node below the root shows the text the file returns for that node.
''' </summary>
Public Class frmChunkTree

    Public Sub New(ByVal theFile As RIFFFile)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.theFile = theFile
        Me.init()

    End Sub

    Private theFile As RIFFFile
    Private rootNode As TreeNode

    Private Sub init()
        rootNode = New TreeNode("The File")
        ' Clearing first leaves the new root as the only top-level node.
        tvChunk.Nodes.Clear()
        tvChunk.Nodes.Add(rootNode)
        theFile.buildTreeNode(rootNode)
    End Sub

    Private Sub tvChunk_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvChunk.AfterSelect
        If e.Node Is rootNode Then
            txtChunk.Text = ""
        Else
            txtChunk.Text = theFile.getNodeString(rootNode, e.Node)
        End If
    End Sub
End Class
