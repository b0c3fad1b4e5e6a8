''' <summary>
''' Decodes a video stream with its Video for Windows codec (MSVFW32, see VFW32) and converts each
''' picture into the caller's MYPIXEL buffer through ColorSpace. The codec is opened at the first
''' decode, not when the decoder is made. The frame list is read from the stream at each call,
''' because edits replace VideoStream.VideoFrames. The navigation calls return False when they
''' decoded a picture into mypix and True when they did not.
''' </summary>
Public Class VFWDecompressor
    Implements IVideoDecoder

    Private stream As VideoStream
    Private cs As ColorSpace
    ''' <summary>
    ''' Handle of the open codec; 0 while it is not open or when it could not be opened.
    ''' </summary>
    Private hic As Integer
    ''' <summary>
    ''' Set once opening the codec was tried, so a missing codec is not looked for at every frame.
    ''' </summary>
    Private tried As Boolean
    Private inFormat() As Byte
    Private outFormat() As Byte
    Private outBits() As Byte
    ''' <summary>
    ''' The output format the codec accepted: BI_YV12, BI_YUY2 or BI_RGB (24 bits).
    ''' </summary>
    Private outType As Integer
    ''' <summary>
    ''' The frame the viewer is on: 0 before the first decode.
    ''' </summary>
    Private current As Integer
    Private started As Boolean
    ''' <summary>
    ''' The last frame given to the codec (-1 for none) and its object, so decoding goes on from it
    ''' only while the frame list still holds it there.
    ''' </summary>
    Private lastDecoded As Integer
    Private lastFrame As Object

    Public Sub New(ByVal stream As VideoStream, ByVal cs As ColorSpace)
        Me.stream = stream
        Me.cs = cs
        current = 0
        lastDecoded = -1
    End Sub

    ''' <summary>
    ''' Opens the codec named by the stream header's handler and picks the first output format it
    ''' takes: YV12, YUY2, then 24-bit RGB. Returns False when there is no codec.
    ''' </summary>
    Private Function openCodec() As Boolean
        If Not tried Then
            tried = True
            Try
                hic = VFW32.ICOpen(VFW32.ICTYPE_VIDEO, DataConverter.readInt32(stream.stmHeader.fccType, 0), VFW32.ICMODE_DECOMPRESS)
            Catch ex As DllNotFoundException
                ' No Video for Windows on this host: nothing can be decoded.
                hic = 0
            End Try
            If hic = 0 Then Return False

            ' The input format is the stream's BITMAPINFOHEADER with any extra format bytes.
            inFormat = stream.bmpInfoHdr.getBytes()
            If stream.otherFooter IsNot Nothing Then
                Dim hdrSize As Integer = inFormat.Length
                ReDim Preserve inFormat(hdrSize + stream.otherFooter.Length - 1)
                Array.Copy(stream.otherFooter, 0, inFormat, hdrSize, stream.otherFooter.Length)
            End If

            Dim width As Integer = stream.bmpInfoHdr.biWidth, height As Integer = Math.Abs(stream.bmpInfoHdr.biHeight)
            Dim types() As Integer = {VFW32.BI_YV12, VFW32.BI_YUY2, VFW32.BI_RGB}
            Dim bits() As Integer = {12, 16, 24}
            For i As Integer = 0 To types.Length - 1
                ' A 40-byte BITMAPINFOHEADER; RGB rows are padded to 4 bytes.
                ReDim outFormat(39)
                DataConverter.writeInt32(outFormat, 0, 40)
                DataConverter.writeInt32(outFormat, 4, width)
                DataConverter.writeInt32(outFormat, 8, height)
                DataConverter.writeInt16(outFormat, 12, 1)
                DataConverter.writeInt16(outFormat, 14, bits(i))
                DataConverter.writeInt32(outFormat, 16, types(i))
                DataConverter.writeInt32(outFormat, 20, ((width * bits(i) + 31) \ 32) * 4 * height)
                If VFW32.ICSendMessage(hic, VFW32.ICM_DECOMPRESS_QUERY, inFormat, outFormat) = VFW32.ICERR_OK Then
                    If VFW32.ICDecompressBegin(hic, inFormat, outFormat) = VFW32.ICERR_OK Then
                        outType = types(i)
                        ReDim outBits(DataConverter.readInt32(outFormat, 20) - 1)
                        Return True
                    End If
                End If
            Next
            VFW32.ICClose(hic)
            hic = 0
        End If
        Return hic <> 0
    End Function

    Private Function decode(ByVal frame As IVideoFrame, ByVal toShow As Boolean) As Boolean
        Dim flags As Integer = 0
        If Not frame.isKeyFrame Then flags = flags Or VFW32.ICDECOMPRESS_NOTKEYFRAME
        ' Frames decoded only to reach the wanted one need not be drawn.
        If Not toShow Then flags = flags Or VFW32.ICDECOMPRESS_HURRYUP
        Dim data() As Byte = frame.getFrameData.getRealData()
        ' biSizeImage of the input format is the size of this frame's data.
        DataConverter.writeInt32(inFormat, 20, data.Length)
        Return VFW32.ICDecompress(hic, flags, inFormat, data, outFormat, outBits) >= VFW32.ICERR_OK
    End Function

    Function seekToFrame(ByVal frameNum As Integer, ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.seekToFrame
        Dim frames As ArrayList = stream.VideoFrames
        If frameNum < 0 Or frameNum >= frames.Count Then Return True
        current = frameNum
        started = True
        If Not openCodec() Then Return True

        ' A zero-size (drop) frame keeps the last picture, that of the last frame with data.
        Dim target As Integer = frameNum
        While target >= 0 AndAlso CType(frames(target), IVideoFrame).getFrameDataSize = 0
            target -= 1
        End While
        If target < 0 Then Return True

        ' Decoding starts at the key frame at or before the target, or goes on after the last
        ' decoded frame when no key frame lies between.
        Dim start As Integer = target
        While start > 0 AndAlso Not CType(frames(start), IVideoFrame).isKeyFrame
            start -= 1
        End While
        If lastDecoded >= start And lastDecoded <= target AndAlso frames(lastDecoded) Is lastFrame Then start = lastDecoded + 1

        For i As Integer = start To target
            If CType(frames(i), IVideoFrame).getFrameDataSize <> 0 Then
                If Not decode(CType(frames(i), IVideoFrame), i = target) Then
                    lastDecoded = -1
                    Return True
                End If
                lastDecoded = i
                lastFrame = frames(i)
            End If
        Next i

        Dim width As Integer = stream.bmpInfoHdr.biWidth, height As Integer = Math.Abs(stream.bmpInfoHdr.biHeight)
        Select Case outType
            Case VFW32.BI_YV12
                cs.yv12mypix(outBits, mypix, width, height)
            Case VFW32.BI_YUY2
                cs.yuy2mypix(outBits, mypix, width, height)
            Case Else
                cs.rgbmypix(outBits, mypix, width, height)
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Before the first decode this is the first frame.
    ''' </summary>
    Function getNextFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getNextFrame
        If started Then Return seekToFrame(current + 1, mypix)
        Return seekToFrame(0, mypix)
    End Function

    Function getFirstFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getFirstFrame
        Return seekToFrame(0, mypix)
    End Function

    Function getNextKeyFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getNextKeyFrame
        Dim frames As ArrayList = stream.VideoFrames
        For i As Integer = current + 1 To frames.Count - 1
            If CType(frames(i), IVideoFrame).isKeyFrame Then Return seekToFrame(i, mypix)
        Next i
        Return True
    End Function

    Function getPrevKeyFrame(ByVal mypix() As Byte) As Boolean Implements IVideoDecoder.getPrevKeyFrame
        Dim frames As ArrayList = stream.VideoFrames
        For i As Integer = Math.Min(current, frames.Count) - 1 To 0 Step -1
            If CType(frames(i), IVideoFrame).isKeyFrame Then Return seekToFrame(i, mypix)
        Next i
        Return True
    End Function

    Function getCurrentFrameNumber() As Integer Implements IVideoDecoder.getCurrentFrameNumber
        Return current
    End Function

    Sub close() Implements IVideoDecoder.close
        If hic <> 0 Then
            VFW32.ICDecompressEnd(hic)
            VFW32.ICClose(hic)
            hic = 0
        End If
    End Sub
End Class
