''' <summary>
''' Edits the fields of a RIFF INFO list through a field combo box and one value text box. The
''' constructor, paste and copy all build new "INFO" lists, copying each RIFFINFO entry, so the
''' caller's list and the clipboard do not share those entries with the working list. oldIndex
''' remembers which field the text box shows; each selection change first writes that text back
''' (add, update or remove) and then loads the new field. OK forces that write-back for the current
''' field.
''' </summary>
Public Class frmInfoChunk

    Public infoList As RIFFLIST
    ''' <summary>
    ''' -1 means no field is loaded yet, so the next selection change has nothing to write back.
    ''' </summary>
    Private oldIndex As Integer
    Public Sub New(ByVal infoList As RIFFLIST)
        MyBase.New()
        InitializeComponent()
        Dim i As Integer = 0
        Me.infoList = New RIFFLIST("INFO")
        If Not infoList Is Nothing Then
            While i < infoList.dataList.Count
                ' RIFFINFO entries are copied through their copy constructor; any other item is
                ' added as the same object.
                Me.infoList.dataList.Add(If(TypeOf infoList.dataList(i) Is RIFFINFO, New RIFFINFO(CType(infoList.dataList(i), RIFFINFO)), infoList.dataList(i)))
                i = i + 1
            End While
        End If
        oldIndex = -1
    End Sub

    Private Sub cboField_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboField.SelectedIndexChanged
        Dim temp As IRIFFFormat
        ' Write back the field that was shown: if it had no chunk and text "abc", a new RIFFINFO
        ' is added; if it had one and the text is empty, the chunk is removed. Empty values are
        ' therefore never stored.
        If oldIndex >= 0 Then
            temp = infoList.findChunk(RIFFINFO.supportedTypes(oldIndex))
            If temp Is Nothing Then
                If txtValue.Text <> "" Then
                    temp = New RIFFINFO(RIFFINFO.supportedTypes(oldIndex), txtValue.Text)
                    infoList.dataList.Add(temp)
                End If
            Else
                If txtValue.Text = "" Then
                    infoList.dataList.Remove(temp)
                Else
                    CType(temp, RIFFINFO).chgString(txtValue.Text)
                End If
            End If
        End If
        ' The combo index selects from supportedTypes, so the combo items (filled from typeName)
        ' must be in the same order.
        temp = infoList.findChunk(RIFFINFO.supportedTypes(cboField.SelectedIndex))
        oldIndex = cboField.SelectedIndex
        If temp Is Nothing Then
            txtValue.Text = ""
            Exit Sub
        End If
        txtValue.Text = CType(temp, RIFFINFO).getString()
    End Sub

    Private Sub frmInfoChunk_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim i As Integer = 0
        cboField.Items.Clear()
        While i < RIFFINFO.typeName.Length
            cboField.Items.Add(RIFFINFO.typeName(i))
            i = i + 1
        End While
        ' After Clear the index is -1, so this raises SelectedIndexChanged with oldIndex -1 and
        ' only loads the first field.
        cboField.SelectedIndex = 0
    End Sub

    Private Sub btnOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOk.Click
        'Call the update change
        Call cboField_SelectedIndexChanged(cboField, Nothing)
    End Sub

    Private Sub btnCopy_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCopy.Click
        'copy all the change into out clip board; a copy, so later edits leave it alone
        Dim copy As New RIFFLIST("INFO")
        For Each item As Object In infoList.dataList
            copy.dataList.Add(If(TypeOf item Is RIFFINFO, New RIFFINFO(CType(item, RIFFINFO)), item))
        Next
        AVIRead.myClipBoard = copy
    End Sub

    Private Sub btnPaste_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPaste.Click
        If AVIRead.myClipBoard Is Nothing Then Return
        Try
            Dim temp As RIFFLIST
            Dim i As Integer = 0
            temp = CType(AVIRead.myClipBoard, RIFFLIST)
            ' Only a list whose subtype is "INFO" is accepted; a clipboard object that is not a
            ' RIFFLIST fails the CType above and reaches the same Catch.
            If DataConverter.byte2String(temp.getSubType(), 0, 4) <> "INFO" Then Throw New Exception("Unknown Clip Board Format")
            Me.infoList = New RIFFLIST("INFO")
            While i < temp.dataList.Count
                Me.infoList.dataList.Add(If(TypeOf temp.dataList(i) Is RIFFINFO, New RIFFINFO(CType(temp.dataList(i), RIFFINFO)), temp.dataList(i)))
                i = i + 1
            End While
            ' Reset so the text still in the box is not written into the pasted list.
            oldIndex = -1
            cboField.SelectedIndex = 0
            ' Setting the index only raises the event if it changed, so this call makes sure the
            ' first field is loaded either way.
            Call cboField_SelectedIndexChanged(Me, Nothing)

        Catch e1 As Exception
            System.Windows.Forms.MessageBox.Show("Cannot paste from clipboard")
        End Try
    End Sub

End Class
