''' <summary>
''' Header fields of one AC-3 sync frame plus a slice of the frame's bytes.
''' </summary>
Public Class AC3syncframe
    Public fscod, frmsizecod, acmod As Byte
    Public lfeon As Boolean
    Public data As IStreamData
    ''' <summary>
    ''' Indexed by frmsizecod \ 2, in kbit/s, as AC3File.bitrate.
    ''' </summary>
    Public Shared ReadOnly bitrate() As Integer = AC3File.bitrate

    Public Sub New(ByVal buffer() As Byte, ByVal data As IStreamData, ByVal offset As Long)
        If Not isAC3Frame(buffer, 0) Then
            Throw New Exception("Error in file format")
        End If
        fscod = (buffer(4) And &HC0) \ &H40
        frmsizecod = (buffer(4) And &H3F)
        acmod = (buffer(6) And &HE0) \ &H20
        ' The LFE bit moves with acmod, as in AC3File.handleData.
        Select Case acmod
            Case 0, 1
                lfeon = (buffer(6) And &H10) <> 0
            Case 2, 3, 4, 6
                lfeon = (buffer(6) And &H4) <> 0
            Case 5, 7
                lfeon = (buffer(6) And &H1) <> 0
        End Select
        If fscod = 0 Then
            Me.data = data.getPartialData(offset, AC3File.frameSize48(frmsizecod) * 2)
        ElseIf fscod = 1 Then
            Me.data = data.getPartialData(offset, AC3File.frameSize44(frmsizecod) * 2)
        Else
            Me.data = data.getPartialData(offset, AC3File.frameSize32(frmsizecod) * 2)
        End If
    End Sub

    ''' <summary>
    ''' Needs 5 readable bytes from offset. The same test AC3File.handleData applies.
    ''' </summary>
    Public Shared Function isAC3Frame(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.readInt16(buffer, offset) = &H770B AndAlso (buffer(offset + 4) And &HC0) <> &HC0 AndAlso (buffer(offset + 4) And &H3F) < AC3File.frameSize48.Length
    End Function
End Class
