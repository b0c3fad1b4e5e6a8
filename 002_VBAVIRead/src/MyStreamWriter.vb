' Writes strings to a new file as text lines. In Unicode mode it writes the FF FE byte-order mark
' first, and lines end in 0D 00 0A 00. Otherwise lines end in 0D 0A. DataConverter turns each
' string into bytes for the chosen mode.
Imports System.IO
Public Class MyStreamWriter
    Private writer As BinaryWriter
    Private crlf As Byte()
    Private isUnicode As Boolean
    Public Sub New(ByVal fileName As String, ByVal isUnicode As Boolean)
        Me.isUnicode = isUnicode
        ' The StreamWriter only creates the file; all output goes through the BinaryWriter on its
        ' stream.
        writer = New BinaryWriter(New StreamWriter(fileName).BaseStream)
        If isUnicode Then
            Dim temp(1) As Byte
            temp(0) = &HFF
            temp(1) = &HFE
            writer.Write(temp, 0, 2)
            crlf = New Byte(3) {}
            crlf(0) = &HD
            crlf(1) = &H0
            crlf(2) = &HA
            crlf(3) = &H0

        Else
            crlf = New Byte(1) {}
            crlf(0) = &HD
            crlf(1) = &HA
        End If
    End Sub
    Public Sub write(ByVal value As String)
        Dim bytes As Byte()
        If isUnicode Then
            bytes = DataConverter.uString2Byte(value)
        Else
            bytes = DataConverter.string2Byte(value)
        End If
        writer.Write(bytes, 0, bytes.Length - 1)
    End Sub
    Public Sub writeLine(ByVal value As String)
        Dim bytes As Byte()
        If isUnicode Then
            bytes = DataConverter.uString2Byte(value)
        Else
            bytes = DataConverter.string2Byte(value)
        End If
        writer.Write(bytes, 0, bytes.Length - 1)
        writer.Write(crlf, 0, crlf.Length)
    End Sub
    ''' <summary>
    ''' Writes only the line ending for the chosen mode.
    ''' </summary>
    Public Sub writeLine()
        writer.Write(crlf, 0, crlf.Length)
    End Sub
    Public Sub close()
        writer.Close()
    End Sub
End Class
