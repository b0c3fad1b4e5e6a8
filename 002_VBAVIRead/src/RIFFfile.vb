''' <summary>
''' Contains data from a File with the RIFF format
''' </summary>
''' <remarks>
'''<para>RIFF chunks: 11 (in parentheses if read and not updated) 
''' 13 in total, duplicates not listed:</para>
''' <example>
''' <para>ISFT       INFO LIST</para>
''' <para>strh       LIST strl</para>
''' <para>indx (00wb)LIST odml    - NYI</para>
''' <para>dmlh (indx)LIST odml    - NYI</para>
''' <para>(00dc)     LIST movi    - error from Ligos own test-file, Mixed lists <c>RIFF{LIST{avi , LIST,movi},...}</c></para>
''' <para>(00wb)     LIST movi    - NYI</para>
''' <para>(00pc)     LIST movi    - NYI</para>
''' <para>idx1       RIFF  avi</para>
''' <para>dmlh       RIFF  avi    - NYI</para>
''' <para>strf       LIST strl</para>
''' <para>fmt     WAVE LIST</para>
''' <para>data    WAVE LIST</para>
''' </example>
''' </remarks>
Public MustInherit Class RIFFFile
    Inherits MyFile


#Region "Class Variables"
    Public chunkList As ArrayList
#End Region

#Region "Constructors"
    ''' <summary>Constructs the list that contains the chunkList.</summary>
    Protected Sub New()

        chunkList = New ArrayList
    End Sub
#End Region

    Public MustOverride Function findChunk(ByVal fccType As String) As IRIFFFormat


    ''' <summary>
    ''' Implemented if we want to view the inner workings of a RIFF-file in a nice and IDE supported way...
    ''' </summary>
    ''' <param name="node">The node we want to add our nodes to..</param>
    Public Sub buildTreeNode(ByVal node As System.Windows.Forms.TreeNode)
        For i As Integer = 0 To chunkList.Count - 1
            parseNodeList(node, CType(chunkList(i), RIFFLIST))
        Next i
    End Sub
    ''' <summary>
    ''' Auxillary function of buildTreeNode() that parses one RIFF and continues
    ''' until no LIST exist in this RIFF
    ''' </summary>
    ''' <param name="parentNode"></param>
    ''' <param name="list"></param>
    Private Sub parseNodeList(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal list As RIFFLIST)
        Dim node As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode(list.getRIFFType + "(" + DataConverter.byte2String(list.getSubType, 0, 4) + ")")
        parentNode.Nodes.Add(node)
        Dim f As IRIFFFormat
        If DataConverter.byte2String(list.getSubType, 0, 4) = "movi" And list.dataList.Count > 10 Then 'hardcode that we want to view the beginning, and the end...
            For i As Integer = 0 To 4
                f = CType(list.dataList(i), IRIFFFormat)
                If f.getRIFFType = "LIST" Then
                    parseNodeList(node, CType(f, RIFFLIST))
                Else
                    node.Nodes.Add(f.getRIFFType)
                End If
            Next i
            node.Nodes.Add("...")
            For i As Integer = list.dataList.Count - 5 To list.dataList.Count - 1
                f = CType(list.dataList(i), IRIFFFormat)
                If f.getRIFFType = "LIST" Then
                    parseNodeList(node, CType(f, RIFFLIST))
                Else
                    node.Nodes.Add(f.getRIFFType)
                End If
            Next i
        Else
            For i As Integer = 0 To list.dataList.Count - 1
                f = CType(list.dataList(i), IRIFFFormat)
                If f.getRIFFType = "LIST" Then
                    parseNodeList(node, CType(f, RIFFLIST))
                Else
                    node.Nodes.Add(f.getRIFFType)
                End If
            Next i
        End If

    End Sub


    Public Function getNodeString(ByVal rootNode As System.Windows.Forms.TreeNode, ByVal node As System.Windows.Forms.TreeNode) As String
        If node.Parent.Text = "LIST(movi)" Then
            Dim list As RIFFLIST = CType(getRootChunk(rootNode, node).findChunk("movi"), RIFFLIST)
            'now we should only give little data...
            If node.Index < 5 Or list.dataList.Count <= 10 Then
                Return CType(list.dataList(node.Index), IRIFFFormat).ToString
            ElseIf node.Index = 5 Then 'dots
                Return list.ToString
            Else
                Return CType(list.dataList(list.dataList.Count - 11 + node.Index), IRIFFFormat).ToString
            End If
        Else
            If findFormat(rootNode, node) Is Nothing Then Return ""
            Return findFormat(rootNode, node).ToString()
        End If
    End Function

    ''' <summary>
    ''' Finds the chunk that is represented as the node <c>node</c> in
    ''' the node <c>rootNode</c>
    ''' </summary>
    ''' <param name="rootNode"></param>
    ''' <param name="node"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function findFormat(ByVal rootNode As System.Windows.Forms.TreeNode, ByVal node As System.Windows.Forms.TreeNode) As IRIFFFormat
        If node Is rootNode Then Return Nothing
        If node.Parent Is rootNode Then
            Return CType(chunkList(node.Index), IRIFFFormat)
        Else
            Dim rif As RIFFLIST = CType(findFormat(rootNode, node.Parent), RIFFLIST)
            If DataConverter.byte2String(rif.subType, 0, 4) = "movi" Then
                If node.Index < 5 Or rif.dataList.Count <= 10 Then
                    Return CType(rif.dataList(node.Index), IRIFFFormat)
                Else
                    Return CType(rif.dataList((rif.dataList.Count - 11) + node.Index), IRIFFFormat)
                End If
            Else
                Return CType(rif.dataList(node.Index), IRIFFFormat)
            End If

        End If

    End Function

    Private Function getRootChunk(ByVal rootnode As System.Windows.Forms.TreeNode, ByVal node As System.Windows.Forms.TreeNode) As RIFFLIST
        If node.Parent Is rootnode Then
            Return CType(chunkList.Item(node.Index), RIFFLIST)
        Else
            Return getRootChunk(rootnode, node.Parent)
        End If

    End Function


End Class
