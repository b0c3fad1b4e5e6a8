Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Drawing
Class BMPFile
    Implements IFileHandler

    Public Sub addFilter(ByVal mfd As IFileBrowser) Implements IFileHandler.addFilter
        mfd.addFilter("Windows Bitmap File", "*.BMP")
    End Sub

    Public Function handleData(ByVal name As String, ByVal data As IStreamData, ByVal percent As IProgressionViewer) As IFile Implements IFileHandler.handleData
        Dim buf(53) As Byte
        data.getRealData(buf, 0, 0, 54)
        If Not DataConverter.byte2String(buf, 0, 2) = "BM" Then Return Nothing
        If Not DataConverter.readInt32(buf, 2) = data.getSize Then Return Nothing
        If Not DataConverter.readInt32(buf, 6) = 0 Then Return Nothing
        Dim offset As Integer, compression As Integer
        offset = DataConverter.readInt32(buf, 10)
        If Not DataConverter.readInt32(buf, 14) = 40 Then Return Nothing
        Dim width, height, bit As Integer
        width = DataConverter.readInt32(buf, 18)
        height = DataConverter.readInt32(buf, 22)
        If Not DataConverter.readInt16(buf, 26) = 1 Then Return Nothing
        bit = DataConverter.readInt16(buf, 28)
        compression = DataConverter.readInt32(buf, 30)
        If Not compression = VFW32.BI_RGB Then Return Nothing
        If width <= 0 OrElse height <= 0 OrElse offset < 0 Then Return Nothing
        Dim pixelBytes As Double = Math.Floor(CDbl(width) * CDbl(height) * CDbl(Math.Max(bit, 1)) / 8.0)
        If CDbl(offset) + pixelBytes > CDbl(data.getSize) Then Return Nothing
        Dim p As New Bitmap(width, height, PixelFormat.Format32bppArgb)
        Dim img As BitmapData
        If bit = 32 Then
            ' The fourth byte of a BI_RGB pixel is unused, not alpha.
            p = New Bitmap(width, height, PixelFormat.Format32bppRgb)
            img = p.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppRgb)
            copyRows(data, offset, img, width * 4)
            p.UnlockBits(img)
            p.RotateFlip(RotateFlipType.RotateNoneFlipY)
        ElseIf bit = 24 Then
            img = p.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format24bppRgb)
            copyRows(data, offset, img, width * 3)
            p.UnlockBits(img)
            p.RotateFlip(RotateFlipType.RotateNoneFlipY)
        ElseIf bit = 16 Then
            ' BI_RGB 16-bit pixels are 5-5-5. libgdiplus locks no 16-bit format, so they are widened to
            ' the bitmap's own 32 bits.
            img = p.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format32bppArgb)
            copyRows(data, offset, img, width * 2, True)
            p.UnlockBits(img)
            p.RotateFlip(RotateFlipType.RotateNoneFlipY)
        ElseIf bit = 8 Then
            p = New Bitmap(width, height, PixelFormat.Format8bppIndexed)
            img = p.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format8bppIndexed)
            copyRows(data, offset, img, width)
            p.UnlockBits(img)
            readPalette(data, p, 256)
            p.RotateFlip(RotateFlipType.RotateNoneFlipY)
        ElseIf bit = 4 Then
            p = New Bitmap(width, height, PixelFormat.Format4bppIndexed)
            img = p.LockBits(New Rectangle(0, 0, width, height), ImageLockMode.WriteOnly, PixelFormat.Format4bppIndexed)
            copyRows(data, offset, img, (width + 1) \ 2)
            p.UnlockBits(img)
            readPalette(data, p, 16)
            p.RotateFlip(RotateFlipType.RotateNoneFlipY)
        End If
        Return New ImageFile(name, p)
    End Function

    ''' <summary>
    ''' Copies the rows as stored, bottom-up and each padded to 4 bytes, into the locked rows, which
    ''' have the bitmap's own stride. With from555, each row of 5-5-5 pixels is widened first.
    ''' </summary>
    Private Sub copyRows(ByVal data As IStreamData, ByVal offset As Integer, ByVal img As BitmapData, ByVal rowBytes As Integer, Optional ByVal from555 As Boolean = False)
        Dim b(rowBytes - 1) As Byte
        For y As Integer = 0 To img.Height - 1
            data.getRealData(b, 0, offset + CLng(y) * (((rowBytes + 3) \ 4) * 4), rowBytes)
            Dim row() As Byte = If(from555, widen555(b), b)
            Marshal.Copy(row, 0, New IntPtr(img.Scan0.ToInt64 + CLng(y) * img.Stride), row.Length)
        Next
    End Sub

    ''' <summary>
    ''' 16-bit pixels (blue in the low 5 bits, then green and red) as opaque 32-bit ones (blue,
    ''' green, red, alpha), each colour widened from 0-31 to 0-255.
    ''' </summary>
    Private Function widen555(ByVal b() As Byte) As Byte()
        Dim px(b.Length * 2 - 1) As Byte
        For i As Integer = 0 To b.Length \ 2 - 1
            Dim v As Integer = DataConverter.readUInt16(b, i * 2)
            px(i * 4) = CByte((v And 31) * 255 \ 31)
            px(i * 4 + 1) = CByte(((v >> 5) And 31) * 255 \ 31)
            px(i * 4 + 2) = CByte(((v >> 10) And 31) * 255 \ 31)
            px(i * 4 + 3) = 255
        Next
        Return px
    End Function

    ''' <summary>
    ''' Reads the count palette entries (blue, green, red, unused) that follow the 54 bytes of headers.
    ''' </summary>
    Private Sub readPalette(ByVal data As IStreamData, ByVal p As Bitmap, ByVal count As Integer)
        Dim b() As Byte = New Byte(count * 4 - 1) {}
        data.getRealData(b, 0, 54, b.Length)
        Dim x As Integer = count
        Dim pal As ColorPalette = p.Palette
        While x > 0
            x -= 1
            pal.Entries(x) = Color.FromArgb(b(x * 4 + 2), b(x * 4 + 1), b(x * 4))
        End While
        p.Palette = pal
    End Sub
End Class
