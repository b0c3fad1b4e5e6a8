''' <summary>
''' Decodes the bit fields of a DTS frame header from the first 11 bytes of a buffer and keeps a
''' slice of the stream that covers the whole frame.
''' </summary>
Public Class DTSsyncframe
    Public nblks As Integer
    Public fsize As Integer
    Public amode As Byte
    Public sfreq As Byte
    Public rate As Byte
    Public ext_audio_id As Byte
    Public ext_audio As Byte
    Public lff As Byte
    Public data As IStreamData

    Public Sub New(ByVal buffer() As Byte, ByVal data As IStreamData, ByVal offset As Long)
        If DataConverter.readInt32(buffer, 0) <> &H180FE7F Then
            Throw New Exception("Error in file format")
        End If
        If (buffer(4) And &HFC) <> &HFC Then Throw New Exception("Error in file format")

        ' Fields straddle byte boundaries, so each one masks its bits and shifts with integer
        ' division; the trailing numbers are field widths in bits. Example: with bit 0 of
        ' buffer(4) clear, buffer(5) = &H3C, buffer(6) = &H7D and buffer(7) = &HC0 give nblks = 15
        ' and fsize = 0 + 2000 + 12 = 2012.
        nblks = (buffer(4) And 1) * 64 + (buffer(5) \ 4) ' 7
        fsize = (buffer(5) And 3) * 4096 + buffer(6) * 16 + ((buffer(7) And &HF0) \ 16) ' 14
        amode = CByte((buffer(7) And &HF) * 4 + ((buffer(8) And &HC0) \ 64)) ' 6
        sfreq = CByte(((buffer(8) And &H3C) \ 4)) ' 4
        rate = CByte(((buffer(8) And &H3) * 8 + ((buffer(9) And &HE0) \ 32))) ' 5
        ext_audio_id = CByte((buffer(10) And &HE0) \ 32) ' 3
        ext_audio = CByte((buffer(10) And &H10) \ &H10) ' 1
        lff = CByte((buffer(10) And &H6) \ 2) ' 2
        ' fsize holds one less than the frame length, so the slice is fsize + 1 bytes starting at
        ' the sync word.
        Me.data = data.getPartialData(offset, fsize + 1)
    End Sub


    Public Shared Function isDTSFrame(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.readInt32(buffer, offset) = &H180FE7F And (buffer(offset + 4) And &HFC) = &HFC
    End Function
End Class
