Imports System
Imports System.IO
Imports System.Collections

''' <summary>
''' Models a LIST chunk as a four-byte subtype plus an ordered list of child chunks; the id comes
''' from chunkType, which subclasses can change. The stream constructor reads children one 8-byte
''' header at a time, picks the chunk class from each id, recurses into nested lists, and reports
''' progress and honours cancellation. In a movi list that holds ix chunks it then walks the
''' children to match stream index entries to frames. Size, offset, search, removal, saving and
''' closing all recurse through nested lists, and every size sum pads odd children to even.
''' </summary>
Public Class RIFFLIST
    Implements IRIFFFormat

    ' RIFF-type

    Protected chunkType As String = "LIST"

    ' list type size

    Public subType(3) As Byte
    ' list data

    Public dataList As New ArrayList

    Protected Sub New()

    End Sub

    Public Sub New(ByVal subType As String)
        MyClass.New()
        ' The subtype text is written into the existing four-byte subType array.
        DataConverter.string2Byte(subType, Me.subType, 0)
    End Sub

    Public Sub New(ByVal percent As IProgressionViewer, ByVal reader As BinaryReader, ByVal length As Integer, ByVal fileHandle As Integer)
        MyClass.New()

        ' Counts chunks since the last progress report; a report goes out once every 33 chunks,
        ' when the count passes 32.
        Dim spasm As Integer

        ' get max length

        Dim maxLength As Integer = (length - 4) And &HFFFFFFFE

        ' get buffer

        Dim buffer(7) As Byte

        spasm = 0

        ' get sub type

        reader.Read(buffer, 0, 4)
        ' subType is filled from the first four payload bytes before any child is read.
        DataConverter.copyBytes(buffer, 0, subType, 0, 4)

        ' Runs while a full 8-byte header still fits in maxLength, which is the size minus the
        ' 4-byte subtype rounded down to even: length 101 gives 97 And &HFFFFFFFE = 96.
        Do While maxLength >= 8

            If spasm > 32 Then
                ' Progress is the stream position against the whole stream length.
                percent.changePercentage(reader.BaseStream.Position, _
                                         reader.BaseStream.Length)
                spasm = 0
            End If

            spasm += 1

            ' check progression canceled.

            If percent.isCancelled() Then
                ' Cancelling stops reading; children already read stay in dataList.
                Exit Do
            End If

            ' read riff type

            If reader.Read(buffer, 0, 8) = 0 Then
                ' Read returns 0 only at the end of the stream.
                Exit Do
            End If

            ' chunk data must fit in the rest of the stream

            Dim chunkLength As Long = DataConverter.readInt32(buffer, 4)
            ' The size is read as signed 32-bit, so a negative value or one larger than the rest
            ' of the stream ends parsing of this list.
            If chunkLength < 0 OrElse _
               chunkLength > reader.BaseStream.Length - reader.BaseStream.Position Then
                Exit Do
            End If

            ' adjust max length

            maxLength -= 8

            ' adjust length

            maxLength -= (DataConverter.readInt32(buffer, 4) + (buffer(4) And 1))

            ' read chunk data

            If RIFFavih.isThisChunk(buffer, 0) Then
                ' maxLength has just dropped by 8 + size + pad, where the pad is the low bit of
                ' the size's least significant byte in RIFF's little-endian order: a 13-byte chunk
                ' costs 8 + 13 + 1 = 22. Each child constructor starts at the payload and must
                ' consume it and its pad. The first test that matches decides the class, so
                ' changing the order can change how an id is read.
                dataList.Add(New RIFFavih(percent, DataConverter.byte2String(buffer, 0, 4), reader, _
                                          DataConverter.readInt32(buffer, 4)))
            ElseIf isThisChunk(buffer, 0) Then
                ' A nested list reads its whole body and its own pad byte before this loop
                ' continues.
                dataList.Add(New RIFFLIST(percent, reader, _
                                          DataConverter.readInt32(buffer, 4), fileHandle))
            ElseIf RIFFstrh.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFstrh(percent, DataConverter.byte2String(buffer, 0, 4), reader, _
                                          DataConverter.readInt32(buffer, 4)))
            ElseIf DropFrame.isDropChunk(buffer, 0) Then
                dataList.Add(New DropFrame(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4), fileHandle))
            ElseIf RIFF00dc.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFF00dc(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4), fileHandle))
            ElseIf RIFFidx1.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFidx1(percent, reader, _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFINFO.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFINFO(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFstrf.isThisChunk(buffer, 0) Then
                ' strfの中身はstrhに依存するのでINTERLIVEを起こせないことに対して警告
                If DataConverter.byte2String(DirectCast(findChunk("strh"), RIFFstrh).strType, _
                                            0, 4) = "auds" Then
                    ' Chooses the layout from strType of the first strh that findChunk reaches
                    ' from this list, so that strh has to be read earlier, in this list or a
                    ' nested one.
                    dataList.Add(New RIFFstrfauds(percent, reader, _
                                                DataConverter.readInt32(buffer, 4)))
                Else
                    ' Any strType other than auds is read as the video format.
                    dataList.Add(New RIFFstrfvids(percent, DataConverter.byte2String(buffer, 0, 4), reader, _
                                                DataConverter.readInt32(buffer, 4)))
                End If
            ElseIf RIFF00wb.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFF00wb(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFJUNK.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFJUNK(percent, reader, _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFdmlh.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFdmlh(percent, reader, _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFix00.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFix00(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFindx.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFindx(percent, reader, _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFF00pc.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFF00pc(percent, reader, _
                                            DataConverter.byte2String(buffer, 0, 4), _
                                            DataConverter.readInt32(buffer, 4)))
            ElseIf RIFFfmt.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFfmt(percent, reader, _
                                            DataConverter.readUInt32(buffer, 4)))
            ElseIf RIFFdata.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFdata(percent, reader, _
                                            DataConverter.readUInt32(buffer, 4)))
            ElseIf RIFFstrn.isThisChunk(buffer, 0) Then
                dataList.Add(New RIFFstrn(percent, reader, _
                                            DataConverter.readInt32(buffer, 4)))
            Else
                ' Unmatched ids are kept as RIFFunkn, which gets the four id bytes along with the
                ' size.
                dataList.Add(New RIFFunkn(percent, reader, _
                                    DataConverter.readInt32(buffer, 4), _
                                    DataConverter.copyBytes(buffer, 0, 4)))
            End If
        Loop

        ' if subtype is movi.

        If DataConverter.byte2String(subType, 0, 4) = "movi" Then
            ' if ix00 is exists, read index data to find base offset.

            If findChunk("ix00") Is Nothing = False Then
                ' The presence test looks for ix00 only, but then every child whose id begins with
                ' ix is matched against the frames of this list in order.
                Dim j As Integer = 0
                Do While j < dataList.Count
                    If DirectCast(dataList.Item(j), IRIFFFormat) _
                                    .getRIFFType.Substring(0, 2) = "ix" Then
                        readIx00(DirectCast(dataList.Item(j), RIFFix00))
                    End If
                    j += 1
                Loop
            End If

        End If

        ' read extra data

        If (length And 1) = 1 Then
            ' Consumes this list's own pad byte when its size is odd.
            reader.Read(buffer, 0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Hands the children in order to readFormat with a shared entry cursor j; the walk stops when
    ''' children or index entries run out.
    ''' </summary>
    Private Sub readIx00(ByVal ix01 As RIFFix00)
        Dim i, j As Integer
        Dim data As IRIFFFormat

        i = 0
        j = 0
        Do While i < dataList.Count And j < ix01.indexes.Count
            data = DirectCast(dataList.Item(i), IRIFFFormat)

            ' readFormat moves j forward only when a frame matches the current entry, so entries
            ' are used in file order.
            readFormat(data, ix01, j)

            i += 1
        Loop

    End Sub

    ''' <summary>
    ''' A frame of the same stream as the index advances j when isThisIndex accepts entry j with the
    ''' index's base offset; a rec list is searched recursively with the same cursor; any other
    ''' child is ignored.
    ''' </summary>
    Private Sub readFormat(ByVal format As IRIFFFormat, ByVal ix01 As RIFFix00, ByRef j As Integer)
        Dim i As Integer

        If format.isVideoFrame Or format.isAudioFrame Then
            ' video or audio.
            Dim data As IAVIStreamFrame = DirectCast(format, IAVIStreamFrame)
            ' Frames of other streams are passed over without using an entry.
            If data.getStreamNumber = ix01.getStreamNumber Then
                If data.isThisIndex(DirectCast(ix01.indexes(j), IX01Data), _
                                    ix01.qwBaseOffset) Then
                    j += 1
                End If
            End If
        ElseIf format.isList Then
            ' list. - if type is "rec "
            If DataConverter.byte2String( _
                    DirectCast(format, RIFFLIST).getSubType, _
                    0, 4) = "rec " Then
                ' Only rec lists are entered; other nested lists are not matched against the
                ' index.
                i = 0
                With DirectCast(format, RIFFLIST)
                    Do While i < .dataList.Count And j < ix01.indexes.Count
                        readFormat(DirectCast(.dataList(i), IRIFFFormat), ix01, j)
                        i += 1
                    Loop
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the 12-byte list header and then has each child write itself through its own
    ''' saveChunk, in dataList order.
    ''' </summary>
    Public Sub saveChunk(ByVal percent As IProgressionViewer, ByVal reader As System.IO.BinaryReader, ByVal writer As System.IO.BinaryWriter) Implements IRIFFFormat.saveChunk
        Dim buffer(11) As Byte
        Dim i As Integer
        Dim data As IRIFFFormat

        ' make chunk header

        DataConverter.string2Byte(getRIFFType(), buffer, 0)
        ' The size word leaves out the 8-byte id and size but counts the subtype and all padded
        ' children.
        DataConverter.writeUInt32(buffer, 4, getSize - 8)

        DataConverter.copyBytes(subType, 0, buffer, 8, 4)

        ' write it

        writer.Write(buffer, 0, 12)

        ' write data

        For i = 0 To dataList.Count - 1
            data = DirectCast(dataList(i), IRIFFFormat)

            data.saveChunk(percent, reader, writer)

            ' Cancelling stops after the current child has been written.
            If percent.isCancelled Then
                Exit For
            End If

            ' Progress goes out for child 0 and every 64th child after it, measured by the writer
            ' position.
            If i Mod 64 = 0 Then percent.changePercentage(writer.BaseStream.Position)
        Next

    End Sub

    ''' <summary>
    ''' Copies idx1 flags onto children in order. For each child, j first moves on to the next idx1
    ''' entry whose id passes RIFF00dc.isThisChunk; if the child has that id and its payload size
    ''' equals the entry length, the entry's dwFlags go onto the child and the entry is used up.
    ''' Reaching the idx1 chunk itself or running out of entries ends the pass.
    ''' </summary>
    Public Sub readIdx1(ByVal percent As IProgressionViewer, ByVal idx1 As RIFFidx1)
        Dim data As IRIFFFormat
        Dim i, j, flags As Integer

        ' Without an idx1 chunk there is nothing to copy.
        If idx1 Is Nothing Then Return

        j = 0
        For i = 0 To dataList.Count - 1
            data = DirectCast(dataList(i), IRIFFFormat)

            ' check over index.

            If j >= idx1.indexes.Count Then Exit For

            ' seek target.

            Do While RIFF00dc.isThisChunk(DirectCast(idx1.indexes(j), IDX1Data).chunkType, 0) = False
                j += 1

                ' No more entries of that kind, so the whole pass ends.
                If j >= idx1.indexes.Count Then Return
            Loop

            ' found idx1.

            If data.getRIFFType = "idx1" Then
                ' Children after the idx1 chunk are not matched.
                Exit For
            End If

            ' check if data is same chunk.

            If data.getRIFFType = DataConverter.byte2String( _
                    DirectCast(idx1.indexes(j), IDX1Data).chunkType, 0, 4) And _
               data.getSize - 8 = DirectCast(idx1.indexes(j), IDX1Data).length Then
                ' if is same chunk as idx1, add chunk type.

                flags = DirectCast(idx1.indexes(j), IDX1Data).dwFlags ' keyframe only

                ' Video frames are cast to RIFF00dc and audio frames get nothing; any other
                ' matching child is cast to RIFFunkn.
                If data.isVideoFrame Then ' 00xxは種別が0か16の2種類しかないので。
                    DirectCast(data, RIFF00dc).idxType = flags
                ElseIf data.isAudioFrame Then
                    ' do nothing
                Else
                    ' other
                    DirectCast(data, RIFFunkn).idxType = flags
                End If

                ' An entry is used up only on a match, so a child without one leaves it for the
                ' next child.
                j += 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search by reference; removes the first occurrence from whichever list holds it
    ''' and returns True, or False when it is nowhere below this list. Sizes of the parents change
    ''' with it because getSize is computed each time.
    ''' </summary>
    Public Overloads Function remove(ByVal format As IRIFFFormat) As Boolean
        Dim i As Integer

        ' 子要素をチェックして消す

        i = 0
        Do While i < dataList.Count
            ' if equal's this one.
            If dataList.Item(i) Is format Then
                dataList.RemoveAt(i)
                Return True
            End If

            ' if list, remove from data.
            If DirectCast(dataList.Item(i), _
                IRIFFFormat).getRIFFType = "LIST" Then
                If DirectCast(dataList.Item(i), RIFFLIST).remove(format) Then
                    Return True
                End If
            End If

            i += 1
        Loop

        ' otherwise return false.
        Return False
    End Function

    ''' <summary>
    ''' 12 for id, size and subtype plus each child's size rounded up to even: children of 13 and 20
    ''' bytes give 12 + 14 + 20 = 46.
    ''' </summary>
    Public Function getSize() As Long Implements IRIFFFormat.getSize
        Dim data As IRIFFFormat
        Dim subSize As Long

        ' base size is type + size + subType (12)
        getSize = 12

        For Each data In dataList
            subSize = data.getSize
            getSize += subSize + (subSize And 1)
        Next
    End Function

    Public Function getRIFFType() As String Implements IRIFFFormat.getRIFFType
        Return chunkType
    End Function

    ''' <summary>
    ''' Returns the array itself, so a caller that changes it changes this list's subtype.
    ''' </summary>
    Public Function getSubType() As Byte()
        Return subType
    End Function

    ''' <summary>
    ''' Returns this list when its subtype equals fccType; otherwise returns the first child whose
    ''' id matches, or the first match inside a nested LIST child, searching depth-first; Nothing
    ''' when none matches.
    ''' </summary>
    Public Function findChunk(ByVal fccType As String) As IRIFFFormat
        Dim format As IRIFFFormat = Nothing

        If DataConverter.byte2String(getSubType, 0, 4) = fccType Then
            Return Me
        End If

        For Each format In dataList
            If format.getRIFFType = fccType Then
                Return format
            End If

            ' Only children whose id is LIST are searched, and such a list can return itself when
            ' its own subtype matches.
            If format.getRIFFType = "LIST" Then
                format = DirectCast(format, RIFFLIST).findChunk(fccType)

                If format Is Nothing = False Then
                    Return format
                End If
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Reference test for whether format is this list or lies anywhere below it.
    ''' </summary>
    Public Function findChunk(ByVal format As IRIFFFormat) As Boolean
        Dim i As Integer

        If Me Is format Then Return True

        i = 0
        Do While i < dataList.Count
            If dataList.Item(i) Is format Then
                Return True
            End If

            If DirectCast(dataList.Item(i), _
                IRIFFFormat).getRIFFType = "LIST" Then
                If DirectCast(dataList.Item(i), RIFFLIST).findChunk(format) Then
                    Return True
                End If
            End If

            i += 1
        Loop

        Return False
    End Function

    ''' <summary>
    ''' Offset of format from the start of this list's header: 12 for the header plus the padded
    ''' sizes of earlier siblings, plus the offset inside a nested LIST that holds it. Children of
    ''' 13 and 20 bytes before the target give 12 + 14 + 20 = 46. When format is not below this
    ''' list, the result is the end of the last child.
    ''' </summary>
    Public Function getBaseOffset(ByVal format As IRIFFFormat) As Long
        Dim data As IRIFFFormat
        Dim i As Integer

        If Me Is format Then
            ' The list sits at offset 0 from itself.
            Return 0
        End If

        ' base offset is type + size + subType (12)
        getBaseOffset = 12

        i = 0
        Do While i < dataList.Count
            If dataList.Item(i) Is format Then Exit Do

            If DirectCast(dataList.Item(i), IRIFFFormat).getRIFFType = "LIST" Then
                ' is LIST? check for children
                data = DirectCast(dataList.Item(i), RIFFLIST)

                If DirectCast(data, _
                        RIFFLIST).findChunk(format) Then
                    ' hit it.
                    Return getBaseOffset + DirectCast(data, _
                            RIFFLIST).getBaseOffset(format)
                End If
                getBaseOffset += DirectCast(data, _
                            RIFFLIST).getSize
                ' Rounds the running total up to even; since it starts at an even 12, this is the
                ' same as padding each child.
                getBaseOffset += (getBaseOffset And 1)
            Else
                ' other
                data = DirectCast(dataList.Item(i), IRIFFFormat)

                getBaseOffset += data.getSize
                getBaseOffset += (getBaseOffset And 1)
            End If

            i += 1
        Loop
    End Function

    Public Function isAudioFrame() As Boolean Implements IRIFFFormat.isAudioFrame
        Return False
    End Function

    Public Function isVideoFrame() As Boolean Implements IRIFFFormat.isVideoFrame
        Return False
    End Function

    Public Function isList() As Boolean Implements IRIFFFormat.isList
        Return True
    End Function

    Public Overrides Function ToString() As String
        Return "LIST (" + DataConverter.byte2String(getSubType, 0, 4) + ")" + vbCrLf + _
               "Size = " + (getSize - 8).ToString + vbCrLf + _
               "Number of chunks = " + dataList.Count.ToString()
    End Function

    Public Shared Function isThisChunk(ByVal buffer() As Byte, ByVal offset As Integer) As Boolean
        Return DataConverter.byte2String(buffer, offset, 4) = "LIST"
    End Function

    ''' <summary>
    ''' Closes each child, which recurses through nested lists, and then suppresses finalization of
    ''' this object.
    ''' </summary>
    Public Sub close() Implements IRIFFFormat.close
        Dim data As IRIFFFormat
        Dim i As Integer

        ' this implementation may not release all of allocated resources.
        ' But minimum memory only release by this method.
        ' Therefore it will be the item releasable memory that best value.

        ' close when these value is the type of IRIFFFormat.

        For i = 0 To dataList.Count - 1
            data = DirectCast(dataList(i), IRIFFFormat)

            data.close()
        Next

        ' GC suppress.

        GC.SuppressFinalize(Me)

    End Sub

End Class
