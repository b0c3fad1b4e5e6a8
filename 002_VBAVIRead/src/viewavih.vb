''' <summary>
''' Read-only dialog for one RIFFavih header, given only at construction.
''' </summary>
Public Class Viewavih

    'Constructor for this form. We initialize the form and poplulate it
    'With data.
    Public Sub New(ByVal value As RIFFavih)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        data = value
        ' Must run after InitializeComponent, which creates the labels, and after data is set;
        ' the labels are filled once here and never refreshed.
        Me.updData()
        'Add any initialization after the InitializeComponent() call

    End Sub

    Private data As RIFFavih

    Private Sub Viewavih_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

    End Sub
    'Jsut in case - nothing ever happens
    'The calling form appears to handle the closing of this guy
    Private Sub Viewavih_Closed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Closed
    End Sub

    'Function that updates the data data, onto the Form
    Private Sub updData()

        lbldwMicroSecPerFrame.Text = data.dwMicroSecPerFrame.ToString
        lbldwMaxBytePerSec.Text = data.dwMaxBytePerSec.ToString
        lbldwPaddingGranularity.Text = data.dwPaddingGranularity.ToString()
        ' CInt throws OverflowException for a dwFlags value outside the Integer range.
        lbldwFlags.Text = DataConverter.binaryOut(CInt(data.dwFlags))
        lbldwTotalFrames.Text = data.dwTotalFrames.ToString()
        lbldwInitialFrames.Text = data.dwInitialFrames.ToString()
        lbldwStream.Text = data.dwStream.ToString()
        lbldwSuggestedBufferSize.Text = data.dwSuggestedBufferSize.ToString()
        lbldwWidth.Text = data.dwWidth.ToString()
        lbldwHeight.Text = data.dwHeight.ToString()
    End Sub

End Class
