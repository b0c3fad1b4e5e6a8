' Builds editing scripts from a settings file. It finds the marker "Video.DeinterlaceEx.List",
' checks a fixed header and reads 6-byte per-frame records into a FRAMESETTING array. The frames
' with outputType 1 are then walked in order, and the counts of other frames between them (from
' countToNextOutput) are matched against repeating gap patterns. A script holding the source
' frame, a sequence string and the output frame index is added where the observed gap departs from
' the expected one. Finally the scripts' source frames are rebased so the first is zero.
Imports System.IO

Public Class TPRFile
    Inherits ASCFile

    ''' <summary>
    ''' outputType is 0 for frames no record names, otherwise the stored byte plus one, so 1 means a
    ''' stored 0; only frames with 1 count as output frames below.
    ''' </summary>
    Public Structure FRAMESETTING
        Dim deinterlace As Byte
        Dim outputType As Byte
    End Structure

    Private Sub New()
    End Sub

    Public Sub New(ByVal filename As String)
        Me.New()

        Dim reader As BinaryReader = Nothing
        Try
            reader = New BinaryReader(New StreamReader(filename).BaseStream)
            Dim mreader As MyIOReader = New MyIOReader(reader)
            If mreader.seekToString("Video.DeinterlaceEx.List") = -1 Then
                reader.Close()
                mreader = Nothing
                Throw New System.Exception("Error, can't find IVTC setting in the file")
            End If
            ' The 37 bytes after the marker must have &HA at byte 24 and the Int32 6 at offset 29;
            ' the Int32 at offset 25 gives the record block length.
            Dim blk As Byte() = New Byte(36) {}
            If mreader.readToBuffer(blk, 37) <> 37 Then
                mreader = Nothing
                reader.Close()
                Throw New System.Exception("Error in reading file")
            End If
            If blk(24) <> &HA Or DataConverter.readInt32(blk, 29) <> 6 Then
                mreader = Nothing
                reader.Close()
                Throw New System.Exception("Error in file format")
            End If
            Dim frameblklen As Integer = DataConverter.readInt32(blk, 25)
            ' The block length counts 8 bytes beyond the records. At least one 6-byte record must
            ' remain (14 - 8 = 6), and the records must fit in the file and split into whole
            ' records.
            If frameblklen < 14 OrElse frameblklen - 8 > reader.BaseStream.Length OrElse (frameblklen - 8) Mod 6 <> 0 Then
                mreader = Nothing
                reader.Close()
                Throw New System.Exception("Error in file format")
            End If
            frameblklen -= 8
            Dim frameblk As Byte() = New Byte(frameblklen - 1) {}
            If mreader.readToBuffer(frameblk, frameblklen) <> frameblklen Then
                mreader = Nothing
                reader.Close()
                Throw New System.Exception("Error in reading file")
            End If
            ' The last record's frame index sets the frame count, so a last index of 99 gives 100
            ' frames; Integer.MaxValue is rejected so the + 1 cannot overflow.
            Dim lastframe As Integer = DataConverter.readInt32(frameblk, frameblklen - 6)
            If lastframe < 0 OrElse lastframe = Integer.MaxValue Then
                mreader = Nothing
                reader.Close()
                Throw New System.Exception("Error in file format")
            End If
            Dim framecount As Integer = lastframe + 1
            Dim frames As FRAMESETTING() = New FRAMESETTING(framecount - 1) {}
            Dim i As Integer = 0
            While i < framecount
                frames(i) = New FRAMESETTING
                frames(i).deinterlace = 0
                frames(i).outputType = 0
                i += 1
            End While
            i = 0
            Dim frameindex As Integer
            ' Each record is an Int32 frame index, a deinterlace byte and an output byte. An index
            ' outside 0..framecount-1 aborts, and a later record for the same frame overwrites an
            ' earlier one.
            While i < frameblklen
                frameindex = DataConverter.readInt32(frameblk, i)
                If frameindex < 0 OrElse frameindex >= framecount Then
                    mreader = Nothing
                    reader.Close()
                    Throw New System.Exception("Error in file format")
                End If
                frames(frameindex).deinterlace = frameblk(i + 4)
                frames(frameindex).outputType = frameblk(i + 5) + 1
                i += 6
            End While
            mreader = Nothing
            reader.Close()
            Dim outcnt As Integer = 0
            ' Holds expected gaps, the counts of frames between consecutive output frames, with -1
            ' meaning nothing is tracked. A script is emitted only when the gap after an output
            ' frame differs from patternInfo(0).
            Dim patternInfo(4) As Integer
            Dim buffered As Boolean
            Dim srcFrameCnt As Integer
            Dim script As EditingScript = New EditingScript
            patternInfo(0) = -1
            patternInfo(1) = -1
            patternInfo(2) = -1
            i = 0
            While i < framecount

                If (frames(i).outputType = 1) Then
                    outcnt = outcnt + 1
                    srcFrameCnt = countToNextOutput(i, framecount, frames)
                    If (patternInfo(0) <> srcFrameCnt) Then
                        buffered = False
                        If (patternInfo(0) <> -1) Then
                            patternInfo(0) = -1
                            patternInfo(1) = -1
                            patternInfo(2) = -1
                            ' A tracked pattern has just broken. If the new gap is 5 or more, or
                            ' no output frame follows, this frame gets no script.
                            If (srcFrameCnt >= 5 Or i + srcFrameCnt + 1 >= framecount) Then
                                i = i + 1
                                Continue While
                            End If
                        End If
                        script.sourceFrame = i
                        ' The next output frame would sit at i + gap + 1, so reaching framecount
                        ' means none follows; this case and large gaps get the literal "1 0".
                        If ((srcFrameCnt >= 5) Or (i + srcFrameCnt + 1 >= framecount)) Then
                            script.sequence = "1 0"
                        Else
                            ' Collects the gaps after this and the next three output frames;
                            ' srcFrameCnt ends as their span, the four gaps plus 4.
                            patternInfo(0) = srcFrameCnt
                            srcFrameCnt += 1
                            patternInfo(1) = countToNextOutput(i + srcFrameCnt, framecount, frames)
                            srcFrameCnt = srcFrameCnt + 1 + patternInfo(1)
                            patternInfo(2) = countToNextOutput(i + srcFrameCnt, framecount, frames)
                            srcFrameCnt = srcFrameCnt + 1 + patternInfo(2)
                            patternInfo(3) = countToNextOutput(i + srcFrameCnt, framecount, frames)
                            srcFrameCnt = srcFrameCnt + 1 + patternInfo(3)
                            ' Four gaps summing to 6 span 10 frames. If they are not a plain
                            ' two-gap alternation and the next four gaps repeat them, the sequence
                            ' writes a 1 per output frame and a 0 per skipped frame; for example,
                            ' gaps 1,1,2,2 give "1010100100".
                            If (patternInfo(0) + patternInfo(1) + patternInfo(2) + patternInfo(3) = 6) Then
                                If Not (patternInfo(0) = patternInfo(2) And patternInfo(1) = patternInfo(3)) Then
                                    If (patternInfo(0) = countToNextOutput(i + srcFrameCnt, framecount, frames)) And (patternInfo(1) = countToNextOutput(i + srcFrameCnt + patternInfo(0) + 1, framecount, frames)) Then
                                        srcFrameCnt = srcFrameCnt + patternInfo(0) + 1
                                        srcFrameCnt = srcFrameCnt + patternInfo(1) + 1
                                        If (patternInfo(2) = countToNextOutput(i + srcFrameCnt, framecount, frames)) And (patternInfo(3) = countToNextOutput(i + srcFrameCnt + patternInfo(2) + 1, framecount, frames)) Then
                                            ' patternInfo(4) mirrors patternInfo(0), so this
                                            ' five-step shift and the one in the buffered branch
                                            ' rotate the four gaps as a cycle: 1,1,2,2 becomes
                                            ' 1,2,2,1.
                                            patternInfo(4) = patternInfo(0)
                                            script.sequence = "1"

                                            srcFrameCnt = patternInfo(0)
                                            While (srcFrameCnt > 0)
                                                srcFrameCnt = srcFrameCnt - 1
                                                script.sequence = script.sequence + "0"
                                            End While
                                            script.sequence = script.sequence + "1"
                                            srcFrameCnt = patternInfo(1)
                                            While (srcFrameCnt > 0)
                                                srcFrameCnt = srcFrameCnt - 1
                                                script.sequence = script.sequence + "0"
                                            End While
                                            script.sequence = script.sequence + "1"
                                            srcFrameCnt = patternInfo(2)
                                            While (srcFrameCnt > 0)
                                                srcFrameCnt = srcFrameCnt - 1
                                                script.sequence = script.sequence + "0"
                                            End While
                                            script.sequence = script.sequence + "1"
                                            srcFrameCnt = patternInfo(3)
                                            While (srcFrameCnt > 0)
                                                srcFrameCnt = srcFrameCnt - 1
                                                script.sequence = script.sequence + "0"
                                            End While
                                            script.outputFrame = outcnt - 1
                                            insert(getScriptCount(), script)
                                            script = New EditingScript
                                            ' Later output frames are now checked against the
                                            ' four-gap cycle rather than the three-entry shift.
                                            buffered = True
                                            patternInfo(0) = patternInfo(1)
                                            patternInfo(1) = patternInfo(2)
                                            patternInfo(2) = patternInfo(3)
                                            patternInfo(3) = patternInfo(4)
                                            patternInfo(4) = patternInfo(0)
                                            i = i + 1
                                            Continue While
                                        End If
                                    End If
                                End If
                            End If
                            ' Two equal gaps give one 1 and that many 0s, so gaps 1,1 give "10";
                            ' patternInfo(2) is set so the shift below keeps the same gap.
                            If (patternInfo(0) = patternInfo(1)) Then
                                patternInfo(2) = patternInfo(1)
                                script.sequence = "1"
                                srcFrameCnt = 0
                                While (srcFrameCnt < patternInfo(0))
                                    srcFrameCnt = srcFrameCnt + 1
                                    script.sequence = script.sequence + "0"
                                End While
                            Else
                                ' Gaps differing by one are kept when the third gap equals the
                                ' first, so 1,2,1 gives "10100" over five frames. Any other pair
                                ' gets "1 0", or "1" for a zero first gap, and tracking is reset.
                                If (Math.Abs(patternInfo(0) - patternInfo(1)) = 1) Then
                                    patternInfo(2) = countToNextOutput(i + patternInfo(0) + patternInfo(1) + 2, framecount, frames)
                                    If (patternInfo(0) = patternInfo(2)) Then
                                        script.sequence = "1"
                                        srcFrameCnt = 0
                                        While (srcFrameCnt < patternInfo(0))
                                            srcFrameCnt = srcFrameCnt + 1
                                            script.sequence = script.sequence + "0"
                                        End While
                                        script.sequence = script.sequence + "1"
                                        srcFrameCnt = 0
                                        While (srcFrameCnt < patternInfo(1))
                                            srcFrameCnt = srcFrameCnt + 1
                                            script.sequence = script.sequence + "0"
                                        End While
                                    Else
                                        If patternInfo(0) <> 0 Then
                                            script.sequence = "1 0"
                                        Else
                                            script.sequence = "1"
                                        End If
                                        patternInfo(0) = -1
                                        patternInfo(1) = -1
                                        patternInfo(2) = -1
                                    End If
                                Else
                                    If patternInfo(0) <> 0 Then
                                        script.sequence = "1 0"
                                    Else
                                        script.sequence = "1"
                                    End If
                                    patternInfo(0) = -1
                                    patternInfo(1) = -1
                                    patternInfo(2) = -1
                                End If
                            End If
                            ' shift to the next pattern
                            patternInfo(0) = patternInfo(1)
                            ' With patternInfo(2) equal to patternInfo(0) this swaps the expected
                            ' gaps, so 1,2,1 becomes 2,1,2; a reset pattern stays at -1.
                            patternInfo(1) = patternInfo(2)
                            patternInfo(2) = patternInfo(0)
                        End If
                        ' outputFrame is this frame's zero-based position among output frames; the
                        ' script is inserted at position getScriptCount().
                        script.outputFrame = outcnt - 1
                        insert(getScriptCount(), script)
                        script = New EditingScript
                    Else
                        ' A gap matching the expectation adds no script and only advances the
                        ' expected gaps.
                        If buffered Then
                            patternInfo(0) = patternInfo(1)
                            patternInfo(1) = patternInfo(2)
                            patternInfo(2) = patternInfo(3)
                            patternInfo(3) = patternInfo(4)
                            patternInfo(4) = patternInfo(0)
                        Else
                            patternInfo(0) = patternInfo(1)
                            patternInfo(1) = patternInfo(2)
                            patternInfo(2) = patternInfo(0)
                        End If
                    End If
                End If
                i = i + 1
            End While
            ' Subtracts the first script's sourceFrame from every script's sourceFrame, so
            ' numbering starts at the first scripted frame.
            srcFrameCnt = getScript(0).sourceFrame
            If srcFrameCnt > 0 Then
                i = 0
                While i < getScriptCount()
                    script = getScript(i)
                    script.sourceFrame = script.sourceFrame - srcFrameCnt
                    i += 1
                End While
            End If
        Catch e As IOException

            ' IO failures become one generic exception; the format errors thrown above are not
            ' IOExceptions and pass through unchanged.
            Throw New System.Exception("Error in opening the file")
        Finally
            If reader IsNot Nothing Then reader.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Counts frames strictly between index and the next outputType 1 frame, or up to the end. With
    ''' output frames 0, 2 and 5 of six frames, it gives 1 for index 0, 2 for index 2 and 0 for
    ''' index 5.
    ''' </summary>
    Public Function countToNextOutput(ByVal index As Integer, ByVal framecnt As Integer, ByVal frames As FRAMESETTING()) As Integer
        Dim nLoop As Integer = index + 1
        While nLoop < framecnt
            If (frames(nLoop).outputType = 1) Then
                Exit While
            End If
            nLoop = nLoop + 1
        End While
        Return nLoop - index - 1
    End Function
End Class
