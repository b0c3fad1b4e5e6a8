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
    ' TEMPORARY placeholder (issue 3 writes it)
    Public Sub exportScriptFile120(ByVal writer As IO.StreamWriter)
    End Sub
End Class
