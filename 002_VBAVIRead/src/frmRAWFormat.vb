''' <summary>
''' Dialog that collects a frequency, a channel count and a bit width. After it closes with
''' DialogResult OK, the caller reads freq, nChannel and bits.
''' </summary>
Public Class frmRAWFormat
    Inherits System.Windows.Forms.Form


#Region " Windows Form Designer generated code "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

    Friend freq As Integer
    Friend nChannel As Integer
    Friend bits As Integer

    ''' <summary>
    ''' Non-numeric text throws in CType and shows the same message as a frequency below 1000 or
    ''' fewer than one channel. Either way the dialog stays open, though fields may already hold the
    ''' new values. bits falls back to 32 when no other width is checked.
    ''' </summary>
    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        Try
            freq = CType(Me.txtFrequency.Text, Integer)
            nChannel = CType(Me.txtChannels.Text, Integer)

            If radBit8.Checked Then
                bits = 8
            ElseIf radBit16.Checked Then
                bits = 16
            ElseIf radBit24.Checked Then
                bits = 24
            Else
                bits = 32
            End If
            If (freq < 1000) Or (nChannel < 1) Then
                MessageBox.Show("Input error")
            Else
                Me.DialogResult = DialogResult.OK
            End If
        Catch ex As Exception
            MessageBox.Show("Input error")
        End Try
    End Sub
End Class
