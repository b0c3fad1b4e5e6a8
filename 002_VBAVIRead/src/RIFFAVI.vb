''' <summary>
''' Supporting class for handling RIFF(AVI) in VB
''' </summary>
''' <remarks>
''' chunkType = "RIFF"
''' </remarks>
Public Class RIFFAVI
    Inherits RIFFLIST
#Region "Constructors"
    ''' <summary>
    ''' Constructor setting the chunkType.
    ''' </summary>
    Public Sub New()
        chunkType = "RIFF"
    End Sub
    ''' <summary>
    ''' Constructor reading the RIFF file
    ''' </summary>
    ''' <param name="percent">We can view the progress</param>
    ''' <param name="reader"><c>System.IO.BinaryReader</c></param>
    ''' <param name="length">The length in bytes for this chunk</param>
    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal length As Integer, ByVal fileHandle As Integer)
        MyBase.New(percent, reader, length, fileHandle)
        chunkType = "RIFF"
    End Sub
#End Region

End Class
