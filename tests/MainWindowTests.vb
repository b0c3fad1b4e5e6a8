Public Class MainWindowTests
    <Fact>
    Public Sub UnknownFormatIsReported()
        Dim f As String = TestFiles.write("x.bin", New Byte() {1, 2, 3, 4, 5, 6, 7, 8, 9})
        Dim msgs = TestFiles.answerDialogs(Sub() TestFiles.window().testFile(f))
        Assert.Contains(msgs, Function(m) m.Contains("File format not supported"))
    End Sub

End Class
