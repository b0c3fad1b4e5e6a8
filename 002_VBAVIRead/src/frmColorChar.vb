''' <summary>
''' Dialog for choosing YUV, transfer, coordinate and field-order settings, each held as a combo box
''' index. setInitChar must run first: it sets both the public out fields and the combo selections.
''' Only the OK click copies the selections back into the out fields, so otherwise the caller reads
''' the initial values.
''' </summary>
Public Class frmColorChar
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public Sub setInitChar(ByVal yuv As Integer, ByVal transfer As Integer, ByVal coord As Integer, ByVal fieldOrder As Integer)
        Me.outYUV = yuv
        Me.cboYUV.SelectedIndex = yuv
        Me.outTransfer = transfer
        Me.cboTransfer.SelectedIndex = transfer
        Me.outCoord = coord
        Me.cboCoord.SelectedIndex = coord
        Me.outFO = fieldOrder
        Me.cboFieldOrder.SelectedIndex = fieldOrder
    End Sub

    Public outYUV, outTransfer, outCoord, outFO As Integer
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Me.outYUV = Me.cboYUV.SelectedIndex
        Me.outTransfer = Me.cboTransfer.SelectedIndex
        Me.outCoord = Me.cboCoord.SelectedIndex
        Me.outFO = Me.cboFieldOrder.SelectedIndex
    End Sub
End Class
