Class AVIRead
    Public Shared myClipBoard As Object
    Public Shared ReadOnly versionText As String = "0.926"
    Public Shared percent As IProgressionViewer
    <STAThread()> Shared Sub main(ByVal args() As String)
        Dim window As New BaseForm()
        percent = window 'For faster saving (no need to do a type cast at runtime)
        window.Show() 'for showing the taskBarButton...does anyone know a better solution?

        If args.Length > 0 Then
            ' Each command-line argument goes to testFile in order, before Application.Run starts
            ' the message loop.
            For Each s As String In args
                window.testFile(s)
            Next
        End If

        Application.Run(window)
    End Sub

End Class
