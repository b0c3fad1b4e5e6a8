' Presents a window onto other stream data, and each read comes back with one byte in every 16
' zeroed: the byte at position 1 mod 16 of the underlying data. Slices from getPartialData share
' the wrapped data and keep absolute positions, so the zeroing stays aligned to the underlying
' data rather than to the slice.
Imports System.IO

Friend Class FilteredData
    Implements IStreamData
    Private data As IStreamData
    ''' <summary>
    ''' Start of this window within the wrapped data; zero from the public constructor.
    ''' </summary>
    Private offset As Int64
    Private size As Int64
    Public Sub New(ByVal data As IStreamData)
        Me.data = data
        Me.offset = 0

        Me.size = data.getSize
    End Sub
    Private Sub New(ByVal data As IStreamData, ByVal offset As Int64, ByVal size As Int64)

        Me.data = data
        Me.offset = offset
        Me.size = size
    End Sub
    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Return getRealData(0, size)
    End Function
    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        Dim b() As Byte
        Dim i, l As Int32
        If offset < 0 Then offset = 0
        ' Requests past the window end are shortened to what remains.
        If offset + length > Me.size Then length = Me.size - offset

        b = Me.data.getRealData(offset + Me.offset, length)
        ' making sure in the output data the filtered offset always at zero
        i = 17 - ((offset + Me.offset) And &HF) And &HF
        l = b.Length
        While i < l
            b(i) = 0
            i += &H10
        End While
        Return b
    End Function

    ''' <summary>
    ''' Reads into buff from buffOfst through the filtered read above; returns the number of bytes read.
    ''' </summary>
    Public Function getRealData(ByVal buff() As Byte, ByVal buffOfst As Integer, ByVal fileOfst As Long, ByVal length As Long) As Long Implements IStreamData.getRealData
        If fileOfst < 0 Or fileOfst >= Me.size Then Return 0
        Dim b() As Byte = getRealData(fileOfst, length)
        Array.Copy(b, 0, buff, buffOfst, b.Length)
        Return b.Length
    End Function

    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        If offset < 0 Then offset = 0
        If offset >= Me.size Then Return Nothing
        If offset + length >= Me.size Then length = size - offset
        ' The new window's start is absolute, so this window's own offset is added.
        Return New FilteredData(Me.data, offset + Me.offset, length)
    End Function

    Public Sub saveToFile(ByVal writer As BinaryWriter) Implements IStreamData.saveToFile
        Dim data() As Byte = getRealData()
        writer.Write(data, 0, data.Length)
    End Sub

    Public Function getSize() As Long Implements IStreamData.getSize
        Return size
    End Function
End Class
