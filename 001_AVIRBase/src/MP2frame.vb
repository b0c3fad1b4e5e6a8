''' <summary>
''' Decodes one MPEG audio frame header from 4 bytes, validates it as Layer 2, and computes the
''' frame length, keeping the whole frame as a chunk of the source data. isFrameHeader is the check
''' used while scanning, before the constructor is called.
''' </summary>
Public Class MP2frame
    Public syncword As Integer
    Public ID, layer, protection_bit, bitrate_index, sampling_frequency, padding_bit, private_bit As Byte
    Public mode As Byte
    Public frameLength As Integer
    Public data As IStreamData
    Public Shared ReadOnly bitrateL2() As Integer = New Integer() {0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384}

    Public Sub New(ByVal buffer() As Byte, ByVal data As IStreamData, ByVal offset As Long)
        syncword = DataConverter.readInt16(buffer, 0) And &HF0FF
        ID = (buffer(1) And &H8) \ &H8
        layer = (buffer(1) And &H6) \ &H2
        protection_bit = (buffer(1) And &H1)
        bitrate_index = (buffer(2) And &HF0) \ &H10
        sampling_frequency = (buffer(2) And &HC) \ &H4
        padding_bit = (buffer(2) And &H2) \ &H2
        private_bit = (buffer(2) And &H1)
        mode = (buffer(3) And &HC0) \ &H40

        ' Any field outside the accepted ranges throws, so callers test isFrameHeader first.
        If (syncword <> &HF0FF Or ID = 0 Or layer <> 2 Or bitrate_index = 0 Or bitrate_index >= bitrateL2.Length Or sampling_frequency > 2) Then
            Throw New Exception("Error in file format")
        End If

        ' Example: 44.1 kHz, index 8 (128) and padding 1 give floor(417.96) + 1 = 418 bytes.
        If (sampling_frequency = 0) Then
            frameLength = Math.Floor(144 * bitrateL2(bitrate_index) / 44.1) + padding_bit
        ElseIf (sampling_frequency = 1) Then
            frameLength = (144 * bitrateL2(bitrate_index)) \ 48
        ElseIf (sampling_frequency = 2) Then
            frameLength = (144 * bitrateL2(bitrate_index)) \ 32
        End If
        Me.data = data.getPartialData(offset, frameLength)
    End Sub

    ''' <summary>
    ''' Also rejects bitrate indexes 0 and 15 and sampling codes above 2, so the constructor's table
    ''' lookups stay in range.
    ''' </summary>
    Public Shared Function isFrameHeader(ByVal buffer() As Byte) As Boolean
        Dim bitrateIdx As Integer = (buffer(2) And &HF0) \ &H10
        Dim samplingIdx As Integer = (buffer(2) And &HC) \ &H4
        Return ((DataConverter.readInt16(buffer, 0) And &HFEFF) = &HFCFF) And bitrateIdx > 0 And bitrateIdx < bitrateL2.Length And samplingIdx <= 2
    End Function
End Class
