''' <summary>
''' Dialog that lists the names of the IAudioFilter objects in the given list and shows the selected
''' filter's description and source and output formats. The constructor keeps the list reference and
''' fills the list box. It then selects the first item, which raises SelectedIndexChanged to display
''' that filter.
''' </summary>
Public Class frmFilterList

    Public Sub New(ByRef filterList As ArrayList)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call
        filters = filterList
        updFilters()
        If Not emptyList Then
            lstFilter.SelectedIndex = 0
        End If
    End Sub

    Private filters As ArrayList
    Private emptyList As Boolean

    Private Sub updFilters()
        lstFilter.Items.Clear()
        Dim i As Integer = 0
        Do While i < filters.Count
            lstFilter.Items.Add(CType(filters(i), IAudioFilter).getName())
            i += 1
        Loop
        ' emptyList stops the constructor and the selection handler from indexing an empty filters
        ' list.
        If i = 0 Then
            emptyList = True
        Else
            emptyList = False
        End If
    End Sub

    Private Sub lstFilter_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstFilter.SelectedIndexChanged
        If Not emptyList Then
            displayInfo(CType(filters(lstFilter.SelectedIndex), IAudioFilter))
        End If
    End Sub

    Private Sub displayInfo(ByVal filter As IAudioFilter)

        txtFilter.Text = filter.getDescription() + vbCrLf + _
        "Source Format" + vbCrLf + _
        filter.getSourceFormat.ToString() + vbCrLf + _
        vbCrLf + _
        "Output Format" + vbCrLf + _
        filter.getOutputFormat.ToString()
    End Sub

End Class
