''' <summary>
''' Header fields of one MPEG audio Layer II frame, plus the frame's bytes as a partial view of the
''' source.
''' </summary>
Public Class MP2frame
    'I'm only trying to parse MP2 Layer II files now...
    Public syncword As Integer '0xFFFx
    Public ID As Byte
    Public layer As Byte 'Layer
    Public protection_bit As Byte
    Public bitrate_index As Byte
    Public sampling_frequency As Byte
    Public padding_bit As Byte
    Public private_bit As Byte 'ignore
    Public mode As Byte
    Public frameLength As Integer
    Public data As IStreamData
    Public Shared ReadOnly bitrateL2() As Integer = New Integer() {0, 32, 48, 56, 64, 80, 96, 112, 128, 160, 192, 224, 256, 320, 384}
    Public Sub New(ByVal buffer() As Byte, ByVal data As IStreamData, ByVal offset As Long)
        syncword = DataConverter.readInt16(buffer, 0) And &HF0FF

        ID = (buffer(1) And &H8) \ 8
        layer = (buffer(1) And &H6) \ 2
        protection_bit = (buffer(1) And &H1)
        ' \ shifts the field down, so byte &H94 gives bitrate index 9 (160 kbps) and
        ' sampling_frequency 1.
        bitrate_index = (buffer(2) And &HF0) \ 16
        sampling_frequency = (buffer(2) And &HC) \ 4
        padding_bit = (buffer(2) And &H2) \ 2
        private_bit = (buffer(2) And &H1)
        mode = (buffer(3) And &HC0) \ 64

        ' Throws unless the sync bits match, ID is 1 and the layer field is 2, which is Layer II
        ' in the header coding.
        If Not (syncword = &HF0FF) Or _
             ID = 0 Or _
             layer <> 2 Then Throw New Exception("Error in file format")

        'Formel for bytes per frame is 144*bitrate/sampling_frequency+padding
        'bitrate is in bits/second; sampling_frequency is in samples/second;
        'So 144*bitrate/sampling_frequency gives the average bits between
        'every frame. bitrate/sampling_frequency can be reduced to 1/8 bytes/sample,
        'so it can be reduced to bytes again(144 is a bit awkward, but it's true).
        If sampling_frequency = 0 Then
            ' At 128 kbps, 144 * 128 / 44.1 = 417.96, floored to 417, plus padding. Only this
            ' branch adds padding_bit.
            frameLength = Math.Floor(144 * bitrateL2(bitrate_index) / 44.1) + padding_bit
        ElseIf sampling_frequency = 1 Then
            frameLength = (144 * bitrateL2(bitrate_index)) \ 48
        ElseIf sampling_frequency = 2 Then
            frameLength = (144 * bitrateL2(bitrate_index)) \ 32
        End If

        ' MP2File advances by this view's size, so frameLength sets where the next header is
        ' looked for.
        Me.data = data.getPartialData(offset, frameLength)
    End Sub
    Public Shared Function isFrameHeader(ByVal buffer() As Byte) As Boolean
        isFrameHeader = ((DataConverter.readInt16(buffer, 0) And &HFEFF) = &HFCFF)
    End Function
End Class
