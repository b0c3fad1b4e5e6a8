' Exposes a byte range of a shared BinaryReader's stream, starting at offset and size bytes long,
' as IStreamData. Each read seeks the underlying stream before reading, so several windows can
' share one reader and the position left by an earlier call does not matter. getPartialData nests
' windows by adding its offset to this one's, and saveToFile copies the window out in fixed-size
' chunks.
Option Strict Off
Option Explicit On 
Imports System.IO

Public Class FileData
    Implements IStreamData

    Private size As Long
    Private reader As BinaryReader
    Private Const bufferSize As Integer = 16384
    ''' <summary>
    ''' Absolute stream position of the window's first byte; every window-relative offset is added
    ''' to it.
    ''' </summary>
    Public offset As Long
    Sub New(ByVal reader As BinaryReader, ByVal filePos As Long, ByVal length As Long)
        size = length
        Me.reader = reader
        Me.offset = filePos
    End Sub

    Sub New(ByVal name As String, ByVal reader As BinaryReader, ByVal filePos As Long, ByVal length As Long)
        Me.New(reader, filePos, length)
    End Sub

    Public Function getSize() As Long Implements IStreamData.getSize
        Return size
    End Function

    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Dim output(0 To size - 1) As Byte
        reader.BaseStream.Seek(offset, SeekOrigin.Begin)
        reader.Read(output, 0, CInt(size))
        Return output
    End Function

    ''' <summary>
    ''' Offsets here are relative to the window, but unlike the buffer overload this one does not
    ''' clamp length to the window's end.
    ''' </summary>
    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        Dim output(0 To DataConverter.uInt2Int(length) - 1) As Byte
        reader.BaseStream.Seek(offset + Me.offset, SeekOrigin.Begin)
        reader.Read(output, 0, DataConverter.uInt2Int(length))
        Return output
    End Function

    ''' <summary>
    ''' Reads into buff from buffOfst, clamped to this window; returns the number of bytes read.
    ''' </summary>
    Public Function getRealData(ByVal buff() As Byte, ByVal buffOfst As Integer, ByVal fileOfst As Long, ByVal length As Long) As Long Implements IStreamData.getRealData
        If fileOfst < 0 Or fileOfst >= size Then Return 0
        ' Example: size 100, fileOfst 90, length 20 gives length 10; fileOfst 100 or -1 returns 0
        ' above.
        If fileOfst + length > size Then length = size - fileOfst
        reader.BaseStream.Seek(fileOfst + Me.offset, SeekOrigin.Begin)
        Return reader.Read(buff, buffOfst, CInt(length))
    End Function

    Public Sub saveToFile(ByVal writer As BinaryWriter) Implements IStreamData.saveToFile
        Dim buf(0 To bufferSize - 1) As Byte
        Dim tsize As Long = size
        Try
            reader.BaseStream.Seek(offset, SeekOrigin.Begin)
        Catch ex As Exception
            MessageBox.Show("Error in seeking")
        End Try

        ' Example: size 40000 copies two full 16384-byte chunks and a 7232-byte tail; a size of
        ' exactly 16384 goes through the tail branch instead.
        Do While tsize > bufferSize
            reader.Read(buf, 0, bufferSize)
            writer.Write(buf, 0, bufferSize)
            tsize = tsize - bufferSize
        Loop
        If tsize > 0 Then
            reader.Read(buf, 0, CInt(tsize))
            writer.Write(buf, 0, CInt(tsize))
        End If
    End Sub

    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        ' Example: size 100, offset 80, length 50 yields a 20-byte window at this window's offset
        ' plus 80; offset 100 or more yields NullData.
        If offset < size Then
            If offset + length <= size Then
                Return New FileData(reader, offset + Me.offset, length)
            Else
                Return New FileData(reader, offset + Me.offset, size - offset)
            End If
        Else
            Return New NullData
        End If
    End Function
End Class
