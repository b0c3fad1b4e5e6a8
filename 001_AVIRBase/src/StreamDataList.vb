' Joins an ordered list of stream data pieces into one logical byte range. The range can be read
' whole, read by offset and length, or sliced into a new list without copying bytes. Both ranged
' operations walk the pieces while tracking where the current piece starts, and take from each
' piece only the part that overlaps the request. They share three fields remembering the last
' piece visited, so a request beginning at or after the previous end resumes there instead of at
' the first piece.
Option Strict On
Public Class StreamDataList
    Implements IStreamData

    Private dataList As New ArrayList
    Private size As Long = 0
    ''' <summary>
    ''' End of the last request whose walk moved to a different piece; a new request starting before
    ''' it rescans from piece 0.
    ''' </summary>
    Private lastOffset As Long = 0 'アクセス時間短縮のための工夫(その1)で使用
    ''' <summary>
    ''' Index of the last piece visited; lastBase is that piece's start offset within the whole
    ''' list.
    ''' </summary>
    Private lastPtr As Integer = 0 '同上
    Private lastBase As Long = 0   '同上

    Public Sub [add](ByVal data As IStreamData)
        dataList.Add(data)
        size = size + data.getSize
    End Sub

    Public Function getRealData() As Byte() Implements IStreamData.getRealData
        Dim ret(CInt(getSize - 1)) As Byte
        Dim ofst As Integer, i As Integer
        Dim tmpBuff As Byte()
        ofst = 0

        For i = 0 To dataList.Count - 1
            tmpBuff = CType(dataList.Item(i), IStreamData).getRealData
            DataConverter.copyBytes(tmpBuff, 0, ret, ofst, tmpBuff.Length)
            ofst = ofst + tmpBuff.Length
        Next

        Return ret
    End Function

    Public Function getSize() As Long Implements IStreamData.getSize
        ' A cached total of 0 triggers a recount over all pieces, so a list whose pieces are all
        ' empty is recounted on every call.
        If size = 0 Then
            If dataList.Count = 0 Then
                Return 0
            Else
                Dim i As Integer
                Dim tmp As Long = 0
                For i = 0 To dataList.Count - 1
                    tmp = tmp + CType(dataList.Item(i), IStreamData).getSize
                Next
                size = tmp
                Return tmp
            End If
        Else
            Return size
        End If
    End Function

    Public Function getRealData(ByVal offset As Long, ByVal length As Long) As Byte() Implements IStreamData.getRealData
        Dim tmpOffset As Long = 0
        Dim ptr As IStreamData
        Dim i As Integer
        Dim savePtr As Integer
        Dim saveBase As Long
        Dim ret(CInt(length - 1)) As Byte
        Dim tmpBase As Integer = 0

        savePtr = Me.lastPtr
        saveBase = Me.lastBase

        ' An offset at or past the end yields an empty array. A range that runs past the end is
        ' cut to the end and retried.
        If offset >= Me.getSize Then
            ReDim ret(-1)
            Return ret
        End If
        If (offset + length) > Me.getSize Then
            Return Me.getRealData(offset, Me.getSize - offset)
        Else

            'アクセス時間短縮のための工夫(その1)---ここから
            If Me.lastOffset > offset Then
                i = 0
            Else
                ' Resumes at the remembered piece, with tmpOffset set to that piece's start,
                ' because the request begins at or after the last request's end.
                i = Me.lastPtr
                tmpOffset = Me.lastBase
            End If
            'アクセス時間短縮のための工夫(その1)---ここまで
            While i < dataList.Count
                ptr = CType(dataList.Item(i), IStreamData)
                ' Take pieces of 10, 20 and 30 bytes and a request for 20 bytes at 15. Piece 0
                ' ends at 10 and is skipped. Piece 1 starts before 15 but overlaps, giving its
                ' bytes 5–19. Piece 2 starts inside the range but ends past 35, giving its first 5
                ' bytes.
                If tmpOffset >= offset Then
                    If ptr.getSize + tmpOffset <= offset + length Then
                        DataConverter.copyBytes(ptr.getRealData, 0, ret, tmpBase, ptr.getSize)
                        tmpBase += CInt(ptr.getSize)
                    Else
                        DataConverter.copyBytes(ptr.getRealData(0, offset + length - tmpOffset), 0, ret, tmpBase, offset + length - tmpOffset)
                        tmpBase += CInt(offset + length - tmpOffset)
                    End If
                ElseIf tmpOffset + ptr.getSize > offset Then
                    If ptr.getSize + tmpOffset <= offset + length Then
                        DataConverter.copyBytes(ptr.getRealData(offset - tmpOffset, ptr.getSize - offset + tmpOffset), 0, ret, tmpBase, ptr.getSize - offset + tmpOffset)
                        tmpBase += CInt(ptr.getSize - offset + tmpOffset)
                    Else
                        ' The whole request lies inside this one piece, so it is taken as a single
                        ' slice.
                        DataConverter.copyBytes(ptr.getRealData(offset - tmpOffset, length), 0, ret, tmpBase, length)
                        tmpBase += CInt(length)
                    End If
                End If

                'アクセス時間短縮のための工夫(その1)
                Me.lastPtr = i
                Me.lastBase = tmpOffset

                tmpOffset = tmpOffset + ptr.getSize
                ' Stops at the piece that reaches the end of the request, and that piece stays in
                ' lastPtr for the next call.
                If tmpOffset >= offset + length Then Exit While
                i = i + 1
            End While

            'アクセス時間短縮のための工夫(その1)
            If i <> savePtr Then
                ' Only a walk that ended on a different piece than the remembered one updates
                ' lastOffset; otherwise lastBase is put back to its saved value.
                Me.lastOffset = offset + length
            Else
                Me.lastBase = saveBase
            End If

        End If

        Return ret
    End Function

    Public Sub saveToFile(ByVal writer As IO.BinaryWriter) Implements IStreamData.saveToFile
        ' Writes the concatenation of all pieces in one call, so the whole list is held in memory
        ' at once.
        writer.Write(Me.getRealData)
    End Sub

    ''' <summary>
    ''' Uses the same walk as the ranged getRealData, but adds whole pieces or their getPartialData
    ''' slices to a new list, so no bytes are read.
    ''' </summary>
    Public Function getPartialData(ByVal offset As Long, ByVal length As Long) As IStreamData Implements IStreamData.getPartialData
        Dim tmpOffset As Long = 0
        Dim ptr As IStreamData
        Dim i As Integer
        Dim savePtr As Integer
        Dim saveBase As Long
        Dim ret As New StreamDataList

        savePtr = Me.lastPtr
        saveBase = Me.lastBase

        If offset >= Me.getSize Then
            ' An offset at or past the end gives a NullData rather than an empty list.
            Return New NullData
        End If
        If (offset + length) > Me.getSize Then
            Return Me.getPartialData(offset, Me.getSize - offset)
        Else

            'アクセス時間短縮のための工夫(その1)---ここから
            If Me.lastOffset > offset Then
                i = 0
            Else
                i = Me.lastPtr
                tmpOffset = Me.lastBase
            End If
            'アクセス時間短縮のための工夫(その1)---ここまで
            While i < dataList.Count
                ptr = CType(dataList.Item(i), IStreamData)
                If tmpOffset >= offset Then
                    If ptr.getSize + tmpOffset <= offset + length Then
                        ret.[add](ptr)
                    Else
                        ret.[add](ptr.getPartialData(0, offset + length - tmpOffset))
                    End If
                ElseIf tmpOffset + ptr.getSize > offset Then
                    If ptr.getSize + tmpOffset <= offset + length Then
                        ret.[add](ptr.getPartialData(offset - tmpOffset, ptr.getSize - offset + tmpOffset))
                    Else
                        ret.[add](ptr.getPartialData(offset - tmpOffset, length))
                    End If
                End If

                'アクセス時間短縮のための工夫(その1)
                Me.lastPtr = i
                Me.lastBase = tmpOffset

                tmpOffset = tmpOffset + ptr.getSize
                If tmpOffset >= offset + length Then Exit While
                i = i + 1
            End While

            'アクセス時間短縮のための工夫(その1)
            If i <> savePtr Then
                Me.lastOffset = offset + length
            Else
                Me.lastBase = saveBase
            End If

        End If

        Return ret

    End Function

    Public Function getRealData(ByVal buff() As Byte, ByVal buffOfst As Integer, ByVal fileOfst As Long, ByVal length As Long) As Long Implements IStreamData.getRealData
        Return 0
    End Function

End Class
