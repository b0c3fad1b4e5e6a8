' Writes a plain-text log without letting I/O errors reach the caller. Either constructor opens a
' StreamWriter and writes a start banner. If opening fails the writer stays Nothing, and every
' later write, writeLine, writeBuffer or viewErrorMessage call then does nothing. close releases
' the writer and sets it to Nothing, so calls made after close are ignored in the same way.
Imports System
Imports System.IO
Public Class LogFile
    Private theFile As StreamWriter

    Public Sub New(ByVal fileName As String)
        Try
            theFile = New StreamWriter(fileName)
            startMessage()
        Catch e As Exception
            theFile = Nothing
        End Try
    End Sub

    'Create a new log file with the name prefix+xxxx.log, xxxx = number
    'Parameter numberOfDigits indicate how many digit the xxxx is.
    'Example: if most recent log file is test0005.log, and numberOfDigits of new file is 4,
    '   this function will create test0006.log
    Public Sub New(ByVal prefix As String, ByVal numberOfDigits As Integer)
        ' The number format is a run of zeros numberOfDigits long, clamped to 1..8. With 4 digits,
        ' index 6 becomes "0006", and indexes too large for the width simply print wider.
        Dim format As String
        If (numberOfDigits <= 0) Then
            format = "0"
        ElseIf (numberOfDigits > 8) Then
            format = "00000000"
        Else
            format = ""
            Dim i As Integer
            For i = 1 To numberOfDigits
                format &= "0"
            Next
        End If
        ' Scanning starts at 1 and takes the first number that has no existing file, so a gap such
        ' as a missing test0002.log is filled before higher numbers are used.
        Dim index As Integer = 1
        Dim ok As Boolean = False
        Do While Not ok
            If File.Exists(prefix & index.ToString(format) & ".log") Then
                index += 1
            Else
                ok = True
                Try
                    theFile = New StreamWriter(prefix & index.ToString(format) & ".log")
                    startMessage()
                Catch e As Exception
                    ' ok is already True at this point, so a failed open ends the loop with
                    ' logging disabled instead of trying the next number.
                    theFile = Nothing
                    index += 1
                End Try
            End If
        Loop
    End Sub

    Private Sub startMessage()
        writeLine("Start logging")
        writeLine("Now is " & FormatDateTime(DateTime.Now, DateFormat.ShortDate) & " " & FormatDateTime(DateTime.Now, DateFormat.LongTime))
    End Sub

    ' Write value as a line to theFile
    Public Sub writeLine(ByVal value As String)
        If Not theFile Is Nothing Then
            Try
                theFile.WriteLine(value)
            Catch e As exception
            End Try
        End If
    End Sub

    ' Close theFile
    Public Sub close()
        If Not theFile Is Nothing Then
            Try
                theFile.Close()
                theFile = Nothing
            Catch e As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exception.ToString adds the exception type and stack trace to the message, so the third line
    ''' carries the most detail.
    ''' </summary>
    Public Sub viewErrorMessage(ByVal e As Exception)
        writeLine("Message = " & e.Message)
        writeLine("Source = " & e.Source)
        writeLine("Error String = " & e.ToString)
    End Sub

    Public Sub write(ByVal value As String)
        If Not theFile Is Nothing Then
            Try
                theFile.Write(value)
            Catch e As Exception
            End Try
        End If
    End Sub

    Public Sub writeBuffer(ByVal value As Byte())
        Dim i As Integer
        For i = 0 To value.Length - 1
            ' Hex gives no leading zero, so &H0A prints as "A". A line break follows every tenth
            ' byte, and one more ends the dump.
            write(Hex(value(i)) & " ")
            If (i Mod 10 = 9) Then
                writeLine("")
            End If
        Next
        writeLine("")
    End Sub

    Public Sub writeBuffer(ByVal value As Boolean())
        Dim i As Integer
        ' The booleans are converted to bytes first and then printed in the same ten-per-line
        ' layout, with the loop count taken from value.Length.
        Dim b() As Byte = DataConverter.boolean2Byte(value)
        For i = 0 To value.Length - 1
            write(Hex(b(i)) & " ")
            If (i Mod 10 = 9) Then
                writeLine("")
            End If
        Next
        writeLine("")
    End Sub

End Class
