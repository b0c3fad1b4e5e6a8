Imports System
Imports System.Collections

Public Class VideoStream
    Public VideoFrames As New ArrayList
    Public bmpInfoHdr As BITMAPINFOHEADER
    Public stmHeader As RIFFstrh
    Public name As String
    Public otherFooter() As Byte
    ''' <summary>
    ''' The pixel aspect ratio header (the program's RIFFvpar), Nothing when the stream has none.
    ''' </summary>
    Public par As Object
    ''' <summary>
    ''' Being private, this forces callers to build a stream from a header and footer.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByVal streamHeader As RIFFstrh, ByVal streamFooter As RIFFstrfvids)
        Me.New()
        Me.bmpInfoHdr = streamFooter.bmpInfoHdr
        Me.stmHeader = streamHeader
        Me.otherFooter = streamFooter.others
    End Sub
    ''' <summary>
    ''' Writes the 120000/1001 layout (real frames and the zero-size drops after each) as .ASC
    ''' lines: a line where the number of drops after a real frame changes, with output frame =
    ''' the real frame's number and source frame = its slot / 2 in half frames ("a" even, "b"
    ''' odd). The insert routines pad the frame before a line up to that line's slot, so a run of
    ''' frames needs only its first line. A frame on an odd slot takes "10010", whose extra drop
    ''' before the frame puts it there. Sequences: 2k+1 drops "1" and k "0"; 2m drops "1", m-1
    ''' "0", "1", m "0"; no drop "1 0". Frames before the first drop need no line, as the insert
    ''' routines put no drop before the first line.
    ''' </summary>
    Public Sub exportScriptFile120(ByVal writer As IO.StreamWriter)
        Dim slots As New ArrayList, drops As New ArrayList
        Dim i, first, slot, count, half As Integer
        Dim sequence As String
        For i = 0 To VideoFrames.Count - 1
            If CType(VideoFrames(i), IVideoFrame).getFrameDataSize <> 0 Then
                slots.Add(i) : drops.Add(0)
            ElseIf drops.Count > 0 Then
                drops(drops.Count - 1) = CInt(drops(drops.Count - 1)) + 1
            End If
        Next
        i = 0
        While i < drops.Count AndAlso CInt(drops(i)) = 0
            i += 1
        End While
        While i < drops.Count
            first = i : slot = CInt(slots(first)) : count = CInt(drops(first))
            If count = 4 And (slot Mod 2 = 1 Or slot = 0) Then
                sequence = "10010"
            ElseIf count = 0 Then
                sequence = "1 0"
            ElseIf count Mod 2 = 1 Then
                sequence = "1" & New String("0"c, count \ 2)
            Else
                sequence = "1" & New String("0"c, count \ 2 - 1) & "1" & New String("0"c, count \ 2)
            End If
            half = slot \ 2
            writer.WriteLine((half \ 2).ToString & If(half Mod 2 = 1, "b", "a") & ControlChars.Tab & sequence & ControlChars.Tab & first.ToString)
            ' The run goes on while its frames have the run's count of drops; its last frame may
            ' have any count, made by the padding up to the next line, but the stream's last
            ' frame has no next line and keeps the run only with the run's count.
            i += 1
            While i < drops.Count - 1 AndAlso CInt(drops(i)) = count
                i += 1
            End While
            If i < drops.Count - 1 OrElse (i = drops.Count - 1 AndAlso CInt(drops(i)) = count) Then i += 1
        End While
    End Sub
End Class
