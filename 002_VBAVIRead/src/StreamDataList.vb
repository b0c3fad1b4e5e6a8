' Presents an ordered list of IStreamData pieces as one continuous stream, with positions running
' through the pieces in the order add appended them. getRealData copies bytes into a fresh array.
' getPartialData builds a new list that reuses whole pieces and asks straddling pieces for
' sub-ranges. Both ranged methods share a scan cache, so a series of requests moving forward
' resumes at the piece where the last scan stopped instead of walking from the first piece.
Imports System.IO

Public Class StreamDataList
    Implements IStreamData

    Private dataList As ArrayList = New ArrayList
    ''' <summary>
    ''' Running total kept by add; getSize treats zero as not yet known and sums the pieces again.
    ''' </summary>
    Private size As Long = 0
    ''' <summary>
    ''' Scan cache shared by both ranged methods: lastOffset is the end of the last request whose
    ''' scan moved past its starting piece, lastPtr is the piece where a scan stopped, and lastBase
    ''' is the stream position where that piece starts.
    ''' </summary>
    Private lastOffset As Long = 0
    Private lastPtr As Integer = 0
    Private lastBase As Long = 0

    Public Sub add(ByVal data As IStreamData)
        dataList.Add(data)
        size += data.getSize()

    End Sub

#Region "IStreamData Members"

    ''' <summary>
    ''' Sizes the array from getSize() and copies each piece's full data right after the previous
    ''' one, so an empty list gives a zero-length array.
    ''' </summary>
    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Dim dest As Byte() = New Byte(CInt(getSize() - 1)) {}
        Dim ptr As Integer = 0
        Dim nLoop As Integer = 0
        While nLoop < dataList.Count
            Dim data As Byte() = CType(dataList(nLoop), IStreamData).getRealData()
            DataConverter.copyBytes(data, 0, dest, ptr, data.Length)
            ptr += data.Length
            nLoop += 1
        End While
        Return dest
    End Function

    Public Function getSize() As Long Implements IStreamData.getSize
        If size = 0 Then
            If dataList.Count <> 0 Then
                Dim nLoop As Integer = 0
                Dim sum As Long = 0
                While nLoop < dataList.Count
                    sum += CType(dataList(nLoop), IStreamData).getSize()
                    nLoop += 1
                End While
                size = sum
                getSize = sum
            Else
                getSize = 0
            End If

        Else
            getSize = size
        End If

    End Function

    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        ' A start at or past the end gives an empty array; an end past the stream is clipped by
        ' calling again with the remaining length, so 10 bytes at offset 12 of a 15-byte stream
        ' become 3 bytes.
        If (offset >= getSize()) Then
            Dim result() As Byte = New Byte(-1) {}
            Return result
        End If
        If (offset + length > getSize()) Then
            Return getRealData(offset, getSize() - offset)
        End If
        Dim nLoop As Integer
        Dim offsetptr As Long = 0
        Dim data As IStreamData
        Dim len As Long = length
        Dim tmp32 As Integer = lastPtr
        Dim tmp64 As Long = lastBase
        Dim dest As Byte() = New Byte(CInt(length - 1)) {}
        Dim destptr As Integer = 0
        ' Requests starting at or after lastOffset resume from the cached piece and its base;
        ' earlier ones rescan from piece zero.
        If lastOffset <= offset Then
            nLoop = lastPtr
            offsetptr = lastBase
        Else
            nLoop = 0
        End If
        While nLoop < dataList.Count
            data = CType(dataList(nLoop), IStreamData)
            ' For pieces of 4, 6 and 5 bytes, reading 7 bytes at offset 2 takes bytes 2..3 of the
            ' first piece through the straddling branch, then the first 5 bytes of the second
            ' piece as a prefix, and stops at position 10 >= 9.
            If offsetptr >= offset Then

                If data.getSize() + offsetptr <= offset + length Then
                    DataConverter.copyBytes(data.getRealData(), 0, dest, destptr, data.getSize())
                    destptr += CInt(data.getSize())
                Else
                    DataConverter.copyBytes(data.getRealData(0, offset + length - offsetptr), 0, dest, destptr, offset + length - offsetptr)
                    destptr += CInt(offset + length - offsetptr)
                End If

            ElseIf offsetptr + data.getSize() > offset Then
                If data.getSize() + offsetptr <= offset + length Then
                    DataConverter.copyBytes(data.getRealData(offset - offsetptr, data.getSize() - offset + offsetptr), 0, dest, destptr, data.getSize() - offset + offsetptr)
                    destptr += CInt(data.getSize() - offset + offsetptr)
                Else
                    DataConverter.copyBytes(data.getRealData(offset - offsetptr, length), 0, dest, destptr, length)
                    destptr += CInt(length)
                End If
            End If
            lastPtr = nLoop
            lastBase = offsetptr
            offsetptr += data.getSize()
            If offsetptr >= offset + length Then
                Exit While
            End If
            nLoop += 1
        End While
        ' If the scan ended on the piece it started from, lastOffset stays as it was and lastBase
        ' is restored to its value on entry.
        If (nLoop <> tmp32) Then
            lastOffset = offset + length
        Else
            lastBase = tmp64
        End If
        Return dest

    End Function

    Public Sub saveToFile(ByVal writer As System.IO.BinaryWriter) Implements IStreamData.saveToFile
        writer.Write(getRealData())
    End Sub

    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        ' Same walk and cache as the byte version, but an out-of-range start returns a NullData
        ' and the result is a new StreamDataList.
        If (offset >= getSize()) Then
            Return New NullData
        End If
        If (offset + length > getSize()) Then
            Return getPartialData(offset, getSize() - offset)
        End If
        Dim ptr As Long = 0
        Dim nLoop As Integer
        Dim data As IStreamData
        Dim len As Long = length
        Dim tmp32 As Integer = lastPtr
        Dim tmp64 As Long = lastBase
        Dim dest As StreamDataList = New StreamDataList
        If lastOffset <= offset Then
            nLoop = lastPtr
            ptr = lastBase
        Else
            nLoop = 0
        End If
        While nLoop < dataList.Count
            data = CType(dataList(nLoop), IStreamData)
            If ptr >= offset Then

                If data.getSize() + ptr <= offset + length Then
                    ' Whole pieces go into the new list as they are, without reading their bytes;
                    ' only pieces cut by the range go through getPartialData.
                    dest.add(data)
                Else
                    dest.add(data.getPartialData(0, offset + length - ptr))
                End If

            ElseIf ptr + data.getSize() > offset Then
                If data.getSize() + ptr <= offset + length Then
                    dest.add(data.getPartialData(offset - ptr, data.getSize() - offset + ptr))
                Else
                    dest.add(data.getPartialData(offset - ptr, length))
                End If
            End If
            lastPtr = nLoop
            lastBase = ptr
            ptr = ptr + data.getSize()
            If ptr >= offset + length Then
                Exit While
            End If
            nLoop += 1
        End While
        If (nLoop <> tmp32) Then
            lastOffset = offset + length
        Else
            lastBase = tmp64
        End If
        Return dest

    End Function

#End Region

End Class
